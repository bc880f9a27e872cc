' Gives a PDP command kind together with its raw byte package.
Namespace GarroVik.Communication.PDPObjects

    Public Interface PDPCommand
    ReadOnly Property Command As IPDPVirtualHandset.enumPDPCommands
    ReadOnly Property RawPackage As Byte()
  End Interface
End Namespace
