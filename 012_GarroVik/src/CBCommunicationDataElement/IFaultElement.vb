' Declares a fault element that extends IDataElement with entry numbers, a firmware platform and a
' settable diagnostic version.
Namespace CBCommunicationDataElement
    Public Interface IFaultElement
        Inherits IDataElement

        ReadOnly Property FaultEntryNum() As Integer

        ReadOnly Property FaultEntryFaultNum() As Integer

        ReadOnly Property FWPlatform() As ObjectData.enFirmwarePlatform

        Property DiagVersion() As Version

    End Interface

End Namespace
