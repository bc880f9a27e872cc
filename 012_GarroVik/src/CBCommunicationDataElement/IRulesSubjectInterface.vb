Namespace CBCommunicationDataElement
    Public Interface IRulesSubjectInterface
        Sub registerObserver(o As ObjectData.clsRulesResolver)                                    '   Attach an observer to the subject. 
        Sub deregisterObserver(o As ObjectData.clsRulesResolver)                                   '   Deattach an observer from the subject. 
        ''' <summary>
        ''' Observers are typed as clsRulesResolver, so other IRulesObserverInterface
        ''' implementations cannot register here.
        ''' </summary>
        Function notifyObserver(oDirection As GUICommunication.enNotifyDirection) As List(Of ObjectData.clsRulesResolver)    '   Inform all attached observers about state changes

    End Interface
End Namespace
