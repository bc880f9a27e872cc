' Observer contract that takes one parameter-set detail per update call.
Namespace CBCommunicationDataElement
    Public Interface IRulesObserverGuiTransmutationRuleInterface

        Sub update(o As ObjectData.clsParameterSetDetail)

    End Interface
End Namespace
