' Wraps a CommBase instance and exposes its COM-port, check-thread and controlbox operations as
' fluent calls that return either the derived type X (through Self) or a CommTaskFlow(Of X).
' Opening and closing the port refresh the GUI's COM state under PadLock and pause or resume the
' background check thread. The Set methods fill SelectedControlboxList from CommBase's
' connected-controlbox list. Task-flow methods build a new flow seeded from a clone of the
' caller's flow, run one CommBase operation, record the result and write the flow back through the
' ByRef parameter. Methods marked Synchronized lock on the instance, which is a different lock
' from PadLock.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Controlbox
Imports GarroVik.CommHigh
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Communication.Accessory
Imports GarroVik.ObjectData
Imports GarroVik.Communication

Namespace CommHigh
Partial Public MustInherit Class CommAbstract(Of X)
    Implements IDisposable

    '   Add your communication based high level functionality here
    '   Mainly functionalities may be usable for several applications even in future like RDK and RemoteUnitTest

    Protected oCommBase As CommBase
    ''' <summary>
    ''' Lock object handed out through PadLock. GUI COM-state updates and the DevCon port handling
    ''' run under it, and ToggleCOMPortOpenClose waits up to five seconds to take it.
    ''' </summary>
    Protected padLock0 As New Object
    ''' <summary>
    ''' Set by the first Dispose call, so any later Dispose call does nothing.
    ''' </summary>
    Protected disposedValue As Boolean

    ''' <summary>
    ''' Read as a flag set in Dispose. The default NONE means disposing resumes nothing. A derived
    ''' class that sets RESUME through ThreadHandling gets the check thread resumed when it is
    ''' disposed.
    ''' </summary>
    Private _ThreadHandling As CommBase.enCCThreadHandling = CommBase.enCCThreadHandling.NONE
    ''' <summary>
    ''' Backing field for StopExecution; it starts as False.
    ''' </summary>
    Private _StopExecution As Boolean = False

    ''' <summary>
    ''' Filled only by the Set methods. SetAll and SetList(list) store the given list reference
    ''' itself, so later changes to that list show through here. The other Set methods store a new
    ''' list.
    ''' </summary>
    Protected Friend SelectedControlboxList As List(Of clsConnectedControlboxInfo)

    ''' <summary>
    ''' Returns the concrete instance typed as X, so selection calls can be chained and task flows
    ''' are created for the right owner without casts.
    ''' </summary>
    Protected MustOverride Function Self() As X

#Region "Properties"
    Public ReadOnly Property CommHandler As CommBase
        Get
            Return oCommBase
        End Get
    End Property
    ''' <summary>
    ''' Returns the same object as padLock0, so outside code can lock together with this class.
    ''' </summary>
    Public ReadOnly Property PadLock() As Object
        Get
            Return padLock0
        End Get
    End Property
    Protected Property ThreadHandling() As CommBase.enCCThreadHandling
        Get
            Return _ThreadHandling
        End Get
        Set(ByVal value As CommBase.enCCThreadHandling)
            _ThreadHandling = value
        End Set
    End Property
#End Region

#Region "Classic Implementation"

    ''' <summary>
    ''' Does real work only on the managed path. If ThreadHandling has the RESUME flag, it resumes
    ''' CB communication with the default Check4Alive state.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' free managed resources when explicitly called
                If ThreadHandling.HasFlag(CommBase.enCCThreadHandling.RESUME) Then Resume_CBCommunication()
            End If
        End If
        ' Set on both paths, so the resume can happen at most once.
        Me.disposedValue = True
    End Sub


    ' Note: Do not modify this code.  Add cleanup code to Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns CommBase's result, and any value above -1 counts as success. On success the GUI COM
    ''' state is refreshed under PadLock, and the Finally block resumes the check thread with
    ''' GotoDisconnect. The result starts at 0, so if oCommBase.OpenCOMPort throws, the value is
    ''' still 0 and the thread is resumed before the exception propagates.
    ''' </summary>
    Public Function OpenCOMPort(Optional ByVal bOpenPersistentClosedPort As Boolean = False) As Integer
        OpenCOMPort = 0
        Try
            ' Passing True clears the persistent-close flag set by CloseCOMPortPersistent, so the
            ' port can reopen. With False the flag is left as it is.
            If bOpenPersistentClosedPort Then oCommBase.DontOpenCOMPort = False
            OpenCOMPort = oCommBase.OpenCOMPort()
            If OpenCOMPort > -1 Then
                SyncLock PadLock
                    oCommBase.SessionData.updateGUIDisplayUpdate_COMStateChanged()
                End SyncLock
            End If
        Finally
            If OpenCOMPort > -1 Then
                oCommBase.ResumeCCThreadIfNecessary(CommBase.enCCThreadHandling.RESUME, enConnectionState.GotoDisconnect)
            End If
        End Try
    End Function
    ''' <summary>
    ''' Closes the port without touching the check thread, then refreshes the GUI's COM state under
    ''' PadLock.
    ''' </summary>
    Public Sub CloseCOMPort()
        oCommBase.CloseCOMPort()

        SyncLock PadLock
            oCommBase.SessionData.updateGUIDisplayUpdate_COMStateChanged()
        End SyncLock
    End Sub
    Public Sub CloseCOMPort(ByVal bPause As Boolean)
        ' With bPause the check thread is paused with GotoDisconnect before the port closes.
        ' Nothing here resumes it; a later OpenCOMPort or Resume_CBCommunication call does.
        If bPause Then PauseCCThreadIfNecessary(CommBase.enCCThreadHandling.PAUSE, enConnectionState.GotoDisconnect)

        oCommBase.CloseCOMPort()

        SyncLock PadLock
            oCommBase.SessionData.updateGUIDisplayUpdate_COMStateChanged()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Closes the port so it stays closed: DontOpenCOMPort is set first, then the title-bar COM
    ''' entry is updated, the thread is paused, the controlbox is disconnected and the port is
    ''' closed. The thread stays paused until OpenCOMPort(True) clears the flag and resumes it.
    ''' </summary>
    Public Sub CloseCOMPortPersistent()
        oCommBase.DontOpenCOMPort = True

        ' BeginInvoke runs the update asynchronously without waiting for it. The null-conditional
        ' skips the call when no delegate is assigned.
        oCommBase.CommInfoUpdateDelegate?.BeginInvoke(Communication.Communication.ECommInfoUpdate.SET_COMPORT2CONTROLBOXTITLEBAR, "", "", Nothing, Nothing)

        Pause_CBCommunication(Nothing)
        DisconnectControlbox(Nothing)
        CloseCOMPort()

    End Sub

    ''' <summary>
    ''' Handles all COM ports through Ports.PerformDevConAllCOMPortHandling and returns its result.
    ''' The work is wrapped in Set/ReleaseLongTermCommunication when bPauseResumeCBThread is set.
    ''' Under PadLock an open port is closed persistently first, and with bReopenCOMPort the flag is
    ''' cleared and the port reopened.
    ''' </summary>
    Private Function PerformDevConCOMPortHandling(Optional ByVal bReopenCOMPort As Boolean = True, Optional ByVal bPauseResumeCBThread As Boolean = True) As Boolean
        Dim bAllPortsDisableEnable As Boolean = False

        If bPauseResumeCBThread Then SetLongTermCommunication(Nothing)

        SyncLock PadLock
            If oCommBase.IsCOMPortOpen Then CloseCOMPortPersistent()
            bAllPortsDisableEnable = Ports.PerformDevConAllCOMPortHandling
            If bReopenCOMPort Then
                oCommBase.DontOpenCOMPort = False
                ' DontOpenCOMPort has just been cleared, so passing False here opens the port just
                ' as True would.
                OpenCOMPort(False)
            End If
        End SyncLock

        If bPauseResumeCBThread Then ReleaseLongTermCommunication()

        Return bAllPortsDisableEnable
    End Function
    ''' <summary>
    ''' Single-port variant of the handling above. An empty strCOMPort means the port CommBase
    ''' currently uses. The persistent close only happens when the target is that port and it is
    ''' open.
    ''' </summary>
    Private Function PerformDevConCOMPortHandling(ByVal strCOMPort As String, Optional ByVal bReopenCOMPort As Boolean = True, Optional ByVal bPauseResumeCBThread As Boolean = True) As Boolean
        Dim bSinglePortDisableEnable As Boolean = False

        If bPauseResumeCBThread Then SetLongTermCommunication(Nothing)

        SyncLock PadLock
            If strCOMPort = "" Then strCOMPort = oCommBase.COMPort
            ' Example: CommBase on port A and strCOMPort set to B. Port A stays open, Ports
            ' handles B, and with bReopenCOMPort the OpenCOMPort step below still runs for A.
            If strCOMPort = oCommBase.COMPort And oCommBase.IsCOMPortOpen Then CloseCOMPortPersistent()
            bSinglePortDisableEnable = Ports.PerformDevConCOMPortHandling(strCOMPort)
            If bReopenCOMPort Then
                oCommBase.DontOpenCOMPort = False
                OpenCOMPort(False)
            End If
        End SyncLock

        If bPauseResumeCBThread Then ReleaseLongTermCommunication()

        Return bSinglePortDisableEnable
    End Function
    ''' <summary>
    ''' Toggles the port. An open port is closed persistently. A closed port is opened, unless
    ''' another application holds it and the previous toggle had not already seen it busy. In that
    ''' case it is closed persistently and marked busy, so the next toggle tries to open it anyway.
    ''' </summary>
    Public Sub ToggleCOMPortOpenClose()
        ' A Static local in an instance method keeps one value per instance across calls. Example:
        ' the port is held elsewhere, so the first toggle sets this to False, and the second
        ' toggle skips the busy branch and opens with True.
        Static bPortNotBusy As Boolean = True
        ' If the lock is not taken within 5000 ms, the body still runs without the lock. The
        ' Finally block exits only a lock that was actually entered.
        Dim bTryEnter As Boolean = Monitor.TryEnter(PadLock, 5000)

        Try
            If oCommBase.IsCOMPortOpen Then
                CloseCOMPortPersistent()
                bPortNotBusy = True
            Else
                ' And does not short-circuit, so the other-application check runs even when
                ' bPortNotBusy is False.
                If oCommBase.CheckIsCOMPortUsedByOtherApplication() And bPortNotBusy Then
                    CloseCOMPortPersistent()
                    bPortNotBusy = False
                Else
                    ' This uses the OpenCOMPort wrapper, so DontOpenCOMPort is cleared, the GUI is
                    ' updated and the check thread is resumed.
                    OpenCOMPort(True)
                    bPortNotBusy = True
                End If
            End If
        Finally
            If bTryEnter Then Monitor.Exit(PadLock)
        End Try
    End Sub

    ''' <summary>
    ''' Shared pattern of the flow methods: build a new flow owned by Self, seeded from a clone of
    ''' the caller's flow (or Nothing), do the work, then assign the new flow back to the ByRef
    ''' argument and return it. The caller's original flow object is not changed. Here the work is
    ''' pausing the check thread.
    ''' </summary>
    Public Overridable Function Pause_CBCommunication(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        oCommBase?.PauseCCThreadIfNecessary(CommBase.enCCThreadHandling.PAUSE)
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' Same flow pattern. It resumes the check thread in the given connection state, which defaults
    ''' to Check4Alive. Dispose calls it with that default.
    ''' </summary>
    Public Overridable Function Resume_CBCommunication(
            Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive,
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        oCommBase?.ResumeCCThreadIfNecessary(CommBase.enCCThreadHandling.RESUME, oConnectionState)
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' These Friend forwarders do nothing when oCommBase is not set, because of the
    ''' null-conditional call.
    ''' </summary>
    Friend Sub PauseCCThreadIfNecessary(ByVal oCCThreadHandling As CommBase.enCCThreadHandling)
        oCommBase?.PauseCCThreadIfNecessary(oCCThreadHandling)
    End Sub
    Friend Sub PauseCCThreadIfNecessary(ByVal oCCThreadHandling As CommBase.enCCThreadHandling, ByVal oConnectionState As enConnectionState)
        oCommBase?.PauseCCThreadIfNecessary(oCCThreadHandling, oConnectionState)
    End Sub
    Friend Sub ResumeCCThreadIfNecessary(ByVal oCCThreadHandling As CommBase.enCCThreadHandling, Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
        oCommBase?.ResumeCCThreadIfNecessary(oCCThreadHandling, oConnectionState)
    End Sub

    ''' <summary>
    ''' Same flow pattern. Must be paired with ReleaseLongTermCommunication, as the DevCon handlers
    ''' do around their port work.
    ''' </summary>
    Public Overridable Function SetLongTermCommunication(Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        oCommBase?.SetLongTermCommunication()
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' Ends long-term communication. The connection-check state passed on defaults to Check4Alive.
    ''' </summary>
    Public Overridable Function ReleaseLongTermCommunication(
            Optional ByVal oConnectionCheckstate As enConnectionState = enConnectionState.Check4Alive,
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        oCommBase?.ReleaseLongTermCommunication(oConnectionCheckstate)
        flow = iFlow
        Return flow
    End Function

    Public Overridable Sub StartCBCheckThread()
        oCommBase?.StartCBCheckThread()
    End Sub

#End Region

#Region "SetSelectCOMMand functionality"

    Public Property StopExecution As Boolean
        Get
            Return _StopExecution
        End Get
        Set(value As Boolean)
            _StopExecution = value
        End Set
    End Property


    ''' <summary>
    ''' Selects only the first connected controlbox, wrapped in a new list. An empty connected list
    ''' makes the index 0 access throw ArgumentOutOfRangeException.
    ''' </summary>
    Public Function SetFirst() As X
        SelectedControlboxList = New List(Of clsConnectedControlboxInfo) From {oCommBase.ConnectedControlboxInfoList(0)}

        Return Self()
    End Function

    ''' <summary>
    ''' Both SetFrom overloads build a predicate and go through SetList(filter), so the selection is
    ''' a snapshot of the matching entries.
    ''' </summary>
    Public Function SetFrom(ByVal deviceType As EDevice) As X
        Return SetList(Function(controlboxInfoItem) controlboxInfoItem.Controlbox.DeviceType = deviceType)
    End Function

    Public Function SetFrom(ByVal deviceClassType As EDeviceClasses) As X
        Return SetList(Function(controlboxInfoItem) controlboxInfoItem.Controlbox.DeviceClassType = deviceClassType)
    End Function
    ''' <summary>
    ''' Stores CommBase's own list, so controlboxes connected or removed later change the selection
    ''' too.
    ''' </summary>
    Public Function SetAll() As X
        SelectedControlboxList = oCommBase.ConnectedControlboxInfoList

        Return Self()
    End Function

    ''' <summary>
    ''' Selects exactly the given entry. It is not checked against the connected list.
    ''' </summary>
    Public Function SetDevice(ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo) As X
        SelectedControlboxList = New List(Of clsConnectedControlboxInfo) From {oConnectedControlboxInfo}

        Return Self()
    End Function
    ''' <summary>
    ''' Keeps the caller's list reference rather than a copy.
    ''' </summary>
    Public Function SetList(ByVal controlboxes As List(Of clsConnectedControlboxInfo)) As X
        SelectedControlboxList = controlboxes

        Return Self()
    End Function

    ''' <summary>
    ''' ToList takes a snapshot. Entries added to the connected list later are not picked up until a
    ''' Set method is called again.
    ''' </summary>
    Public Function SetList(ByVal filter As Func(Of clsConnectedControlboxInfo, Boolean)) As X
        SelectedControlboxList = oCommBase.ConnectedControlboxInfoList.Where(filter).ToList

        Return Self()
    End Function
#End Region

#Region "Execute Troubleshooter InitControlbox"

    ''' <summary>
    ''' Forwards directly to CommBase. The ByRef collision flag carries CommBase's value back to the
    ''' caller.
    ''' </summary>
    Public Function InitControlboxOpenPort(ByVal bFastMode As Boolean, ByVal oDetectedDeviceEnumClass As EDeviceClasses, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Return oCommBase.InitControlboxOpenPort(bFastMode, oDetectedDeviceEnumClass, bBusCollisionDetected)
    End Function

    Public Function InitControlbox(ByVal bFastMode As Boolean, ByVal oLimitedDetectedDeviceEnumClass As EDeviceClasses, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Return oCommBase.InitControlbox(bFastMode, oLimitedDetectedDeviceEnumClass, bBusCollisionDetected)
    End Function
#End Region
#Region "List functions with TaskFlow"
    ''' <summary>
    ''' Hands CommBase's connect operation to the generic flow executor with a control whose
    ''' SendConnect is NONE.
    ''' </summary>
    Public Function ConnectControlbox(
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Return ExecuteTaskFlow_None_None(AddressOf oCommBase.ConnectControlbox,
                                         New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
    End Function
    Public Function DisconnectControlbox(
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Return ExecuteTaskFlow_None_None(AddressOf oCommBase.DisconnectControlbox,
                                         New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
    End Function
    ''' <summary>
    ''' The Finally block closes the port even when the disconnect throws. It calls CommBase
    ''' directly, so unlike CloseCOMPort there is no GUI refresh and no thread pause.
    ''' </summary>
    Public Function DisconnectControlboxCloseCOMPort(
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Try
            Return DisconnectControlbox(flow)
        Finally
            oCommBase.CloseCOMPort()
        End Try
    End Function
    ''' <summary>
    ''' Packs the options into the CommTaskControl for the executor that takes a task control. A
    ''' limitCBClassesCheck of 0 is the default passed on when no class limit is given.
    ''' </summary>
    Public Function CheckCBIsAlive(ByVal fastMode As Boolean, Optional ByVal limitCBClassesCheck As EDeviceClasses = 0, Optional ByVal breakOnFirstLostDevice As Boolean = False,
                                   Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Return ExecuteTaskFlow_TaskControl_None(AddressOf oCommBase.CheckCBIsAlive,
                                                New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE, .LimitCBClassesCheck = limitCBClassesCheck, .FastMode = fastMode,
                                                                            .BreakOnFirstLostDevice = breakOnFirstLostDevice}, flow)
    End Function
    ''' <summary>
    ''' Synchronized locks on this instance, so concurrent SendBurst calls on the same object run
    ''' one at a time.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function SendBurst(
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Return ExecuteTaskFlow_None_None(AddressOf oCommBase.SendBurst,
                                         New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.NONE}, flow)
    End Function

#End Region

#Region "Information request functions"
    ''' <summary>
    ''' Returns 0 when every connected controlbox has the same DeviceType, and DifferentDeviceTypes
    ''' at the first mismatch. Example: types A, A, B returns on the third entry. An empty list
    ''' returns 0. A first entry of type 0 is stored without comparison.
    ''' </summary>
    Public Function AreAllConnectedDevicesSameDeviceTypes() As enCommunicationErrors
        Dim eCommReturn As enCommunicationErrors = 0
        Dim oPrevDeviceType As EDevice = 0

        For Each oConnectedControlboxInfo In oCommBase.ConnectedControlboxInfoList
            If oPrevDeviceType <> 0 AndAlso oPrevDeviceType <> oConnectedControlboxInfo.Controlbox.DeviceType Then
                Return enCommunicationErrors.DifferentDeviceTypes
            Else
                oPrevDeviceType = oConnectedControlboxInfo.Controlbox.DeviceType
            End If
        Next

        Return eCommReturn
    End Function
    ''' <summary>
    ''' The null-conditional makes the result a nullable Boolean. When SessionData is Nothing the
    ''' comparison yields Nothing, the If is not taken, and 0 is returned.
    ''' </summary>
    Public Function IsFirmwareRevisionAvailableInFWList(ByVal strFWRev_MajorDotMinor As String) As enCommunicationErrors
        Dim eCommReturn As enCommunicationErrors = 0
        Dim bIsFirmwareAvailable = oCommBase.SessionData?.isFirmwareAvailable(strFWRev_MajorDotMinor, True)

        If bIsFirmwareAvailable = False Then eCommReturn = enCommunicationErrors.NoFirmwareAvailable

        Return eCommReturn
    End Function
    ''' <summary>
    ''' Checks each connected device, or its dongle when bDongle is set. It returns
    ''' NoFirmwareAvailable at the first device whose revision is empty or not listed. With no
    ''' SessionData only the empty-revision test can fail, and an empty list returns 0.
    ''' </summary>
    Public Function IsCBFirmwareRevisionAvailableInFWList(ByVal bDongle As Boolean) As enCommunicationErrors
        Dim eCommReturn As enCommunicationErrors = 0

        For Each oConnectedControlboxInfo In oCommBase.ConnectedControlboxInfoList
            Dim strConnectedDeviceFWRev = oConnectedControlboxInfo.getComparableFormattedFWRevision(bDongle)

            Dim oConnectedDeviceType = oConnectedControlboxInfo.getConnectedDeviceType(bDongle)
            Dim bIsFirmwareAvailable = oCommBase.SessionData?.isFirmwareAvailable(oConnectedDeviceType, strConnectedDeviceFWRev, True)
            If bIsFirmwareAvailable = False OrElse strConnectedDeviceFWRev = "" Then Return enCommunicationErrors.NoFirmwareAvailable
        Next

        Return eCommReturn
    End Function
    ''' <summary>
    ''' Looks up each device's type, or its dongle's type when bDongle is set, in the controlbox
    ''' list. It returns NoControlboxAvailable at the first miss. intControlboxID is passed ByRef on
    ''' every pass, so it holds whatever the last lookup left in it.
    ''' </summary>
    Public Function IsConnectedControlboxAvailableInCBList(ByVal bDongle As Boolean, Optional ByRef intControlboxID As Integer = -1) As enCommunicationErrors
        Dim eCommReturn As enCommunicationErrors = 0
        Dim oDeviceType As EDevice = 0
        Dim bIsControlboxAvailable As Boolean?

        For Each oConnectedControlboxInfo In oCommBase.ConnectedControlboxInfoList
            If Not bDongle Then
                oDeviceType = oConnectedControlboxInfo.Controlbox.DeviceType
            Else
                oDeviceType = oConnectedControlboxInfo.ConnectedDongle.DeviceType
            End If

            bIsControlboxAvailable = oCommBase.SessionData?.isControlboxTypeAvailableInCBList(oDeviceType, intControlboxID)
            ' A Nothing result, which happens when SessionData is missing, is not treated as
            ' False, so that device counts as available.
            If bIsControlboxAvailable = False Then Return enCommunicationErrors.NoControlboxAvailable
        Next

        Return eCommReturn
    End Function
#End Region

#Region "HSTouch Parameter functions with TaskFlow"
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadAndGetConnectedControlboxVersionInfo(ByRef data As List(Of (clsConnectedControlboxInfo, (String, String))),
            Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' data is replaced before the run, so the caller receives only this call's per-controlbox
        ' version pairs. Unlike the list functions above, this control uses SendConnect CONNECT.
        data = New List(Of (clsConnectedControlboxInfo, (String, String)))
        Return Me.ExecuteTaskFlow_None_VList(Of (String, String))(New CommandDelegateSimple(Of (String, String))(AddressOf oCommBase.ReadAndGetConnectedControlboxVersionInfo),
                                         New CommTaskControl With {.SendConnect = CommTaskControl.EConnect.CONNECT}, data, flow)
    End Function


    '   HSTouch transmission
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadHSTouchParameter(ByRef oTouchParameter As clsXmlZipFileHandler.STouchParameter,
                                           Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        ' Works on the first connected controlbox only. The returned pair goes into the flow as
        ' that device's entry, and the whole pair becomes OverallResult.
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.UploadHSTouchParameter(oCommBase.FirstConnectedControlboxInfo, oTouchParameter)

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' Same single-device pattern as the upload. It verifies the given touch parameter against the
    ''' first connected controlbox.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function VerifyHSTouchParameter(ByVal oTouchParameter As clsXmlZipFileHandler.STouchParameter,
                                           Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.VerifyHSTouchParameter(oCommBase.FirstConnectedControlboxInfo, oTouchParameter)

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' The parameter and the verify flag travel to CommBase as one tuple. The result is recorded
    ''' for the first connected controlbox.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function DownloadHSTouchParameter(ByVal oTouchParameter As clsXmlZipFileHandler.STouchParameter, ByVal verify As Boolean,
                                             Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.DownloadHSTouchParameter(oCommBase.FirstConnectedControlboxInfo, (oTouchParameter, verify))

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function
#End Region

#Region "LOGIClink functions with TaskFlow"

    ''' <summary>
    ''' Clears parameter layers on the first connected controlbox. The two Booleans decide whether
    ''' layers above and the active layer are included.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ClearLayers(ByVal oParameterType As LOGIClink.EParameterLayers, ByVal bAllLayerAbove As Boolean, ByVal bClearActiveLayer As Boolean,
                                Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.ClearLayers(oCommBase.FirstConnectedControlboxInfo, oParameterType, bAllLayerAbove, bClearActiveLayer)

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' Checks the image version against the given definition on the first connected controlbox
    ''' only.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function CheckLOGIClinkImageVersion(ByVal oLOGIClinkLLParameterDefinition As LOGIClinkLLParameterDefinition,
                                        Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.CheckLOGIClinkImageVersion(oCommBase.FirstConnectedControlboxInfo, oLOGIClinkLLParameterDefinition)

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' Reads the listed parameter IDs from the first connected controlbox. Per-parameter data and
    ''' error packet details come back through the ByRef arguments.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadLOGIClinkParameter(ByVal oParameterType As LOGIClink.EParameterLayers, ByVal lstParameterList As List(Of Integer), ByRef lstSingleParameterList As List(Of KeyValuePair(Of Integer, Byte())), ByRef ErrorPacketInfo As SPacketInfo,
                                Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.UploadLOGIClinkParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType, lstParameterList, lstSingleParameterList, ErrorPacketInfo)

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function
    ''' <summary>
    ''' Single-parameter overload. bFirstDeviceAccess is passed to CommBase, and the raw bytes
    ''' return through aSingleParameter.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function UploadLOGIClinkParameter(ByVal oParameterType As LOGIClink.EParameterLayers, ByVal iParameterID As Integer, ByVal bFirstDeviceAccess As Boolean, ByRef aSingleParameter As Byte(), ByRef ErrorPacketInfo As SPacketInfo,
                                Optional ByRef flow As CommTaskFlow(Of X) = Nothing) As CommTaskFlow(Of X)
        Dim iFlow As New CommTaskFlow(Of X)(Me.Self, If(flow Is Nothing, Nothing, flow.Clone))
        Dim iResult = oCommBase.UploadLOGIClinkParameter(oCommBase.FirstConnectedControlboxInfo, oParameterType, iParameterID, bFirstDeviceAccess, aSingleParameter, ErrorPacketInfo)

        iFlow.AddDevice(iResult.Item1, iResult.Item2, oCommBase.FirstConnectedControlboxInfo, Nothing)
        iFlow.OverallResult = iResult
        flow = iFlow
        Return flow
    End Function

#End Region

End Class
End Namespace
