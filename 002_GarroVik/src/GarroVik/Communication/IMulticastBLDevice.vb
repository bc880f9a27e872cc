' Extends IBootloader with multicast: connect and disconnect take the bootloader group as a list,
' UnicastReconnect takes no list, and two read-only flags report support and activity.
Imports System.ComponentModel

Namespace GarroVik.Communication
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface IMulticastBLDevice
    Inherits IBootloader

#Region "Properties"
    ReadOnly Property MulticastSupport As Boolean
    ReadOnly Property MulticastActive As Boolean
#End Region

#Region "Methods"
    Function MulticastConnect(ByVal lstBootloader As List(Of IMulticastBLDevice)) As SCommunicationError

    Function MulticastDisconnect(ByVal lstBootloader As List(Of IMulticastBLDevice)) As SCommunicationError

    Function UnicastReconnect() As SCommunicationError
#End Region

End Interface
End Namespace
