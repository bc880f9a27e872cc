Namespace CBCommunicationDataElement
    Public Interface IRulesSubjectGuiTransmutationRuleInterface

        Sub registerObserver(oObserverGUIElement As IRulesObserverGuiTransmutationRuleInterface)        '   Attach an observer to the subject. 
        Sub deregisterObserver(oObserverGUIElement As IRulesObserverGuiTransmutationRuleInterface)      '   Deattach an observer from the subject. 
        Sub notifyObserver()                                                '   Inform all attached observers about state changes

        ''' <summary>
        ''' Results are keyed by Integer. Assigning by index replaces existing text, while Add with
        ''' an existing key throws.
        ''' </summary>
        Property TransmutationResults() As Dictionary(Of Integer, String)

    End Interface
End Namespace
