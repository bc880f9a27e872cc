' Two observer contracts with the same shape, one Friend and one Public; update takes a change
' direction and a detail and returns a Boolean.
Namespace CBCommunicationDataElement
    Friend Interface IObserverInterface
        Function update(oDirection As GUICommunication.enNotifyDirection, o As ObjectData.clsParameterSetDetail) As Boolean
    End Interface


    Public Interface IRulesObserverInterface
        Function update(oDirection As GUICommunication.enNotifyDirection, o As ObjectData.clsParameterSetDetail) As Boolean
    End Interface
End Namespace
