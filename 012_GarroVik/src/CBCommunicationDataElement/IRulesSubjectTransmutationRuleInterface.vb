Namespace CBCommunicationDataElement
    Public Interface IRulesSubjectTransmutationRuleInterface

        ''' <summary>
        ''' Registration pairs a resolver with a base parameter detail, and deregistration takes the
        ''' same pair.
        ''' </summary>
        Sub registerObserver(o As ObjectData.clsRulesResolver, oPSDBase As ObjectData.clsParameterSetDetail)        '   Attach an observer to the subject. 
        Sub deregisterObserver(o As ObjectData.clsRulesResolver, oPSDBase As ObjectData.clsParameterSetDetail)      '   Deattach an observer from the subject. 
        Sub notifyObserver()                                                '   Inform all attached observers about state changes

    End Interface

End Namespace
