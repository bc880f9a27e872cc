' Gives the rest of the program one shared LOGIClinkAPINet.LOGIClink wrapper, created on the first
' getInstance call, and forwards device info, parameter, LIN, firmware and handset-drive calls to
' it. The private constructor enables most wrapper callbacks once; callers then attach and detach
' .NET handlers through the Register and Deregister pairs. Connect, Connect_Encrypted and
' Disconnect share a reference count under padLock0, so several users can hold one link and only
' the Disconnect that brings the count to zero closes it. Most other methods return status -204
' when the wrapper is missing and otherwise pass the wrapper's status back unchanged.
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports LOGIClinkAPINet
Imports Lipowsky.LIN

Namespace GarroVik.Communication
Public Class LOGIClinkAPI

    ''' <summary>
    ''' Assigned only in the private constructor. The Nothing tests in the methods turn its absence
    ''' into a status rather than an exception.
    ''' </summary>
    Protected oWrapper As LOGIClinkAPINet.LOGIClink
    ''' <summary>
    ''' Guards only the creation of the singleton. Connection counting uses padLock0 instead, so
    ''' getInstance never waits on a Connect or Disconnect in progress.
    ''' </summary>
    Private Shared oSync As New Object
    Private Shared oLOGIClinkApi As LOGIClinkAPI = Nothing
    ''' <summary>
    ''' Counts live connections across all holders of the singleton. Each successful Connect or
    ''' Connect_Encrypted raises it and each Disconnect lowers it. A Disconnect without a matching
    ''' Connect can take it below zero, and the wrapper's Disconnect still runs because the test is
    ''' &lt;= 0.
    ''' </summary>
    Private Shared refcount As Integer = 0
    Private Shared ReadOnly padLock0 As New Object


    ''' <summary>
    ''' The SyncLock makes racing first calls build exactly one instance. Every caller then shares
    ''' the same wrapper, its events and its connection count.
    ''' </summary>
    Protected Friend Shared Function getInstance() As LOGIClinkAPI
        SyncLock oSync
            If oLOGIClinkApi Is Nothing Then
                oLOGIClinkApi = New LOGIClinkAPI()
            End If

            Return oLOGIClinkApi
        End SyncLock
    End Function

    Private Sub New()
        ' The wrapper receives the folder of the assembly that defines the Communication type, not
        ' the current working directory. The path handed over therefore does not depend on where
        ' the process was started.
        Dim sDllPath As String = Path.GetDirectoryName(Assembly.GetAssembly(GetType(Communication)).Location)
        Me.oWrapper = New LOGIClinkAPINet.LOGIClink(sDllPath)
        ' These six callbacks are switched on before any handler can be attached. The height and
        ' displayed-error callbacks stay off until SetOnHandSetCallbacks runs.
        oWrapper.setOnScanCallback()
        oWrapper.setOnFwUpdateProgressCallback()
        oWrapper.setOnLINResponseCallback()
        oWrapper.setOnLINWakeUpCallback()
        oWrapper.setOnLINJumboCompleteCallback()
        oWrapper.setOnLINCrcMissmatchCallback()
        ' Runs once per process, because the constructor runs only when the singleton is first
        ' built.
        oWrapper.LINSetDirectReadReportSize(8)
    End Sub

    ''' <summary>
    ''' The wrapper is shared, so a handler added here receives events caused by every user of the
    ''' singleton. Remove it with an equal delegate through the matching Deregister method, or it
    ''' stays attached for the life of the process.
    ''' </summary>
    Public Sub RegisterScanCallback(ByVal oHandler As EventHandler(Of ll_scan_result))
        AddHandler oWrapper.ScanCBEvent, oHandler
    End Sub
    Public Sub DeregisterScanCallback(ByVal oHandler As EventHandler(Of ll_scan_result))
        RemoveHandler oWrapper.ScanCBEvent, oHandler
    End Sub

    Public Sub RegisterLINJumboFrameCallback(ByVal oHandler As EventHandler(Of LINJumboComplete))
        AddHandler oWrapper.LINJumboCompleteCBEvent, oHandler
    End Sub
    Public Sub DeregisterLINJumboFrameCallback(ByVal oHandler As EventHandler(Of LINJumboComplete))
        RemoveHandler oWrapper.LINJumboCompleteCBEvent, oHandler
    End Sub
    Public Sub RegisterLINResponseCBEvent(ByVal oHandler As EventHandler(Of LINResponse))
        AddHandler oWrapper.LINResponseCBEvent, oHandler
    End Sub
    Public Sub DeregisterLINResponseCBEvent(ByVal oHandler As EventHandler(Of LINResponse))
        RemoveHandler oWrapper.LINResponseCBEvent, oHandler
    End Sub
    Public Sub RegisterLINCrcMissmatchCBEvent(ByVal oHandler As EventHandler(Of Byte))
        AddHandler oWrapper.LINCrcMissmatchCBEvent, oHandler
    End Sub
    Public Sub DeregisterLINCrcMissmatchCBEvent(ByVal oHandler As EventHandler(Of Byte))
        RemoveHandler oWrapper.LINCrcMissmatchCBEvent, oHandler
    End Sub
    Public Sub RegisterLINWakeUpCompleteCBEvent(ByVal oHandler As EventHandler(Of LINWakeUp))
        AddHandler oWrapper.LINWakeUpCompleteCBEvent, oHandler
    End Sub
    Public Sub DeregisterLINWakeUpCompleteCBEvent(ByVal Handler As EventHandler(Of LINWakeUp))
        RemoveHandler oWrapper.LINWakeUpCompleteCBEvent, Handler
    End Sub

    Public Sub RegisterFwUpdateProgressCbEvent(ByVal oHandler As EventHandler(Of fwUpdateProgress))
        AddHandler oWrapper.FwUpdateProgressCbEvent, oHandler
    End Sub
    Public Sub DeregisterFwUpdateProgressCbEvent(ByVal oHandler As EventHandler(Of fwUpdateProgress))
        RemoveHandler oWrapper.FwUpdateProgressCbEvent, oHandler
    End Sub

    ''' <summary>
    ''' HeightCBEvent and DisplayedErrorCBEvent correspond to the callbacks the constructor leaves
    ''' off. SetOnHandSetCallbacks is what turns them on in the wrapper.
    ''' </summary>
    Public Sub RegisterHeightUpdate(ByVal oHandler As EventHandler(Of UShort))
        AddHandler oWrapper.HeightCBEvent, oHandler
    End Sub

    Public Sub DeregisterHeightUpdate(ByVal oHandler As EventHandler(Of UShort))
        RemoveHandler oWrapper.HeightCBEvent, oHandler
    End Sub

    Public Sub RegisterErrorUpdate(ByVal oHandler As EventHandler(Of ll_error_t))
        AddHandler oWrapper.DisplayedErrorCBEvent, oHandler
    End Sub
    Public Sub DeregisterErrorUpdate(ByVal oHandler As EventHandler(Of ll_error_t))
        RemoveHandler oWrapper.DisplayedErrorCBEvent, oHandler
    End Sub

    Public Function GetApiVersion(ByRef version As UInteger) As ll_status_t

        If oWrapper Is Nothing Then
            ' Every guarded method returns this same -204 status. A missing wrapper therefore
            ' reaches callers through the normal status path instead of as an exception.
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetApiVersion(version)
    End Function

    Public Function GetFwVersion(ByVal enDevice As ll_device_t, ByRef iMajor As UInteger, _
                                 ByRef iMinor As UInteger, ByRef iPatch As UInteger, ByRef iInternalVersion As UInteger, ByRef localChanges As Byte) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetFwVersion(enDevice, iMajor, iMinor, iPatch, iInternalVersion, localChanges)
    End Function

    Public Function GetLLSerialNumber(ByRef uSerial As ULong, ByRef uHwRev As UShort, _
                                      ByRef enVerion As ll_version_t) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If


        Return oWrapper.GetLLSerialNumber(uSerial, uHwRev, enVerion)
    End Function

    Public Function GetUptime(ByRef uUptime As UInteger) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetUptime(uUptime)
    End Function

    Public Function GetErrorDescription(ByVal statuscode As ll_status_t) As String

        If oWrapper Is Nothing Then
            ' This method returns text, so a missing wrapper yields an empty string instead of the
            ' -204 status.
            Return ""
        End If

        Return oWrapper.GetErrorDescription(statuscode)
    End Function

    Public Function LoadParametersFromLLEx() As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.LoadParametersFromLLEx(True)
    End Function

    Public Function InvalidateParameterContainingField(ByVal uParameterID As UInteger, _
                                                       ByVal ll_Access As ll_parameter_access_level_t) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.InvalidateParameterContainingField(uParameterID, ll_Access)
    End Function

    ''' <summary>
    ''' Like the other Ex methods in this class, this one differs from its plain counterpart only by
    ''' a fixed True passed as the first argument to the wrapper's Ex method.
    ''' </summary>
    Public Function InvalidateParameterContainingFieldEx(ByVal uParameterID As UInteger, _
                                                         ByVal ll_Access As ll_parameter_access_level_t) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return oWrapper.InvalidateParameterContainingFieldEx(True, uParameterID, ll_Access)
    End Function

    Public Function InvalidateParametersOnLayer(ByVal ll_Access As ll_parameter_access_level_t) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return oWrapper.InvalidateParametersOnLayer(True, ll_Access)
    End Function

    ''' <summary>
    ''' aReadData is ByRef, so the wrapper call can replace the caller's array as well as fill it.
    ''' </summary>
    Public Function GetField(ByVal uParameterID As UInteger, _
                             ByVal ll_Access As ll_parameter_access_level_t, _
                             ByRef aReadData() As Byte) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetField(uParameterID, ll_Access, aReadData)
    End Function

    Public Function GetFieldEx(ByVal uParameterID As UInteger, _
                               ByVal ll_Access As ll_parameter_access_level_t, _
                               ByRef aReadData() As Byte) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetFieldEx(True, uParameterID, ll_Access, aReadData)
    End Function

    Public Function SetField(ByVal uParameterID As UInteger, ByVal ll_Access As ll_parameter_access_level_t, ByVal aWriteData() As Byte) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.SetField(uParameterID, ll_Access, aWriteData)

    End Function

    Public Function SetFieldEx(ByVal uParameterID As UInteger, _
                               ByVal ll_Access As ll_parameter_access_level_t, _
                               ByVal aWriteData() As Byte) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.SetFieldEx(True, uParameterID, ll_Access, aWriteData)
    End Function

    Public Function StoreParametersToLLEx(ByVal ll_Access As ll_parameter_access_level_t) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.StoreParametersToLLEx(True, ll_Access)

    End Function

    Public Function GetParametersStructureJSON(ByRef sJSON As String) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetParametersStructureJSON(sJSON)
    End Function


    Public Function LINSwitchMode(ByVal ll_mode As ll_lin_mode, ByVal uBaudRate As UInteger) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.LINSwitchMode(ll_mode, uBaudRate)
    End Function

    Public Function LINSendJumboPacket(ByVal bAddress As Byte, ByVal aSendBuffer() As Byte) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.LINSendJumboPacket(bAddress, aSendBuffer)
    End Function

    Public Function LINSendPacket(ByVal bAddress As Byte, ByVal aSendBuffer() As Byte, _
                                  Optional ByVal bPersistent As Boolean = False) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        ' Sending and receiving both go through LINAddResponseToPacket. Only the direction value
        ' differs: 0 here with the caller's data, and 1 in LINReceivePacket.
        Return LINAddResponseToPacket(bAddress, CType(0, ll_lin_msg_direction), aSendBuffer, bPersistent)
    End Function

    Public Function LINReceivePacket(ByVal bAddress As Byte, Optional ByVal bPersistent As Boolean = False) As ll_status_t

        ' A one-element array (upper bound 0) holding a zero byte. It gives the shared helper a
        ' non-null buffer even though nothing is sent.
        Dim aSendBuffer(0) As Byte

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return LINAddResponseToPacket(bAddress, CType(1, ll_lin_msg_direction), aSendBuffer, bPersistent)
    End Function

    Public Function LINRemoveResponseToPacket(ByVal bAddress As Byte) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.LINRemoveResponseToPacket(bAddress)
    End Function

    Public Function LINSendWakeUpPulse(ByVal bDuration As Byte) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.LINSendWakeUpPulse(bDuration)
    End Function

    Public Function RegisterEvent(ByVal ll_Event As ll_event_t, ByVal bSubscribe As Byte) As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.RegisterEvent(ll_Event, bSubscribe)
    End Function

    Public Function ResetDevice(ByVal ll_Interface As ll_intf) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return Me.oWrapper.ResetDevice(ll_Interface)
    End Function

    Public Function Scan() As ll_status_t

        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return Me.oWrapper.Scan
    End Function


    ''' <summary>
    ''' The call waits for padLock0, so it always runs under the lock. Finally releases the lock only
    ''' when it was actually taken.
    ''' </summary>
    Public Function Connect(ByVal ll_Interface As ll_intf, _
                            ByVal aAddress() As Byte) As ll_status_t


        Dim bLockTaken As Boolean = Monitor.TryEnter(padLock0, Timeout.Infinite)

        Try
            If oWrapper Is Nothing Then
                Return CType(-204, ll_status_t)
            End If

            ' The count is raised before the wrapper call and lowered again on a failed status, so
            ' only successful connects stay counted. If the wrapper throws instead, the raise is
            ' kept. Example: two successful connects leave refcount at 2.
            refcount += 1
            Dim retval As ll_status_t = oWrapper.Connect(ll_Interface, aAddress)
            If retval <> ll_status_t.LL_SUCCESS Then refcount -= 1
            Return retval
        Finally
            If bLockTaken Then Monitor.Exit(padLock0)
        End Try
    End Function

    Public Function Connect_Encrypted(ByVal ll_Interface As ll_intf, _
                            ByVal aAddress() As Byte, ByVal oConnectEncr() As Byte) As ll_status_t
        ' Shares padLock0 and refcount with Connect, so plain and encrypted connections count
        ' together toward the one Disconnect that closes the link.
        Dim bLockTaken As Boolean = Monitor.TryEnter(padLock0, Timeout.Infinite)
        Try
            If oWrapper Is Nothing Then
                Return CType(-204, ll_status_t)
            End If
            refcount += 1
            Dim retval As ll_status_t = oWrapper.Connect_Encrypted(ll_Interface, aAddress, oConnectEncr)
            If retval <> ll_status_t.LL_SUCCESS Then refcount -= 1
            Return retval
        Finally
            If bLockTaken Then Monitor.Exit(padLock0)
        End Try
    End Function

    Public Function Disconnect() As ll_status_t

        Dim bLockTaken As Boolean = Monitor.TryEnter(padLock0, Timeout.Infinite)

        Try
            If oWrapper Is Nothing Then
                Return CType(-204, ll_status_t)
            End If
            refcount -= 1
            ' Example: after two connects, the first Disconnect takes the count from 2 to 1 and
            ' returns LL_SUCCESS without touching the wrapper. The second takes it to 0 and calls
            ' the wrapper's Disconnect.
            If (refcount <= 0) Then
                Dim retval As ll_status_t = oWrapper.Disconnect()
                'Try to release LOGIClinkAPINet.dll
                GC.Collect()
                ' This sleep runs while padLock0 is held, so any Connect or Disconnect that
                ' arrives now waits at least 500 ms.
                Thread.Sleep(500)
                Return retval
            Else
                Return ll_status_t.LL_SUCCESS
            End If
        Finally
            If bLockTaken Then Monitor.Exit(padLock0)
        End Try
    End Function

    Public Function UpdateFirmware(ByVal sFilePath As String) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.UpdateFirmware(sFilePath)
    End Function

    Public Function GetFWFileInfo(ByVal sFlashFilePath As String, ByRef fileInfo As ll_fw_file_info_t) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return Me.oWrapper.GetFwFileInfo(sFlashFilePath, fileInfo)
    End Function

    Public Function GetProductionSerial(ByRef productionSerialData As Byte()) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return Me.oWrapper.GetProductionSerial(productionSerialData)
    End Function

    ''' <summary>
    ''' Sets the LIN interface into direct mode with the specified baudrate and parity
    ''' </summary>
    Public Function LINEnterDirectMode(ByVal uBaudRate As UInteger, ByVal ll_Parity As uart_parity) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return Me.oWrapper.LINEnterDirectMode(uBaudRate, ll_Parity)
    End Function

    Public Function LINExitDirectMode() As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return Me.oWrapper.LINExitDirectMode()
    End Function

    Public Function LINWriteDirect(ByVal aSendBuffer() As Byte) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return Me.oWrapper.LINWriteDirect(aSendBuffer)
    End Function

    Public Function LINReadDirect(ByRef aReadBuffer() As Byte, ByVal iCount As Byte, ByVal uTimeout As UShort) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return Me.oWrapper.LINReadDirect(aReadBuffer, iCount, uTimeout)
    End Function

    Public Function TransferData(ByVal aWriteBuffer() As Byte, _
                             ByRef aReadBuffer() As Byte, _
                             ByVal ReadCount As Byte, _
                             ByVal uTimeout As UShort) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        ' Writes first, and reads only when the write succeeded and ReadCount is not 0. With
        ' ReadCount 0 the call is write-only and aReadBuffer is left untouched. The status of the
        ' last step run is returned, so a good write followed by a failed read reports the read's
        ' status.
        Dim oRet As ll_status_t = Me.oWrapper.LINWriteDirect(aWriteBuffer)
        If oRet = ll_status_t.LL_SUCCESS AndAlso ReadCount <> 0 Then
            oRet = Me.oWrapper.LINReadDirect(aReadBuffer, ReadCount, uTimeout)
        End If
        Return oRet
    End Function


    ''' <summary>
    ''' Turns on the wrapper's height and displayed-error callbacks, the two the constructor does
    ''' not enable.
    ''' </summary>
    Public Sub SetOnHandSetCallbacks()
        oWrapper.setOnHeightCallback()
        oWrapper.setOnDisplayedErrorCallback()
    End Sub

    Public Function DriveUp() As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.DriveUp()
    End Function

    Public Function DriveDown() As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.DriveDown
    End Function

    Public Function MoveToX(ByVal uHeight As UShort) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        ' The height is handed unchanged to the wrapper's DriveToPos.
        Return oWrapper.DriveToPos(uHeight)
    End Function

    Public Function SendS0() As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If
        Return oWrapper.SendS0()
    End Function

    Public Function GetHeight(ByRef sHeight As UShort, ByRef sTime As UInteger) As ll_status_t
        If oWrapper Is Nothing Then
            Return CType(-204, ll_status_t)
        End If

        Return oWrapper.GetHeight(sHeight, sTime)
    End Function

    ''' <summary>
    ''' Used by LINSendPacket and LINReceivePacket, which both test oWrapper first, so this method
    ''' has no guard of its own.
    ''' </summary>
    Private Function LINAddResponseToPacket(ByVal bAddress As Byte, _
                                            ByVal ll_Direction As ll_lin_msg_direction, _
                                            ByVal aSendBuffer() As Byte, _
                                            ByVal bPersistent As Boolean) As ll_status_t

        Dim bTmpPersist As Byte

        ' The Boolean becomes the byte 1 or 0 for the wrapper call.
        If bPersistent Then
            bTmpPersist = 1
        Else
            bTmpPersist = 0
        End If

        ' Assigning to the function name sets the return value, so the wrapper's status is passed
        ' back unchanged.
        LINAddResponseToPacket = oWrapper.LINAddResponseToPacket(bAddress, ll_Direction, aSendBuffer, bTmpPersist)

    End Function


End Class
End Namespace
