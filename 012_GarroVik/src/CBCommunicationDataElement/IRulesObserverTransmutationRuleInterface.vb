' Transmutation observer updated with a resolver and a detail; it exposes results in nested
' dictionaries keyed by two integers.
Namespace CBCommunicationDataElement
    Public Interface IRulesObserverTransmutationRuleInterface

        Sub update(oRR As ObjectData.clsRulesResolver, oPSDetElement As ObjectData.clsParameterSetDetail)

        Property TransmutationResultsExecutionLevel() As Dictionary(Of Integer, Dictionary(Of Integer, String))

    End Interface

End Namespace
