Imports System.ComponentModel

Namespace GarroVik.Communication
''' <summary>
''' Base interface of the Multicast Control Box components for simultaneous programming of the same control box in more than one carrier in the tray
''' </summary>
''' <remarks></remarks>
<EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
Public Interface IMulticastCBDevice
    Inherits IControlBox

#Region "Properties"
    ''' <summary>
    ''' Read-only: whether a control box can join a multicast group is fixed by the implementation,
    ''' not by the caller. Check it before calling any multicast method.
    ''' </summary>
    ReadOnly Property MulticastSupport As Boolean
    ''' <summary>
    ''' Settable by the caller, unlike MulticastSupport. The summaries below place multicast writes
    ''' to all slaves of the selection in MulticastConnect and the unicast memory download in
    ''' MulticastDisconnect.
    ''' </summary>
    Property UnicastRetryOnFail As Boolean

#End Region

#Region "Methods"

    ''' <summary>
    ''' This method sets up the data to be Multicast
    ''' </summary>
    ''' <param name="EDataLocation"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PreMulticastWrite(ByVal EDataLocation As IControlBox.EnumDataLocation) As SCommunicationError

    ''' <summary>
    ''' This method enables the multicast mode. All writes n XCP will be multicast to all slaves in the selection
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MulticastConnect() As SCommunicationError

    ''' <summary>
    ''' This method disables the multicast mode.
    ''' Unicast memory download shall happen here
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MulticastDisconnect() As SCommunicationError

    ''' <summary>
    ''' Enable the XCP Mode for multicast in a dedicated address range
    ''' </summary>
    ''' <param name="lstControlBoxes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MulticastConnect(ByVal lstControlBoxes As List(Of IMulticastCBDevice)) As SCommunicationError

    ''' <summary>
    ''' Disable the XCP Mode for multicast in a dedicated address range
    ''' </summary>
    ''' <param name="lstControlBoxes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function MulticastDisconnect(ByVal lstControlBoxes As List(Of IMulticastCBDevice)) As SCommunicationError

    ''' <summary>
    ''' Reconnect to the original slave of the last multicast group
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function UnicastReconnect() As SCommunicationError

    ''' <summary>Executes the resource unlock command and then the GAIN command</summary>
    ''' <param name="ERessourceToUnlock">The resource to unlock</param>
    Function ExecuteUnlockResource(
        ERessourceToUnlock As ControlBoxXCP.EnumRESOURCES) As SCommunicationError

#End Region

End Interface
End Namespace
