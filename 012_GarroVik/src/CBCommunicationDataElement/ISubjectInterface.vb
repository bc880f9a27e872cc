Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Friend, so only this assembly can use it. notifyObserver returns parameter details, while
    ''' notifyObserverTriggerCheckRules returns resolvers.
    ''' </summary>
    Friend Interface ISubjectInterface
        Sub registerObserver(o As ObjectData.clsParameterSetDetail)                                    '   Attach an observer to the subject. 
        Sub deregisterObserver(o As ObjectData.clsParameterSetDetail)                                   '   Deattach an observer from the subject. 
        Function notifyObserver(oDirection As GUICommunication.enNotifyDirection) As List(Of ObjectData.clsParameterSetDetail)    '   Inform all attached observers about state changes
        Function notifyObserverTriggerCheckRules(oDirection As GUICommunication.enNotifyDirection) As List(Of ObjectData.clsRulesResolver)
    End Interface
End Namespace
