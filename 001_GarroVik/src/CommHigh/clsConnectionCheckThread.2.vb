' Watches for connected control boxes, dongles, bootloaders and test devices on a background
' thread and reports each result to registered listeners as a list of SConnectedDeviceInfo. One
' shared instance is handed out by getInstance and bound to a clsCommHigh, whose
' CommunicationGUIHandler does all port and device work. The check loop runs about every 600 ms
' through GotoDisconnect, Disconnected (probe and open a port) and Check4Alive (re-check the
' device type found last), and pause, resume and deep sleep set flags that the loop polls between
' steps. A second thread, started by startContinuousCBCallbackThread after the check loop is
' stopped, waits for a device and runs a caller's callback once per connection. It then waits
' until the callback is reported finished and the device is unplugged or changed, and starts over.
Imports System.Threading
Imports Garrovik.Communication.Communication
Imports Garrovik.Communication
Imports Garrovik.Tools

Namespace CommHigh
    ''' <summary>
    ''' One process-wide instance serves both threads; every field below is touched both by the
    ''' thread loops and by callers on other threads, with only the delegate list held under a lock.
    ''' </summary>
    Public Class clsConnectionCheckThread

        ''' <summary>
        ''' Filled lazily by getInstance and never cleared, so every later call returns the same
        ''' object.
        ''' </summary>
        Private Shared oCCTSession As clsConnectionCheckThread = Nothing
        Private Shared ReadOnly padlock0 As New Object

        ''' <summary>
        ''' Waits up to 50 ms for padlock0, creates the instance on the first call, and rebinds
        ''' CommHigh on every call, so the clsCommHigh passed last is the one that both threads use
        ''' from then on. The lock is released in Finally only when TryEnter reports it was taken.
        ''' </summary>
        Friend Shared Function getInstance(ByVal oCommHigh As clsCommHigh) As clsConnectionCheckThread
            Dim lockWasTaken As Boolean = False
            Try
                System.Threading.Monitor.TryEnter(padlock0, 50, lockWasTaken)
                If (oCCTSession Is Nothing) Then
                    oCCTSession = New clsConnectionCheckThread()
                End If
                ' Overwritten on each call; running loops read CommunicationGUIHandler through
                ' this property on every pass, so passing a different clsCommHigh redirects them
                ' at once.
                oCCTSession.CommHigh = oCommHigh
                getInstance = oCCTSession
            Finally
                If lockWasTaken Then System.Threading.Monitor.Exit(padlock0)
            End Try
        End Function

        ''' <summary>
        ''' Private, so getInstance is the only way to obtain an instance.
        ''' </summary>
        Private Sub New()

        End Sub


        ''' <summary>
        ''' Stays Nothing until getInstance sets it; CommunicationGUIHandler and every loop step go
        ''' through it, so nothing here works before getInstance has been called.
        ''' </summary>
        Friend Property CommHigh As clsCommHigh = Nothing

        ''' <summary>
        ''' Holds the Communication GUI handler for convient access
        ''' </summary>
        ''' <value>The communication GUI handler.</value>
        ''' <returns>The communication GUI handler.</returns>
        Public ReadOnly Property CommunicationGUIHandler As clsCommunicationGUIHandler
            Get
                ' Read anew on each access, so there is no cached handler; with CommHigh still
                ' Nothing this throws NullReferenceException.
                Return CommHigh.CommunicationGUIHandler
            End Get
        End Property

#Region "Continuous control box callback in thread"
        ''' <summary>
        ''' If true, control box callback works only on change of the CB mode.
        ''' </summary>
        Public Shared Property CheckControlboxChangedContinuousMode As Boolean = False
        ''' <summary>
        ''' If true, control box callback works on change of the CB mode and production data.
        ''' </summary>
        Public Shared Property CheckControlboxChangedContinuousModeProductionData As Boolean = False
        ''' <summary>
        ''' If true, a control box running the target firmware of the flash image is not treated as changed.
        ''' </summary>
        Public Shared Property CheckControlboxChangedContinuousModeIgnoreTargetFirmware As Boolean = False

#End Region

#Region "Continuous control box callback in thread"

#Region "CBCheckThread infrastructure"

        ''' <summary>
        ''' Current step of the check loop. Caller threads write it through setCBConnectionState,
        ''' while the loop also writes it directly; the initial Disconnected is replaced by
        ''' GotoDisconnect when startCBCheckThread runs.
        ''' </summary>
        Private oCBConnectionState As enConnectionState = enConnectionState.Disconnected

        ''' <summary>
        ''' Handle of the check loop thread; Nothing before the first start and after
        ''' stopCBCheckThread, which is what IsConnectionCheckThreadAvailable tests.
        ''' </summary>
        Private oCBCheckThread As Thread
        ''' <summary>
        ''' Polled only at the top of each loop iteration, so setting it alone lets the current pass
        ''' finish first; startCBCheckThread must reset it before starting a new thread.
        ''' </summary>
        Private bCBThreadExitFlag As Boolean = False
        ''' <summary>
        ''' Set True on each iteration and False when the loop leaves normally; stopCBCheckThread
        ''' also resets it because an aborted loop never reaches its last line.
        ''' </summary>
        Private bCBThreadStarted As Boolean = False

        ''' <summary>
        ''' Target length of one check pass in milliseconds.
        ''' checkCBCommunicationReady_ThreadIsPaused also uses it as a poll count: 600 polls of 10
        ''' ms gives a wait of about 6 seconds at most.
        ''' </summary>
        Private Const C_CBCONNECTIONTHREAD_SLEEP As Integer = 600

        ''' <summary>
        ''' Guards dCommUpdateInfo; add, remove and notify all take it, so a list change never
        ''' overlaps an iteration over the list.
        ''' </summary>
        Private Shared ReadOnly padlockD0 As Object = New Object

        ''' <summary>
        ''' Listeners that receive every status report; entries are kept in adding order and may
        ''' repeat.
        ''' </summary>
        Private dCommUpdateInfo As New List(Of delegateCBInfoUpdate)

        ''' <summary>
        ''' Appends without checking for duplicates, so a delegate added twice is called twice per
        ''' report.
        ''' </summary>
        Public Sub addInfoCOMStatusDelegate(ByVal d As delegateCBInfoUpdate)
            SyncLock padlockD0
                dCommUpdateInfo.Add(d)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Removing a delegate that is not in the list does nothing; if it was added twice, one
        ''' call removes only the first copy.
        ''' </summary>
        Public Sub removeInfoCOMStatusDelegate(ByVal d As delegateCBInfoUpdate)
            SyncLock padlockD0
                If dCommUpdateInfo.Contains(d) Then dCommUpdateInfo.Remove(d)
            End SyncLock
        End Sub

        ''' <summary>
        ''' Wraps a single report in a one-element list so listeners always receive a list, whether
        ''' one device or several were found.
        ''' </summary>
        Public Sub updateCommStatusInfo(ByVal oCBInfo As SConnectedDeviceInfo)
            updateCommStatusInfo(New List(Of SConnectedDeviceInfo)(New SConnectedDeviceInfo() {oCBInfo}))
        End Sub

        ''' <summary>
        ''' Queues each non-Nothing listener with BeginInvoke, so listeners run asynchronously on
        ''' pool threads and this call returns without waiting for them. All listeners receive the
        ''' same list instance. The lock covers only the queuing, and an exception thrown while
        ''' queuing one listener is swallowed so the others still get the report.
        ''' </summary>
        Public Sub updateCommStatusInfo(ByVal lstCBInfo As List(Of SConnectedDeviceInfo))
            SyncLock padlockD0
                For Each dCommUpdateInfoCOMStatus As delegateCBInfoUpdate In dCommUpdateInfo
                    If dCommUpdateInfoCOMStatus IsNot Nothing Then
                        Try
                            dCommUpdateInfoCOMStatus.BeginInvoke(lstCBInfo, Nothing, Nothing)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End SyncLock
        End Sub

        ''' <summary>
        ''' True while the loop is inside a pass doing device I/O; the loop clears it before each
        ''' sleep, and pause_CBCommunication waits for it to become False.
        ''' </summary>
        Public Property IsCBCheckThreadCommunicationActive As Boolean = False

        ''' <summary>
        ''' Starts True so the loop stays idle until startCBCheckThread clears it. The Disconnected
        ''' and Check4Alive steps test it again between device calls, so a pause requested mid-pass
        ''' cuts the pass short at the next test.
        ''' </summary>
        Private Property IsCBCommunicationPaused As Boolean = True

        ''' <summary>
        ''' Backing field for IsCBCommunicationDeepSleep.
        ''' </summary>
        Private bCBCommuncationDeepSleep As Boolean = False

        ''' <summary>
        ''' Entering deep sleep also pauses the loop, but leaving it does not resume it;
        ''' resume_CBCommunication must be called afterwards. While deep sleep is set,
        ''' setCBConnectionState leaves the state unchanged and resume_CBCommunication does nothing.
        ''' </summary>
        Public Property IsCBCommunicationDeepSleep As Boolean
            Get
                Return bCBCommuncationDeepSleep
            End Get
            Set(ByVal value As Boolean)
                bCBCommuncationDeepSleep = value
                If bCBCommuncationDeepSleep Then
                    IsCBCommunicationPaused = True
                End If
            End Set
        End Property


        ''' <summary>
        ''' Tests only that a handle exists, not that the thread is still alive, so it stays True
        ''' until stopCBCheckThread clears the handle.
        ''' </summary>
        Public ReadOnly Property IsConnectionCheckThreadAvailable As Boolean
            Get
                Return oCBCheckThread IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Restarts the check loop from scratch: sends a burst to the first connected control box,
        ''' stops any running loop, prepares a new background thread, requests GotoDisconnect so the
        ''' first pass rebuilds the device info and reports nothing connected, clears the pause flag
        ''' and starts the thread. All flags are set before Start so the first iteration already
        ''' sees them. The burst call needs CommHigh and a first control box info, so it fails if
        ''' either is missing.
        ''' </summary>
        Public Sub startCBCheckThread()
            CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.SendBurst()
            ' Calling start twice therefore leaves one loop; the old thread is aborted, not
            ' joined.
            If IsConnectionCheckThreadAvailable Then stopCBCheckThread()
            oCBCheckThread = New Thread(AddressOf startCBCheckThreadMethod)
            oCBCheckThread.IsBackground = True
            oCBCheckThread.Priority = ThreadPriority.BelowNormal
            oCBCheckThread.Name = "CBConnectionCheckThread"
            ' stopCBCheckThread left this True; without the reset the new thread would leave its
            ' loop on its first test.
            bCBThreadExitFlag = False
            ' Under deep sleep this call leaves the state unchanged and returns False, so the loop
            ' keeps its previous step.
            setCBConnectionState(enConnectionState.GotoDisconnect)
            ' Written directly rather than through resume_CBCommunication, so the pause is cleared
            ' even under deep sleep; the loop then takes its deep-sleep branch and idles in 5 ms
            ' steps.
            IsCBCommunicationPaused = False
            oCBCheckThread.Start()
        End Sub

        ''' <summary>
        ''' Sets the exit flag and aborts the thread, which interrupts a pass even in the middle of
        ''' device I/O. Abort is not followed by Join, so the old thread may still be unwinding when
        ''' this returns. Exceptions from Abort are swallowed, and the Finally block always clears
        ''' the handle and both status flags.
        ''' </summary>
        Public Sub stopCBCheckThread()
            Try
                bCBThreadExitFlag = True
                If oCBCheckThread IsNot Nothing Then oCBCheckThread.Abort()
            Catch ex As ThreadAbortException

            Catch ex1 As Exception

            Finally
                oCBCheckThread = Nothing
                ' An aborted loop cannot clear this itself; leaving it True would make a later
                ' pause wait the full 6 seconds.
                IsCBCheckThreadCommunicationActive = False
                bCBThreadStarted = False
            End Try

        End Sub

        ''' <summary>
        ''' Sets the flag and then blocks the caller until the current pass ends or about 6 seconds
        ''' pass; after a normal return the loop is idle in its 600 ms paused sleep.
        ''' </summary>
        Public Sub pause_CBCommunication()
            IsCBCommunicationPaused = True
            checkCBCommunicationReady_ThreadIsPaused()
        End Sub

        ''' <summary>
        ''' Same as the overload without a state, but also stores the step at which the loop will
        ''' start once resumed; under deep sleep the stored step is left as it is.
        ''' </summary>
        Public Sub pause_CBCommunication(ByVal oConnectionState As enConnectionState)
            IsCBCommunicationPaused = True
            setCBConnectionState(oConnectionState)
            checkCBCommunicationReady_ThreadIsPaused()
        End Sub

        ''' <summary>
        ''' Does nothing under deep sleep, so the loop stays paused. The default Check4Alive
        ''' re-checks the device type found last instead of probing again; passing GotoDisconnect
        ''' forces a full rescan. If no device was found before, Check4Alive finds oPreCBState NONE
        ''' and turns into GotoDisconnect on the next pass.
        ''' </summary>
        Public Sub resume_CBCommunication(Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
            If Not IsCBCommunicationDeepSleep Then
                IsCBCommunicationPaused = False
                setCBConnectionState(oConnectionState)
            End If
        End Sub

        ''' <summary>
        ''' Polls the active flag every 10 ms and stops after 600 polls, about 6 seconds. It returns
        ''' True both when the loop went idle and when the wait timed out, so callers cannot tell
        ''' the two cases apart.
        ''' </summary>
        Private Function checkCBCommunicationReady_ThreadIsPaused() As Boolean
            Dim iCounter As Integer = 0
            While IsCBCheckThreadCommunicationActive
                Thread.Sleep(10)
                iCounter += 1
                Dim iModulo As Integer = iCounter Mod 10
                If iCounter >= C_CBCONNECTIONTHREAD_SLEEP Then Exit While
            End While
            Return True
        End Function

        ''' <summary>
        ''' Every write from outside the loop goes through here. Under deep sleep the stored state
        ''' is left as it is and False is returned; the callers shown ignore the return value.
        ''' </summary>
        Private Function setCBConnectionState(ByVal oState As enConnectionState) As Boolean
            If IsCBCommunicationDeepSleep Then
                oState = enConnectionState.GotoDisconnect
                setCBConnectionState = False
            Else
                oCBConnectionState = oState
                setCBConnectionState = True
            End If
        End Function

        ''' <summary>
        ''' Body of the check thread: one pass per iteration, timed so that work plus sleep take
        ''' about 600 ms. Each pass reads oCBConnectionState, acts once, may set the next state, and
        ''' reports through updateCommStatusInfo. The Exit Select statements throughout leave the
        ''' current Case without a report and without a state change, so the next pass repeats the
        ''' same step.
        ''' </summary>
        Private Sub startCBCheckThreadMethod()
            ' A Static local keeps its value between calls on this instance, so a restarted thread
            ' sees the type found by the previous one until GotoDisconnect resets it to NONE.
            ' Check4Alive uses it to choose how to re-check the device.
            Static oPreCBState As enDeviceConnectionType = enDeviceConnectionType.NONE

            ' Measures each working pass so the closing sleep only tops the pass up to 600 ms.
            Dim Stopwatch As New System.Diagnostics.Stopwatch()
            ' Checked only here; an aborted thread never reaches the final reset below.
            While Not bCBThreadExitFlag
                bCBThreadStarted = True
                ' Paused: clears the active flag so pause_CBCommunication can return, then sleeps
                ' a full 600 ms, so a resume can take up to 600 ms to be picked up.
                If IsCBCommunicationPaused Then
                    IsCBCheckThreadCommunicationActive = False
                    Thread.Sleep(C_CBCONNECTIONTHREAD_SLEEP)
                ElseIf Not IsCBCommunicationDeepSleep Then
                    IsCBCheckThreadCommunicationActive = True
                    Stopwatch.Reset()
                    Stopwatch.Start()
                    ' One step of the connection state machine per pass; changes made by other
                    ' threads during a pass take effect on the next pass.
                    Select Case oCBConnectionState
                        ' Forgets the device type, creates a fresh first control box info, reports
                        ' nothing connected and moves to Disconnected. The state is written
                        ' directly, so the next pass probes for devices even when the previous
                        ' step came from a caller.
                        Case enConnectionState.GotoDisconnect
                            oPreCBState = enDeviceConnectionType.NONE
                            CommunicationGUIHandler.createNewConnectedControlboxInfo()
                            updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                            oCBConnectionState = enConnectionState.Disconnected
                        ' Probes in a fixed order and stops at the first hit: a LOGIClink adapter;
                        ' the multi-device bus behind a USB2LogicDrive converter; a plain serial
                        ' control box with branding and dongle checks; bootloaders over USB
                        ' multi-device, CAN or serial; and last a classic test device. A hit
                        ' normally sets oPreCBState, reports the device and moves to Check4Alive.
                        Case enConnectionState.Disconnected
                            oPreCBState = enDeviceConnectionType.NONE
                            If Not IsCBCommunicationPaused Then
                                ' With opening the COM port switched off, every pass reports
                                ' nothing connected and stays in Disconnected.
                                If CommunicationGUIHandler.DontOpenCOMPort Then
                                    updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                Else
                                    ' Passed to the multi-device open call below, which can set it
                                    ' when it sees a bus collision; it is not read on any other
                                    ' path.
                                    Dim bBusCollisionDetected As Boolean = False
                                    If CommunicationGUIHandler.IsLOGIClinkAdapterConnected() Then
                                        ' LOGIClink path: a successful open reports the first
                                        ' control box and moves to Check4Alive. A pause during the
                                        ' open ends the pass before the report, with oPreCBState
                                        ' already set to CONTROLBOX.
                                        If CommunicationGUIHandler.initControlboxOpenPort(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_LOGICLINK) Then
                                            oPreCBState = enDeviceConnectionType.CONTROLBOX
                                            If IsCBCommunicationPaused Then Exit Select
                                            updateCommStatusInfo(New SConnectedDeviceInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo()))
                                            ' Moves on only if no caller changed the state during
                                            ' the probe, so a state set from outside meanwhile is
                                            ' not overwritten.
                                            If oCBConnectionState = enConnectionState.Disconnected Then setCBConnectionState(enConnectionState.Check4Alive)
                                            Exit Select
                                        End If
                                    End If
                                    ' Asked again: when the adapter is present but its port could
                                    ' not be opened, this test fails, the pass ends without any
                                    ' report and the next pass retries.
                                    If Not CommunicationGUIHandler.IsLOGIClinkAdapterConnected() Then
                                        ' AndAlso skips the open call when no converter is
                                        ' present; the non-short-circuit Or runs the open call
                                        ' first and then also accepts a reported bus collision, so
                                        ' the branch is taken on either a successful open or a
                                        ' collision.
                                        If CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso (CommunicationGUIHandler.initControlboxOpenPort(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_MULTIDEVICE Or EnumDeviceClass.DEVICECLASS_SYSTEMLOAD_PC_CONTROLL, bBusCollisionDetected) Or bBusCollisionDetected) Then
                                            If Not IsCBCommunicationPaused Then
                                                ' A collision is shown in the GUI and the state
                                                ' stays Disconnected, so the bus is probed again on
                                                ' the next pass.
                                                If bBusCollisionDetected Then
                                                    Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError()
                                                Else
                                                    ' Filled by the branding check with only the boxes
                                                    ' that may be talked to; the check returning False
                                                    ' yields a "nothing connected" report.
                                                    Dim oConnectedControlboxInfoList As New List(Of clsConnectedControlboxInfo)
                                                    If CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedControlboxInfoList) Then
                                                        Dim oSConnectedDeviceInfoList As New List(Of SConnectedDeviceInfo)
                                                        ' One-based label per device, passed as a string:
                                                        ' three allowed boxes are labelled "1", "2" and "3"
                                                        ' in list order.
                                                        Dim iDeviceIndex As Integer = 0
                                                        For Each oConnectedControlboxInfo_ As clsConnectedControlboxInfo In oConnectedControlboxInfoList
                                                            iDeviceIndex += 1
                                                            oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(oConnectedControlboxInfo_.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, oConnectedControlboxInfo_, oConnectedControlboxInfo_.DeviceType, oConnectedControlboxInfo_.FirmwareRevision, oConnectedControlboxInfo_.ConfigVersion, oConnectedControlboxInfo_.FactoryVersion, oConnectedControlboxInfo_.AdaptiveVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo(oConnectedControlboxInfo_), iDeviceIndex.ToString))
                                                        Next
                                                        ' The list is reported and the loop moves to
                                                        ' Check4Alive only when at least one box passed
                                                        ' branding and the state is unchanged; with zero
                                                        ' boxes, or a state changed meanwhile, "nothing
                                                        ' connected" is reported even though a list was
                                                        ' built.
                                                        If oConnectedControlboxInfoList.Count > 0 AndAlso oCBConnectionState = enConnectionState.Disconnected Then
                                                            oPreCBState = enDeviceConnectionType.CONTROLBOX
                                                            setCBConnectionState(enConnectionState.Check4Alive)
                                                            updateCommStatusInfo(oSConnectedDeviceInfoList)
                                                        Else
                                                            updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                        End If
                                                    Else
                                                        updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                    End If
                                                End If
                                            End If
                                        Else
                                            ' Serial path without the converter. Every branch
                                            ' under a successful open ends at the shared move to
                                            ' Check4Alive unless a pause or the name filter ends
                                            ' the pass first.
                                            If Not CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected Then
                                                ' A DEVICECLASS_NORMAL open that succeeds leads to
                                                ' the branding check, then the dongle check, then
                                                ' reading the dongle image.
                                                If CommunicationGUIHandler.initControlboxOpenPort(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_NORMAL) Then
                                                    If IsCBCommunicationPaused Then Exit Select
                                                    If CommunicationGUIHandler.isCBCommunicationAllowedOfBranding() Then
                                                        If IsCBCommunicationPaused Then Exit Select
                                                        ' The dongle branch and the control box branch below
                                                        ' differ only in what is reported; both fall through
                                                        ' to the same move to Check4Alive.
                                                        If CommunicationGUIHandler.checkIsDongleConnected() Then 'works also if there is no dongle connected
                                                            If IsCBCommunicationPaused Then Exit Select
                                                            Dim eCommErr_Dongle As enCommunicationErrors = CommunicationGUIHandler.readDongleDataImage()
                                                            ' A readable image is reported as a connected dongle
                                                            ' whether or not ConnectedDongle.IsValid holds; both
                                                            ' branches send the same report.
                                                            If eCommErr_Dongle = enCommunicationErrors.OK Then
                                                                'read dongle information
                                                                If IsCBCommunicationPaused Then Exit Select
                                                                If CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                                                                    oPreCBState = enDeviceConnectionType.DONGLE
                                                                    updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                                Else
                                                                    oPreCBState = enDeviceConnectionType.DONGLE
                                                                    updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                                End If
                                                            ElseIf eCommErr_Dongle = enCommunicationErrors.DONGLE_INVALID_FIRMWARE Or eCommErr_Dongle = enCommunicationErrors.DONGLE_INVALID_FIRMWARE_3FA2xx Then
                                                                oPreCBState = enDeviceConnectionType.DONGLE
                                                                'dongle found but firmware is incompatible
                                                                If IsCBCommunicationPaused Then Exit Select
                                                                updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                            Else
                                                                ' Any other read error reports nothing connected,
                                                                ' yet oPreCBState is DONGLE and the state still
                                                                ' moves to Check4Alive below, so the next pass
                                                                ' re-checks it through the control box and dongle
                                                                ' case.
                                                                oPreCBState = enDeviceConnectionType.DONGLE
                                                                updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                            End If
                                                        Else
                                                            ' No dongle answered, so the opened port is treated
                                                            ' as a single control box.
                                                            oPreCBState = enDeviceConnectionType.CONTROLBOX
                                                            If IsCBCommunicationPaused Then Exit Select
                                                            Dim oSerial As New SConnectedDeviceInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo)
                                                            ' Filter on the display text: if it is blank after
                                                            ' removing spaces or has fewer than 6 characters,
                                                            ' nothing is reported and Exit Select skips the move
                                                            ' to Check4Alive, so the next pass probes again. A
                                                            ' four-character name, for example, is dropped this
                                                            ' way.
                                                            If oSerial.DisplayNameAndVersion.Replace(" ", "") = "" Or oSerial.DisplayNameAndVersion.Length < 6 Then Exit Select
                                                            updateCommStatusInfo(oSerial)
                                                        End If
                                                    Else
                                                        ' Branding refused: nothing connected is reported,
                                                        ' but the state still moves to Check4Alive below.
                                                        updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                    End If
                                                    ' Reached after every completed serial branch,
                                                    ' including the refused and failed ones above; the
                                                    ' state changes only if no caller changed it during
                                                    ' the probe.
                                                    If oCBConnectionState = enConnectionState.Disconnected Then setCBConnectionState(enConnectionState.Check4Alive)
                                                    Exit Select
                                                End If
                                            End If
                                            ' Reached only when no control box port was opened
                                            ' above; bootloaders are tried next, and then the
                                            ' classic test device.
                                            If Not IsCBCommunicationPaused Then
                                                ' USB multi-device bootloaders: every entry of
                                                ' ConnectedControlboxInfoList is reported as a
                                                ' bootloader. Unlike the control box paths, the move
                                                ' to Check4Alive here does not first check that the
                                                ' state is still Disconnected.
                                                If CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso CommunicationGUIHandler.initBootloader(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumBootloaderClass.BTL_USB_MULTIDEVICE) Then
                                                    oPreCBState = enDeviceConnectionType.BOOTLOADER
                                                    If Not IsCBCommunicationPaused Then
                                                        setCBConnectionState(enConnectionState.Check4Alive)
                                                        Dim oSConnectedDeviceInfoList As New List(Of SConnectedDeviceInfo)
                                                        For Each oConnectedControlboxInfo_ As clsConnectedControlboxInfo In CommunicationGUIHandler.ConnectedControlboxInfoList
                                                            oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(True, enDeviceConnectionType.BOOTLOADER, oConnectedControlboxInfo_, oConnectedControlboxInfo_.BootloaderType, oConnectedControlboxInfo_.BootloaderVersion, CommunicationGUIHandler.getBootloaderVersionInfo(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedControlboxInfo_)))
                                                        Next
                                                        updateCommStatusInfo(oSConnectedDeviceInfoList)
                                                    End If
                                                ElseIf CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso CommunicationGUIHandler.initBootloader(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumBootloaderClass.BTL_ECU_OVER_CAN) Then
                                                    oPreCBState = enDeviceConnectionType.BOOTLOADER
                                                    If Not IsCBCommunicationPaused Then
                                                        setCBConnectionState(enConnectionState.Check4Alive)
                                                        Dim oSConnectedDeviceInfoList As New List(Of SConnectedDeviceInfo)
                                                        For Each oConnectedControlboxInfo_ As clsConnectedControlboxInfo In CommunicationGUIHandler.ConnectedControlboxInfoList
                                                            oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(True, enDeviceConnectionType.BOOTLOADER, oConnectedControlboxInfo_, oConnectedControlboxInfo_.BootloaderType, oConnectedControlboxInfo_.BootloaderVersion, CommunicationGUIHandler.getBootloaderVersionInfo(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedControlboxInfo_)))
                                                        Next
                                                        updateCommStatusInfo(oSConnectedDeviceInfoList)
                                                    End If
                                                ElseIf Not CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso CommunicationGUIHandler.initBootloader(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumBootloaderClass.BTL_ECU_OVER_SERIAL) Then
                                                    oPreCBState = enDeviceConnectionType.BOOTLOADER
                                                    If Not IsCBCommunicationPaused Then
                                                        setCBConnectionState(enConnectionState.Check4Alive)
                                                        updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.BOOTLOADER, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.BootloaderType, CommunicationGUIHandler.FirstConnectedControlboxInfo.BootloaderVersion, CommunicationGUIHandler.getBootloaderVersionInfo))
                                                    End If
                                                Else
                                                    ' Last resort: a classic test device on the serial
                                                    ' port; with the converter present, nothing
                                                    ' connected is reported instead.
                                                    If Not CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected Then
                                                        If CommunicationGUIHandler.initControlboxOpenPort(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_CLASSIC) Then
                                                            oPreCBState = enDeviceConnectionType.TESTDEVICE
                                                            If IsCBCommunicationPaused Then Exit Select
                                                            Dim oSerial As New SConnectedDeviceInfo(True, enDeviceConnectionType.TESTDEVICE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo)
                                                            ' Same display-text filter as the serial control
                                                            ' box; here the move to Check4Alive comes only after
                                                            ' the filter passes, so a rejected name leaves the
                                                            ' loop probing.
                                                            If oSerial.DisplayNameAndVersion.Replace(" ", "") = "" Or oSerial.DisplayNameAndVersion.Length < 6 Then Exit Select
                                                            setCBConnectionState(enConnectionState.Check4Alive)
                                                            updateCommStatusInfo(oSerial)
                                                        Else
                                                            ' No device of any kind answered; nothing connected
                                                            ' is reported unless a pause came in meanwhile.
                                                            If Not IsCBCommunicationPaused Then updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                        End If
                                                    Else
                                                        If Not IsCBCommunicationPaused Then updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ' Re-checks the device recorded in oPreCBState. Any failure sets
                        ' bDeviceNotAvailable, which at the end of this Case requests
                        ' GotoDisconnect, so the next pass clears the info and the pass after it
                        ' probes again.
                        Case enConnectionState.Check4Alive
                            If Not IsCBCommunicationPaused Then
                                Dim bDeviceNotAvailable As Boolean = False
                                Select Case oPreCBState
                                    ' Control box or dongle: tried as a LOGIClink box, a single
                                    ' box on the converter, a multi-device bus, or a plain serial
                                    ' box, in that order; if none answers, the device counts as
                                    ' gone.
                                    Case enDeviceConnectionType.CONTROLBOX, enDeviceConnectionType.DONGLE
                                        ' The AndAlso means checkCBIsAlive is called only when the
                                        ' adapter is present.
                                        If CommunicationGUIHandler.IsLOGIClinkAdapterConnected() AndAlso CommunicationGUIHandler.checkCBIsAlive(clsCommunicationGUIHandler.enCCThreadHandling.NONE, False, EnumDeviceClass.DEVICECLASS_LOGICLINK) Then
                                            If Not IsCBCommunicationPaused Then
                                                Dim oSerial As New SConnectedDeviceInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo)
                                                updateCommStatusInfo(oSerial)
                                            End If
                                        ElseIf CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso (Not CommunicationGUIHandler.IsMultiDeviceSystemConnected And Not CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport) AndAlso CommunicationGUIHandler.checkCBIsAlive(clsCommunicationGUIHandler.enCCThreadHandling.NONE, False, EnumDeviceClass.DEVICECLASS_MULTIDEVICE) Then
                                            If CommunicationGUIHandler.isCBCommunicationAllowedOfBranding() Then
                                                If Not IsCBCommunicationPaused Then
                                                    updateCommStatusInfo(New SConnectedDeviceInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                End If
                                            Else
                                                updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                            End If
                                        ElseIf CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso CommunicationGUIHandler.checkCBIsAliveAllConnectedControlboxList(clsCommunicationGUIHandler.enCCThreadHandling.NONE, False, EnumDeviceClass.DEVICECLASS_MULTIDEVICE Or EnumDeviceClass.DEVICECLASS_SYSTEMLOAD_PC_CONTROLL, False) Then
                                            If IsCBCommunicationPaused Then Exit Select
                                            Dim oConnectedControlboxInfoListAllowedBranding As New List(Of clsConnectedControlboxInfo)
                                            If CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedControlboxInfoListAllowedBranding) Then
                                                Dim oSConnectedDeviceInfoList As New List(Of SConnectedDeviceInfo)
                                                Dim iDeviceIndex As Integer = 0
                                                For Each oConnectedControlboxInfo_ As clsConnectedControlboxInfo In oConnectedControlboxInfoListAllowedBranding
                                                    iDeviceIndex += 1
                                                    oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(oConnectedControlboxInfo_.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, oConnectedControlboxInfo_, oConnectedControlboxInfo_.DeviceType, oConnectedControlboxInfo_.FirmwareRevision, oConnectedControlboxInfo_.ConfigVersion, oConnectedControlboxInfo_.FactoryVersion, oConnectedControlboxInfo_.AdaptiveVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo(oConnectedControlboxInfo_), iDeviceIndex.ToString))
                                                Next
                                                ' Only for an IMultiDeviceControlbox; bootloaders
                                                ' are appended after the control boxes and only
                                                ' those that answer isBootloaderAlive.
                                                If TypeOf CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox Is IMultiDeviceControlbox Then
                                                    Dim oConnectedBootloaderList As New List(Of clsConnectedControlboxInfo)
                                                    CommunicationGUIHandler.initBootloader(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumBootloaderClass.BTL_USB_MULTIDEVICE, True, oConnectedBootloaderList)
                                                    Dim iBTLDeviceIndex As Integer = 0
                                                    For Each oConnectedBootloader As clsConnectedControlboxInfo In oConnectedBootloaderList
                                                        If CommunicationGUIHandler.isBootloaderAlive(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedBootloader) Then
                                                            iBTLDeviceIndex += 1
                                                            oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(True, enDeviceConnectionType.BOOTLOADER, oConnectedBootloader, oConnectedBootloader.BootloaderType, oConnectedBootloader.BootloaderVersion, CommunicationGUIHandler.getBootloaderVersionInfo(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedBootloader)))
                                                        End If
                                                    Next
                                                End If

                                                ' Sent before the slave check below, so one pass can
                                                ' report devices and then still end with a
                                                ' disconnect report.
                                                updateCommStatusInfo(oSConnectedDeviceInfoList)

                                                If CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso TypeOf CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox Is IMultiDeviceControlbox Then
                                                    'Check for any other control box connected to the bus.
                                                    Dim oSearch4SlavesResult As IMultiDeviceControlbox.EnumCANError = IMultiDeviceControlbox.EnumCANError.CAN_NONE
                                                    Dim oIMultiDeviceControlbox As IMultiDeviceControlbox = CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox
                                                    Dim lstSlaveTXList As New List(Of Byte())
                                                    ' A non-negative slave count that differs from the
                                                    ' known list means boxes were added or removed, so
                                                    ' the list is rebuilt through GotoDisconnect. With 3
                                                    ' known boxes, a result of 2 disconnects; a result
                                                    ' of 3 goes on to the bus-state check.
                                                    Dim iSearch4SlavesCount As Integer = oIMultiDeviceControlbox.Search4Slaves(lstSlaveTXList, oSearch4SlavesResult)
                                                    If iSearch4SlavesCount >= 0 AndAlso iSearch4SlavesCount <> CommunicationGUIHandler.ConnectedControlboxInfoList.Count Then
                                                        bDeviceNotAvailable = True
                                                        Exit Select
                                                    Else
                                                        Dim lstSlaveTXListCheck As New List(Of Byte())
                                                        ' A second search on the raw serial port; a negative
                                                        ' result together with a bus-off, bus-passive or
                                                        ' bus-warning state is shown as a collision and
                                                        ' treated as the device being gone. The Or chain
                                                        ' evaluates all three comparisons.
                                                        If 0 > Garrovik.Communication.UnknownXCPOnCANControlbox.Search4Slaves(lstSlaveTXListCheck, CommunicationGUIHandler.CBCommunicationObject.SerialPort, oSearch4SlavesResult) AndAlso (oSearch4SlavesResult = IMultiDeviceControlbox.EnumCANError.CAN_BUS_OFF Or oSearch4SlavesResult = IMultiDeviceControlbox.EnumCANError.CAN_BUS_PASSIVE Or oSearch4SlavesResult = IMultiDeviceControlbox.EnumCANError.CAN_BUS_WARNING) Then
                                                            'bus collision detected
                                                            Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError(oSearch4SlavesResult)
                                                            bDeviceNotAvailable = True
                                                            Exit Select
                                                        End If
                                                        ' Reached when the first search failed without a
                                                        ' collision state being found.
                                                        If iSearch4SlavesCount < 0 Then
                                                            'not no device connected, so it is an error.
                                                            bDeviceNotAvailable = True
                                                            Exit Select
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' No box passed branding: nothing connected is
                                                ' reported, but the state stays Check4Alive, so the
                                                ' bus is checked again next pass.
                                                updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                            End If
                                        ElseIf Not CommunicationGUIHandler.IsMultiDeviceSystemConnected And Not CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected AndAlso CommunicationGUIHandler.checkCBIsAlive(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_NORMAL) Then
                                            If CommunicationGUIHandler.isCBCommunicationAllowedOfBranding() Then
                                                If Not IsCBCommunicationPaused Then
                                                    Dim bDongleConnectedIsInvalid As Boolean = False
                                                    ' A dongle known from earlier is checked first with
                                                    ' the default call and then with the extra
                                                    ' arguments; if neither finds it, the list is
                                                    ' rebuilt through GotoDisconnect.
                                                    If CommunicationGUIHandler.FirstConnectedControlboxInfo.IsDongleConnected Then
                                                        If CommunicationGUIHandler.checkIsDongleConnected Then
                                                            If IsCBCommunicationPaused Then Exit Select
                                                            ' An invalid dongle is not reported here; the image
                                                            ' is read again below and the result decides the
                                                            ' report.
                                                            bDongleConnectedIsInvalid = Not CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid
                                                            If Not bDongleConnectedIsInvalid Then
                                                                updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                            End If
                                                        ElseIf CommunicationGUIHandler.checkIsDongleConnected(clsCommunicationGUIHandler.enCCThreadHandling.NONE, False) Then
                                                            'special check for dongle uncompatible version because of lib fw version change
                                                            If IsCBCommunicationPaused Then Exit Select
                                                            bDongleConnectedIsInvalid = Not CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid
                                                            If Not bDongleConnectedIsInvalid Then
                                                                updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                            End If
                                                        Else
                                                            If IsCBCommunicationPaused Then Exit Select
                                                            ' The dongle is gone: the list is rebuilt and
                                                            ' nothing connected is reported. bDeviceNotAvailable
                                                            ' stays False, so the closing block does not send a
                                                            ' second report.
                                                            setCBConnectionState(enConnectionState.GotoDisconnect)
                                                            updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                        End If
                                                        ' Re-reading the image repeats the Disconnected
                                                        ' handling: a readable image and the three firmware
                                                        ' errors are reported as a connected dongle, and any
                                                        ' other error reports nothing connected while the
                                                        ' state stays Check4Alive.
                                                        If bDongleConnectedIsInvalid Then
                                                            Dim eCommErr_Dongle As enCommunicationErrors = CommunicationGUIHandler.readDongleDataImage()
                                                            If eCommErr_Dongle = enCommunicationErrors.OK Then
                                                                If Not IsCBCommunicationPaused Then
                                                                    If CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                                                                        updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                                    Else
                                                                        updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                                    End If
                                                                End If
                                                            ElseIf eCommErr_Dongle = enCommunicationErrors.DONGLE_INVALID_FIRMWARE Or eCommErr_Dongle = enCommunicationErrors.DONGLE_INVALID_FIRMWARE_3FA2xx Or eCommErr_Dongle = enCommunicationErrors.DONGLE_INVALID_FIRMWARE_3FA2xx_INITSEQ Then
                                                                'dongle found but firmware is incompatible so keep it running.
                                                                If Not IsCBCommunicationPaused Then updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.DONGLE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion, CommunicationGUIHandler.getConnectedDongleVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                            Else
                                                                updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                            End If
                                                        End If
                                                    ElseIf CommunicationGUIHandler.checkIsDongleConnected() Then
                                                        setCBConnectionState(enConnectionState.GotoDisconnect)
                                                        updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                                    Else
                                                        ' Plain control box, no dongle before or now:
                                                        ' reported with its alive flag and versions.
                                                        updateCommStatusInfo(New SConnectedDeviceInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo(CommunicationGUIHandler.FirstConnectedControlboxInfo)))
                                                    End If
                                                End If
                                            Else
                                                updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                            End If
                                        Else
                                            ' None of the four ways answered, so the box counts as
                                            ' gone.
                                            bDeviceNotAvailable = True
                                        End If
                                    ' Bootloader recorded: checks whether the bootloaders are
                                    ' still there or whether control boxes now answer on the bus
                                    ' in their place.
                                    Case enDeviceConnectionType.BOOTLOADER
                                        ' The non-short-circuit And still reads both sides; inside
                                        ' the brackets, HasBootloaderInf is tested before
                                        ' Bootloader is dereferenced.
                                        If CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected And (CommunicationGUIHandler.FirstConnectedControlboxInfo.HasBootloaderInf AndAlso CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport) Then
                                            'search for other attached bootloader devices.
                                            Dim lstSlaveTXList As New List(Of Byte())
                                            Dim iRv As Integer = 0
                                            Dim oSearch4SlavesResult As IMultiDeviceControlbox.EnumCANError = IMultiDeviceControlbox.EnumCANError.CAN_NONE
                                            iRv = Garrovik.Communication.UnknownXCPOnCANControlbox.Search4Slaves(lstSlaveTXList, CommunicationGUIHandler.CBCommunicationObject.SerialPort, oSearch4SlavesResult)
                                            ' A positive slave count means devices answer on the
                                            ' bus, so they are opened as control boxes; only when
                                            ' at least one passes branding does oPreCBState switch
                                            ' to CONTROLBOX and the list get reported.
                                            If iRv > 0 Then
                                                If CommunicationGUIHandler.initControlboxOpenPort(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_SYSTEMLOAD_PC_CONTROLL) Then
                                                    Dim oConnectedControlboxInfoList As New List(Of clsConnectedControlboxInfo)
                                                    If CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedControlboxInfoList) Then
                                                        Dim oSConnectedDeviceInfoList As New List(Of SConnectedDeviceInfo)
                                                        Dim iDeviceIndex As Integer = 0
                                                        For Each oConnectedControlboxInfo_ As clsConnectedControlboxInfo In oConnectedControlboxInfoList
                                                            iDeviceIndex += 1
                                                            oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(oConnectedControlboxInfo_.IsControlboxAlive, enDeviceConnectionType.CONTROLBOX, oConnectedControlboxInfo_, oConnectedControlboxInfo_.DeviceType, oConnectedControlboxInfo_.FirmwareRevision, oConnectedControlboxInfo_.ConfigVersion, oConnectedControlboxInfo_.FactoryVersion, oConnectedControlboxInfo_.AdaptiveVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo(oConnectedControlboxInfo_), iDeviceIndex.ToString))
                                                        Next
                                                        If oConnectedControlboxInfoList.Count > 0 Then
                                                            oPreCBState = enDeviceConnectionType.CONTROLBOX
                                                            setCBConnectionState(enConnectionState.Check4Alive)
                                                            updateCommStatusInfo(oSConnectedDeviceInfoList)
                                                        Else
                                                            iRv = 0 'no controlbox found, lost connection to controlbox.
                                                        End If
                                                    Else
                                                        iRv = 0 'no controlbox found, lost connection to controlbox.
                                                    End If
                                                End If
                                            Else
                                                iRv = 0
                                            End If
                                            ' iRv is zero only when no control box took over
                                            ' above. A positive iRv takes the else branch. If the
                                            ' control boxes took over, the pass keeps Check4Alive;
                                            ' if the port could not be reopened, the pass ends in
                                            ' GotoDisconnect and the next Disconnected pass
                                            ' rebuilds the device list.
                                            If iRv = 0 AndAlso CommunicationGUIHandler.initBootloader(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumBootloaderClass.BTL_USB_MULTIDEVICE) Then
                                                ' Still bootloaders: the whole
                                                ' ConnectedControlboxInfoList is reported again as
                                                ' bootloaders.
                                                If Not IsCBCommunicationPaused Then
                                                    Dim oSConnectedDeviceInfoList As New List(Of SConnectedDeviceInfo)
                                                    Dim iDeviceIndex As Integer = 0
                                                    For Each oConnectedControlboxInfo_ As clsConnectedControlboxInfo In CommunicationGUIHandler.ConnectedControlboxInfoList
                                                        iDeviceIndex += 1
                                                        oSConnectedDeviceInfoList.Add(New SConnectedDeviceInfo(True, enDeviceConnectionType.BOOTLOADER, oConnectedControlboxInfo_, oConnectedControlboxInfo_.BootloaderType, oConnectedControlboxInfo_.BootloaderVersion, CommunicationGUIHandler.getBootloaderVersionInfo(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oConnectedControlboxInfo_)))
                                                    Next
                                                    updateCommStatusInfo(oSConnectedDeviceInfoList)
                                                End If
                                            Else
                                                ' With oPreCBState switched to CONTROLBOX above, no
                                                ' disconnect is raised and the next pass uses the
                                                ' control box case.
                                                If oPreCBState <> enDeviceConnectionType.CONTROLBOX Then bDeviceNotAvailable = True
                                            End If
                                        ElseIf Not CommunicationGUIHandler.IsUSB2LogicDriveConverterConnected OrElse (CommunicationGUIHandler.FirstConnectedControlboxInfo.HasBootloaderInf AndAlso Not CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport) Then
                                            If CommunicationGUIHandler.isBootloaderAlive() Then
                                                If Not IsCBCommunicationPaused Then
                                                    updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.BOOTLOADER, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.BootloaderType, CommunicationGUIHandler.FirstConnectedControlboxInfo.BootloaderVersion, CommunicationGUIHandler.getBootloaderVersionInfo))
                                                End If
                                            Else
                                                bDeviceNotAvailable = True
                                            End If
                                        Else
                                            bDeviceNotAvailable = True
                                        End If
                                    ' Test device: checkTestDevices decides; while a pause is set,
                                    ' a live device is not reported but stays recorded.
                                    Case enDeviceConnectionType.TESTDEVICE
                                        If CommunicationGUIHandler.checkTestDevices Then
                                            If Not IsCBCommunicationPaused Then
                                                updateCommStatusInfo(New SConnectedDeviceInfo(True, enDeviceConnectionType.TESTDEVICE, CommunicationGUIHandler.FirstConnectedControlboxInfo, CommunicationGUIHandler.FirstConnectedControlboxInfo.DeviceType, CommunicationGUIHandler.FirstConnectedControlboxInfo.FirmwareRevision, CommunicationGUIHandler.FirstConnectedControlboxInfo.ConfigVersion, CommunicationGUIHandler.getConnectedControlboxVersionInfo))
                                            End If
                                        Else
                                            bDeviceNotAvailable = True
                                        End If
                                    ' Reached when Check4Alive is requested before any device was
                                    ' found, such as a default resume after GotoDisconnect reset
                                    ' the type.
                                    Case enDeviceConnectionType.NONE
                                        bDeviceNotAvailable = True
                                    ' Any other recorded type also counts as gone.
                                    Case Else
                                        bDeviceNotAvailable = True
                                End Select
                                ' Requests a rebuild and reports nothing connected unless paused;
                                ' the next pass's GotoDisconnect sends the same report once more.
                                If bDeviceNotAvailable Then
                                    setCBConnectionState(enConnectionState.GotoDisconnect)
                                    If Not IsCBCommunicationPaused Then updateCommStatusInfo(New SConnectedDeviceInfo(False, enDeviceConnectionType.NONE))
                                End If
                            End If

                        ' Any other state value: the pass does no work and the loop idles until a
                        ' caller sets a known state.
                        Case Else
                            IsCBCheckThreadCommunicationActive = False
                    End Select
                    ' Cleared before the sleep so a pause requested during the pass returns
                    ' without waiting for the sleep to end.
                    IsCBCheckThreadCommunicationActive = False
                    ' Sleeps for whatever is left of the 600 ms: a 250 ms pass sleeps 350 ms; a
                    ' 900 ms pass gives a negative rest, which is clamped to 0.
                    Dim swOver As Long = Stopwatch.ElapsedMilliseconds
                    Thread.Sleep(IIf((C_CBCONNECTIONTHREAD_SLEEP - swOver) < 0, 0, (C_CBCONNECTIONTHREAD_SLEEP - swOver)))
                Else
                    ' Not paused but in deep sleep, reachable after startCBCheckThread cleared the
                    ' pause directly; the loop spins in 5 ms steps and does no device I/O.
                    IsCBCheckThreadCommunicationActive = False
                    Thread.Sleep(5)
                End If
            End While
            bCBThreadStarted = False
        End Sub

#Region "Nested type: EnumContinuousCBCallbackState"

        ''' <summary>
        ''' States of the continuous callback thread, in cycle order: reset the record, look for a
        ''' device, run the callback, reopen the port, watch for disconnect or change, and then back
        ''' to the start.
        ''' </summary>
        Private Enum EnumContinuousCBCallbackState
            WaitingForConnectionInit = 0
            WaitingForConnectionLoop = 1
            InvokeCallbackDelegate = 2
            WaitingForDisconnectInit = 3
            WaitingForDisconnectLoop = 4
        End Enum

#End Region

#End Region

#Region "ContinuousCBCallbackThread Handler"

        ''' <summary>
        ''' Handle of the callback thread; stopContinuousCBCallbackThread keeps it after a normal
        ''' stop, while abortContinuousCBCallbackThread clears it.
        ''' </summary>
        Private Property ContinuousCBCallbackThreadThread As Threading.Thread
        ''' <summary>
        ''' Set True after the thread is started and False when its loop leaves normally.
        ''' </summary>
        Private Property ContinuousCBThreadAktiv As Boolean = False
        ''' <summary>
        ''' Set True when the callback is invoked; together with the finished flag it marks one
        ''' completed callback per connection. Both flags are reset whenever a new device is found.
        ''' </summary>
        Private Property ContinuousCBCallbackWorkingFlag As Boolean = False
        ''' <summary>
        ''' Set only through the delegate returned by startContinuousCBCallbackThread; the thread
        ''' waits in InvokeCallbackDelegate until it becomes True.
        ''' </summary>
        Private Property ContinuousCBCallbackWorkingFinishedFlag As Boolean = False
        ''' <summary>
        ''' Polled once per loop iteration; a callback running on the thread delays the check until
        ''' it returns.
        ''' </summary>
        Public Property ExitContinuousCBCallbackThread As Boolean
        ''' <summary>
        ''' Run once per detected connection; if it is Nothing when a device is found, the thread
        ''' ends itself.
        ''' </summary>
        Public Property ContinuousCBCallbackMethod As delegateContinuousCBCallbackDelegate
        Public Property ContinuousCBCallbackFinishedDelegate As delegateContinuousCBCallbackDelegate

        ''' <summary>
        ''' Called through the returned delegate from any thread; it only raises the flag, and the
        ''' thread notices it within about 300 ms.
        ''' </summary>
        Private Sub setContinuousCBCallbackFinished()
            ContinuousCBCallbackWorkingFinishedFlag = True
        End Sub

        ''' <summary>
        ''' Stops and aborts the check loop, stores the callback, stops any earlier callback thread
        ''' without restarting the check loop, then starts a new background thread. The caller gets
        ''' back a delegate it must invoke once its callback work is done; until then the thread
        ''' stays in InvokeCallbackDelegate and does not watch for disconnects.
        ''' </summary>
        Public Function startContinuousCBCallbackThread(ByVal oContinuousCBCallback As delegateContinuousCBCallbackDelegate) As delegateContinuousCBCallbackDelegate
            stopCBCheckThread()
            ContinuousCBCallbackMethod = oContinuousCBCallback
            ' True here because the check loop must stay off while the callback thread owns the
            ' port.
            stopContinuousCBCallbackThread(True)
            ContinuousCBCallbackThreadThread = New System.Threading.Thread(AddressOf ContinuousCBCallbackThread)
            ContinuousCBCallbackThreadThread.Name = "ContinuousCBCallbackThread"
            ContinuousCBCallbackThreadThread.IsBackground = True
            ExitContinuousCBCallbackThread = False
            ContinuousCBCallbackThreadThread.Start()
            ContinuousCBThreadAktiv = True
            ' A new delegate is created on every start, all pointing at
            ' setContinuousCBCallbackFinished on this instance.
            ContinuousCBCallbackFinishedDelegate = New delegateContinuousCBCallbackDelegate(AddressOf setContinuousCBCallbackFinished)
            Return ContinuousCBCallbackFinishedDelegate
        End Function

        ''' <summary>
        ''' Sets the exit flag and polls every 200 ms until the thread state has the Stopped bit,
        ''' then restarts the check loop unless told not to. Because the callback is invoked
        ''' synchronously on that thread, this blocks for as long as a running callback takes.
        ''' </summary>
        Public Sub stopContinuousCBCallbackThread(Optional ByVal bDontStartCBCheckThread As Boolean = False)
            ExitContinuousCBCallbackThread = True
            If ContinuousCBCallbackThreadThread IsNot Nothing Then
                ' ThreadState is a bit set, so the Stopped bit is masked out and tested; it is
                ' also set for a thread that was aborted.
                While (ContinuousCBCallbackThreadThread.ThreadState And Threading.ThreadState.Stopped) = 0
                    Utilities.clsTools.waitMS(200)
                End While
            End If
            If Not bDontStartCBCheckThread Then startCBCheckThread()
        End Sub

        ''' <summary>
        ''' Ends the thread at once with Abort, even mid-callback, without waiting, clears the
        ''' handle and then restarts the check loop unless told not to.
        ''' </summary>
        Public Sub abortContinuousCBCallbackThread(Optional ByVal bDontStartCBCheckThread As Boolean = False)
            Try
                If ContinuousCBCallbackThreadThread IsNot Nothing Then ContinuousCBCallbackThreadThread.Abort()
            Catch ex As ThreadAbortException
            Catch ex1 As Exception

            Finally
                ContinuousCBCallbackThreadThread = Nothing
            End Try
            If Not bDontStartCBCheckThread Then startCBCheckThread()
        End Sub

        Public ReadOnly Property IsContinuousCBCallbackThreadRunning As Boolean
            Get
                ' Nothing or a thread that is no longer alive (ended or aborted) gives False.
                If ContinuousCBCallbackThreadThread Is Nothing OrElse Not ContinuousCBCallbackThreadThread.IsAlive Then
                    IsContinuousCBCallbackThreadRunning = False
                Else
                    IsContinuousCBCallbackThreadRunning = True
                End If
            End Get
        End Property

        ''' <summary>
        ''' Body of the callback thread: one state step per iteration with a 1 ms pause, until
        ''' ExitContinuousCBCallbackThread is set. The record built when a device is found is what
        ''' WaitingForDisconnectLoop compares against to spot a changed device.
        ''' </summary>
        Public Sub ContinuousCBCallbackThread()
            Dim sComPort As String = ""
            ' Empty record: no operating mode, version 0.0.0 and no production data; it is
            ' replaced whenever a device is found.
            Dim oConnectedDeviceInfo As New clsConnectedDeviceInfo(EnumDeviceOperatingMode.OPMODE_NONE, New System.Version(0, 0, 0), "")
            ' Read once per thread start, so a later change of the flash image is not seen until
            ' the thread is restarted.
            Dim oFWVersion As System.Version = CommunicationGUIHandler.getFlashImageFWRev()
            Dim eThStatus As EnumContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
            While Not ExitContinuousCBCallbackThread
                Select Case eThStatus
                    Case EnumContinuousCBCallbackState.WaitingForConnectionInit
                        ' A fresh empty record per cycle, so values from the previous device never
                        ' carry over.
                        oConnectedDeviceInfo = New clsConnectedDeviceInfo(EnumDeviceOperatingMode.OPMODE_NONE, New System.Version(0, 0, 0), "")
                        eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionLoop
                    Case EnumContinuousCBCallbackState.WaitingForConnectionLoop
                        Dim oConnectControlboxFW As New System.Version
                        sComPort = ""
                        ' While the handler is switching COM ports, this step waits 300 ms and
                        ' tries again.
                        If CommunicationGUIHandler.SwitchingCOMPort Then
                            System.Threading.Thread.Sleep(300)
                        Else
                            ' Looks for a bootloader port first, then for an XCP port; the version
                            ' object passed in is the one later stored as the device's version.
                            If Not CommunicationGUIHandler.DontOpenCOMPort Then sComPort = CommunicationGUIHandler.getComPortOfConnectedControlboxBootloader(oConnectControlboxFW, CommunicationGUIHandler.COMPort)
                            Dim bCBisBTL As Boolean
                            Dim bCBisXCP As Boolean
                            If sComPort <> "" Then
                                bCBisBTL = True
                            End If
                            ' In a single-line If, the statements after the colon belong to the
                            ' innermost Then, so bCBisXCP is set here only when no bootloader port
                            ' was found and opening ports is allowed.
                            If sComPort = "" Then If Not CommunicationGUIHandler.DontOpenCOMPort Then sComPort = CommunicationGUIHandler.getComPortOfConnectedControlboxXCP(oConnectControlboxFW, CommunicationGUIHandler.COMPort) : If sComPort <> "" Then bCBisXCP = True
                            ' Reopens the handler's port if a lookup left it closed.
                            If Not CommunicationGUIHandler.DontOpenCOMPort Then If Not CommunicationGUIHandler.IsCOMPortOpen Then CommunicationGUIHandler.openCOMPort() '10ms
                            If sComPort <> "" Then
                                ' In change-detection mode the record gets the mode, version and,
                                ' if enabled, production data of the device now connected; without
                                ' that mode the record stays empty.
                                If CheckControlboxChangedContinuousMode Then
                                    Dim sControlboxProductionDataHexString As String = ""
                                    ' A bootloader port was found, yet an XCP lookup is made
                                    ' again; if it now succeeds, the device is recorded as XCP.
                                    If bCBisBTL Then bCBisXCP = CommunicationGUIHandler.getComPortOfConnectedControlboxXCP(oConnectControlboxFW, CommunicationGUIHandler.COMPort) <> ""
                                    If bCBisXCP Then
                                        If CheckControlboxChangedContinuousModeProductionData Then
                                            sControlboxProductionDataHexString = CommunicationGUIHandler.readProductionDataHexString(clsCommunicationGUIHandler.enCCThreadHandling.NONE)
                                        End If
                                        oConnectedDeviceInfo = New clsConnectedDeviceInfo(EnumDeviceOperatingMode.OPMODE_XCP, oConnectControlboxFW, sControlboxProductionDataHexString)
                                    Else
                                        If bCBisBTL Then oConnectedDeviceInfo = New clsConnectedDeviceInfo(EnumDeviceOperatingMode.OPMODE_BOOTLOADER, oConnectControlboxFW)
                                    End If
                                End If
                                ' Moves to the callback step and clears both flags so the callback
                                ' runs once for this connection.
                                eThStatus = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                                ContinuousCBCallbackWorkingFlag = False
                                ContinuousCBCallbackWorkingFinishedFlag = False
                            Else
                                ' Neither lookup found a port: the handler initialises whatever
                                ' device answers, and only a bootloader or XCP device starts the
                                ' callback; any other result keeps this state and retries after
                                ' 100 ms.
                                CommunicationGUIHandler.initControlbox(clsCommunicationGUIHandler.enCCThreadHandling.NONE, EnumDeviceClass.DEVICECLASS_CLASS_DONTCARE)
                                Select Case CommunicationGUIHandler.getConnectedDeviceType(False)
                                    Case EnumDevice.DEVICE_BOOTLOADER
                                        oConnectedDeviceInfo = New clsConnectedDeviceInfo(EnumDeviceOperatingMode.OPMODE_BOOTLOADER, oConnectControlboxFW)
                                        eThStatus = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                                        ContinuousCBCallbackWorkingFlag = False
                                        ContinuousCBCallbackWorkingFinishedFlag = False
                                    Case EnumDevice.DEVICE_XCP
                                        oConnectedDeviceInfo = New clsConnectedDeviceInfo(EnumDeviceOperatingMode.OPMODE_XCP, oConnectControlboxFW)
                                        eThStatus = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                                        ContinuousCBCallbackWorkingFlag = False
                                        ContinuousCBCallbackWorkingFinishedFlag = False
                                    Case Else

                                End Select
                            End If
                            ' Wait between lookups; it also runs after a device was found.
                            System.Threading.Thread.Sleep(100)
                        End If
                    ' Runs the callback synchronously, so this thread stays inside it until it
                    ' returns and only then waits for the finished flag. A callback that calls the
                    ' finished delegate itself moves the thread on at the next pass; one that does
                    ' not leaves it polling every 300 ms.
                    Case EnumContinuousCBCallbackState.InvokeCallbackDelegate
                        If Not ContinuousCBCallbackWorkingFlag And Not ContinuousCBCallbackWorkingFinishedFlag Then
                            If ContinuousCBCallbackMethod IsNot Nothing Then
                                ContinuousCBCallbackWorkingFlag = True
                                ContinuousCBCallbackWorkingFinishedFlag = False
                                ContinuousCBCallbackMethod.Invoke()
                            Else
                                ' No callback to run, so the thread ends itself.
                                ExitContinuousCBCallbackThread = True
                            End If
                        Else
                            ' Both flags set: the callback ran and reported finished, so the
                            ' thread starts watching for the device to leave.
                            If ContinuousCBCallbackWorkingFlag And ContinuousCBCallbackWorkingFinishedFlag Then
                                eThStatus = EnumContinuousCBCallbackState.WaitingForDisconnectInit
                            Else
                                System.Threading.Thread.Sleep(300)
                            End If
                        End If
                    ' Reopens the port; a negative result, or opening being switched off, sends
                    ' the thread back to waiting for a connection.
                    Case EnumContinuousCBCallbackState.WaitingForDisconnectInit
                        If Not CommunicationGUIHandler.DontOpenCOMPort Then
                            If CommunicationGUIHandler.openCOMPort(False) < 0 Then
                                eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionInit
                            Else
                                eThStatus = EnumContinuousCBCallbackState.WaitingForDisconnectLoop
                            End If
                        Else
                            eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionInit
                        End If
                    Case EnumContinuousCBCallbackState.WaitingForDisconnectLoop
                        ' A device that no longer answers starts a new cycle, so the next device
                        ' connected gets the callback again.
                        If Not CommunicationGUIHandler.checkCBIsAlive() Then
                            eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionInit
                        Else
                            ' In change-detection mode a device recorded as bootloader always
                            ' starts a new cycle, so it gets the callback again each time.
                            ' Otherwise the firmware is read; a failed read counts as no change.
                            If CheckControlboxChangedContinuousMode Then
                                If oConnectedDeviceInfo.ControlboxMode = EnumDeviceOperatingMode.OPMODE_BOOTLOADER Then
                                    eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionInit
                                Else
                                    Dim oBTLFWVersion As New System.Version
                                    Dim sControlboxProductionDataHexString As String = ""
                                    Dim bCBFWVersion As Boolean = CommunicationGUIHandler.readIDFWVersion(clsCommunicationGUIHandler.enCCThreadHandling.NONE, oBTLFWVersion)
                                    If bCBFWVersion Then
                                        ' Same device when the version equals the recorded one, or
                                        ' when ignoring the target firmware is enabled and it
                                        ' equals the flash image version. With 1.2.0 recorded,
                                        ' reading 1.2.0 is unchanged; reading 1.3.0 is unchanged
                                        ' only with that flag set and a 1.3.0 image, and otherwise
                                        ' starts a new cycle.
                                        If (CheckControlboxChangedContinuousModeIgnoreTargetFirmware And oBTLFWVersion.CompareTo(oFWVersion) = 0) OrElse oBTLFWVersion.CompareTo(oConnectedDeviceInfo.ActiveVersion) = 0 Then
                                            If CheckControlboxChangedContinuousModeProductionData Then
                                                'setup the device back into the first state
                                                sControlboxProductionDataHexString = CommunicationGUIHandler.readProductionDataHexString(clsCommunicationGUIHandler.enCCThreadHandling.NONE)
                                                ' Compared only when both values are non-empty, so a
                                                ' record made without production data never counts
                                                ' as changed on these grounds.
                                                If oConnectedDeviceInfo.ProductionData <> "" And sControlboxProductionDataHexString <> "" And Not oConnectedDeviceInfo.ProductionData = sControlboxProductionDataHexString Then
                                                    eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionInit
                                                End If
                                            End If
                                        Else
                                            eThStatus = EnumContinuousCBCallbackState.WaitingForConnectionInit
                                        End If
                                    End If
                                End If
                            End If
                            ' About 100 ms between alive checks while the same device stays
                            ' connected.
                            Utilities.clsTools.waitMS(100)
                        End If
                End Select
                Thread.Sleep(1)
            End While
            ' Reached only after a normal exit; an aborted thread leaves this flag True.
            ContinuousCBThreadAktiv = False
        End Sub

#End Region

#End Region

    End Class
End Namespace
