Imports GarroVik.ObjectData

Namespace CBCommunicationDataElement
    ''' <summary>
    ''' Gui Element des Observers als Observer für die Regel des Transmutation Guis 
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IRulesObserverGuiTransmutationRuleInterface

        ''' <summary>
        ''' Observers receive the changed parameter set detail directly, not the subject.
        ''' </summary>
        Sub update(ByVal o As clsParameterSetDetail)

    End Interface

    ''' <summary>
    ''' Gui als ruleSubject für Transmutation und somit alle daraus vom Rule abhängigen Guis bzw. Parameter erschaffen
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IRulesSubjectGuiTransmutationRuleInterface

        Sub registerObserver(ByVal oObserverGUIElement As IRulesObserverGuiTransmutationRuleInterface)
        Sub deregisterObserver(ByVal oObserverGUIElement As IRulesObserverGuiTransmutationRuleInterface)

        Sub notifyObserver()

        ''' <summary>
        ''' Keyed by Integer; each key maps to one result string.
        ''' </summary>
        Property TransmutationResults() As Dictionary(Of Integer, String)


    End Interface

    Public Interface IRulesObserverTransmutationRuleInterface


        'Als Unterklasse der DBO definieren (weil die DBO besteht aus Regel und ParameterSetDetail und das Transmutation
        'ist nicht als eigens Tabelle in der Datenbank sondern gehört einfach zum ParameterSetDetail einbildungsmäßig!!!
        Sub update(ByVal oRR As clsRulesResolver, ByVal oPSDetElement As clsParameterSetDetail)


        ''' <summary>
        ''' The outer Integer key selects an inner map shaped like TransmutationResults.
        ''' </summary>
        Property TransmutationResultsExecutionLevel() As Dictionary(Of Integer, Dictionary(Of Integer, String))

    End Interface

    Public Interface IRulesSubjectTransmutationRuleInterface


        ''' <summary>
        ''' Observers are registered as a resolver/detail pair, and deregistration takes the same
        ''' pair.
        ''' </summary>
        Sub registerObserver(ByVal o As clsRulesResolver, ByVal oPSDBase As clsParameterSetDetail)
        Sub deregisterObserver(ByVal o As clsRulesResolver, ByVal oPSDBase As clsParameterSetDetail)

        Sub notifyObserver()

    End Interface
End Namespace
