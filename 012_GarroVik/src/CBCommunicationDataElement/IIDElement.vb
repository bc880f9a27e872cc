' Extends IDataElement with the read-only controlbox identifier an element holds.
Namespace CBCommunicationDataElement
    Public Interface IIDElement
        Inherits IDataElement

        ReadOnly Property ControlboxID() As Communication.enCBIDData

    End Interface
End Namespace
