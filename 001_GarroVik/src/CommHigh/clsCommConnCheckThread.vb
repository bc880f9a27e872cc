' Runs a background worker thread that keeps finding out which controlbox, bus device, bootloader
' or test device can be reached through a CommGUI session, and tells registered listeners what it
' found. Each pass of the worker runs a small state machine. GotoDisconnect resets device info and
' announces no connection; Disconnected tries a fixed chain of probes until one finds a device;
' Check4Alive re-checks the device type that the successful probe recorded and falls back to
' GotoDisconnect when nothing answers. Results go out through updateCommStatusInfo to every
' delegate registered under a shared lock. Callers pause and resume the worker through flags that
' the thread polls between steps, and a second continuous-callback thread takes the place of the
' check thread while it runs.
Imports System.Threading
Imports GarroVik.Communication
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.CAN.Base
Imports GarroVik.Communication.LIN.Base
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities

Namespace CommHigh
    ''' <summary>
    ''' One instance serves one session and port. Its worker thread owns a CommGUI for its whole
    ''' lifetime, while the public methods run on caller threads and share the plain fields below
    ''' with the worker without any lock.
    ''' </summary>
    Public Class clsCommConnCheckThread

#Region "Variablen"
        ''' <summary>
        ''' Current state of the state machine. The worker writes it, and so do caller threads
        ''' through SetCBConnectionState and the DeviceClassification setter, with no lock. A
        ''' caller's change therefore takes effect on the worker's next pass, not in the middle of
        ''' one.
        ''' </summary>
        Private oCBConnectionState As enConnectionState = enConnectionState.Disconnected
        Private oCBCheckThread As Thread
        ''' <summary>
        ''' Read only at the top of each loop iteration, so a state machine pass that has already
        ''' started runs to its end before the thread notices the exit request.
        ''' </summary>
        Private bCBThreadExitFlag As Boolean = False
        ''' <summary>
        ''' Becomes True on the first loop iteration and drops back to False after the loop ends or
        ''' when StopCBCheckThread clears it.
        ''' </summary>
        Private bCBThreadStarted As Boolean = False

        ''' <summary>
        ''' Serves two purposes: it is the loop period in milliseconds, and it is the iteration cap
        ''' of the pause wait, where 600 iterations of 10 ms give at most about 6 seconds.
        ''' </summary>
        Private Const C_CBCONNECTIONTHREAD_SLEEP As Integer = 600
        ''' <summary>
        ''' Listener list guarded by padlockD. addInfoCOMStatusDelegate refuses duplicates, so each
        ''' handler appears at most once.
        ''' </summary>
        Dim dCommUpdateInfo As New List(Of delegateCBInfoUpdate)

        'Added for multiple sessions

        Private Property SessionData As ISessionData = Nothing
        Private Property Port As String = "COM1"
        ''' <summary>
        ''' Shared, so one lock serializes listener registration and dispatch across every instance
        ''' of this class, not just within one.
        ''' </summary>
        Private Shared ReadOnly padlockD As New Object

        ''' <summary>
        ''' The default LOGIC maps to LINLOGIC_ControlBox in getLINDeviceClassification.
        ''' </summary>
        Dim oDeviceClassification As EDeviceClassifications = EDeviceClassifications.LOGIC

        ''' <summary>
        ''' True only while CBCheckStateMachine is running on the worker. The pause methods wait for
        ''' it to fall back to False.
        ''' </summary>
        Private _IsCBCheckThreadCommunicationActive As Boolean = False
        ''' <summary>
        ''' Starts as True, so a freshly constructed instance does no bus work until
        ''' StartCBCheckThread clears it.
        ''' </summary>
        Private _IsCBCommunicationPaused As Boolean = True
        Private bCBCommuncationDeepSleep As Boolean = False
        ''' <summary>
        ''' Set by whichever probe succeeded in the Disconnected state. StateCheck4Alive uses it to
        ''' choose its chain of alive checks, and NONE there leads straight to GotoDisconnect.
        ''' </summary>
        Private oConnectedDeviceType As EDeviceConnectionType = EDeviceConnectionType.NONE

        ''' <summary>
        ''' Set by any probe or alive check that sees branding refused. The next GotoDisconnect pass
        ''' consumes it: it fires DEVICE_DETECTION_INVALID once and then clears it.
        ''' </summary>
        Private bInvalidBranding As Boolean = False

#End Region
        ''' <summary>
        ''' Only stores the session and port. The CommGUI that uses them is created later on the
        ''' worker thread in StartCBCheckThreadMethod.
        ''' </summary>
        Public Sub New(oSessionData As ISessionData, port As String)
            Me.SessionData = oSessionData
            Me.Port = port
        End Sub
        ''' <summary>
        ''' Chooses which device class the LIN probes and LIN alive checks ask for.
        ''' </summary>
        Public Property DeviceClassification() As EDeviceClassifications
            Get
                Return oDeviceClassification
            End Get
            Set(ByVal newValue As EDeviceClassifications)
                ' Only a real change forces a reconnect; setting the same value again leaves the
                ' connection alone. The setter writes the state field directly, so it does not
                ' pass through the deep-sleep gate in SetCBConnectionState.
                If oDeviceClassification <> newValue Then
                    oCBConnectionState = enConnectionState.GotoDisconnect
                End If
                oDeviceClassification = newValue
            End Set
        End Property

        ''' <summary>
        ''' Turns the broad classification into the LIN device class passed to
        ''' InitControlboxOpenPort and CheckCBIsAlive. For example, SENSOR becomes LINSENSOR, while
        ''' ALL and any value not listed become LINLOGIC_ALL.
        ''' </summary>
        Private Function getLINDeviceClassification() As EDeviceClasses
            Dim oDeviceClassifications As EDeviceClasses = EDeviceClasses.LINLOGIC_ALL
            Select Case DeviceClassification
                Case EDeviceClassifications.LOGIC
                    oDeviceClassifications = EDeviceClasses.LINLOGIC_ControlBox
                Case EDeviceClassifications.SENSOR
                    oDeviceClassifications = EDeviceClasses.LINSENSOR
                Case EDeviceClassifications.DI
                    oDeviceClassifications = EDeviceClasses.LINDI
                Case EDeviceClassifications.ALL
                    oDeviceClassifications = EDeviceClasses.LINLOGIC_ALL
                Case Else
                    oDeviceClassifications = EDeviceClasses.LINLOGIC_ALL
            End Select
            Return oDeviceClassifications
        End Function

        ''' <summary>
        ''' The three flags below are Shared, so one value holds for every instance of this class.
        ''' </summary>
        Public Shared Property CheckControlboxChangedContinuousMode() As Boolean = False

        Public Shared Property CheckControlboxChangedContinuousModeProductionData() As Boolean = False

        Public Shared Property CheckControlboxChangedContinuousModeIgnoreTargetFirmware() As Boolean = False

#Region "Update Com Port and CB info"
        ''' <summary>
        ''' Contains relies on delegate equality (same target and same method), so registering the
        ''' same handler twice keeps only one entry and it is called once per update.
        ''' </summary>
        Public Sub addInfoCOMStatusDelegate(d As delegateCBInfoUpdate)
            SyncLock padlockD
                If dCommUpdateInfo.Contains(d) = False Then
                    dCommUpdateInfo.Add(d)
                End If
            End SyncLock
        End Sub
        ''' <summary>
        ''' Removing a handler that is not registered does nothing.
        ''' </summary>
        Public Sub removeInfoCOMStatusDelegate(d As delegateCBInfoUpdate)
            SyncLock padlockD
                If dCommUpdateInfo.Contains(d) Then
                    dCommUpdateInfo.Remove(d)
                End If
            End SyncLock
        End Sub

        ''' <summary>
        ''' Wraps a single device info in a one-element list, so listeners always receive a list.
        ''' </summary>
        Public Sub updateCommStatusInfo(oCBInfo As SConnectedDeviceInfo)
            updateCommStatusInfo(New List(Of SConnectedDeviceInfo) From {oCBInfo})
        End Sub
        ''' <summary>
        ''' Each listener is started asynchronously with BeginInvoke, so the worker does not wait
        ''' for listener code. An exception raised while starting one call is swallowed, so the
        ''' remaining listeners still get the update. The lock is held for the whole dispatch, so
        ''' registering or removing a handler waits until it finishes. Every listener gets the same
        ''' list instance.
        ''' </summary>
        Public Sub updateCommStatusInfo(lstCBInfo As List(Of SConnectedDeviceInfo))
            SyncLock padlockD
                For Each oCommUpdateInfo As delegateCBInfoUpdate In dCommUpdateInfo
                    Try
                        oCommUpdateInfo?.BeginInvoke(lstCBInfo, Nothing, Nothing)
                    Catch ex As Exception
                    End Try
                Next
            End SyncLock
        End Sub
#End Region

#Region "Verbindungscheck Communication Box"
        ''' <summary>
        ''' Written by the worker around each state machine pass and by StopCBCheckThread. It is
        ''' public, so outside code can also see whether a pass is in progress.
        ''' </summary>
        Public Property IsCBCheckThreadCommunicationActive As Boolean
            Get
                Return _IsCBCheckThreadCommunicationActive
            End Get
            Set(value As Boolean)
                _IsCBCheckThreadCommunicationActive = value
            End Set
        End Property
        ''' <summary>
        ''' Changed only through StartCBCheckThread, the Pause and Resume methods, and the
        ''' deep-sleep setter. The worker and every probe check it between steps so they can bail
        ''' out quickly.
        ''' </summary>
        Private Property IsCBCommunicationPaused As Boolean
            Get
                Return _IsCBCommunicationPaused
            End Get
            Set(value As Boolean)
                _IsCBCommunicationPaused = value
            End Set
        End Property
        ''' <summary>
        ''' Setting it to True also pauses communication. Setting it back to False does not unpause;
        ''' Resume_CBCommunication has to be called afterwards, and it ignores calls made while deep
        ''' sleep is still on.
        ''' </summary>
        Public Property IsCBCommunicationDeepSleep As Boolean
            Get
                Return bCBCommuncationDeepSleep
            End Get
            Set(value As Boolean)
                bCBCommuncationDeepSleep = value
                If Not (bCBCommuncationDeepSleep = False) Then
                    IsCBCommunicationPaused = True
                End If
            End Set
        End Property
        ''' <summary>
        ''' True whenever a thread object is held, whether or not that thread is still running.
        ''' </summary>
        Public ReadOnly Property IsConnectionCheckThreadAvailable As Boolean
            Get
                Return Not oCBCheckThread Is Nothing
            End Get
        End Property
        ''' <summary>
        ''' Any running worker is stopped first, so at most one check thread exists per instance.
        ''' The new thread runs in the background at below-normal priority, so it does not keep the
        ''' process alive.
        ''' </summary>
        Public Sub StartCBCheckThread()
            If IsConnectionCheckThreadAvailable Then StopCBCheckThread()
            oCBCheckThread = New Thread(AddressOf StartCBCheckThreadMethod) With {
                .IsBackground = True,
                .Priority = ThreadPriority.BelowNormal,
                .Name = "ConnectionCheck"}
            bCBThreadExitFlag = False
            ' Starting in GotoDisconnect makes the first pass throw away stale device info and
            ' broadcast a disconnected state before any probing happens. Under deep sleep this
            ' call is ignored and the previous state stays.
            SetCBConnectionState(enConnectionState.GotoDisconnect)
            IsCBCommunicationPaused = False
            ' The thread is started only after the exit flag, state and pause flag are set, so its
            ' first iteration sees consistent values.
            oCBCheckThread.Start()
        End Sub
        ''' <summary>
        ''' Asks the worker to finish and then waits for it. Because the exit flag is read only
        ''' between passes, this can block for a whole probe chain.
        ''' </summary>
        Public Sub StopCBCheckThread()
            Try
                bCBThreadExitFlag = True
                ' Polls every 200 ms until the thread reports Stopped or is no longer alive.
                While Not (oCBCheckThread?.ThreadState = ThreadState.Stopped) And oCBCheckThread?.IsAlive
                    clsTools.waitMS(200)
                End While
                If Not oCBCheckThread Is Nothing Then
                    oCBCheckThread.Join()
                    clsTools.waitMS(200)
                    oCBCheckThread.Abort()
                End If
            Catch ex As ThreadAbortException
            Catch ex As Exception
            Finally
                ' The Finally block clears the reference and both flags even if waiting failed.
                ' After that, IsConnectionCheckThreadAvailable returns False and the next start
                ' builds a fresh thread.
                oCBCheckThread = Nothing
                IsCBCheckThreadCommunicationActive = False
                bCBThreadStarted = False
            End Try
        End Sub
        ''' <summary>
        ''' Sets the pause flag and then blocks the caller until the worker has left its current
        ''' state machine pass, or about 6 seconds have passed.
        ''' </summary>
        Public Sub Pause_CBCommunication()
            IsCBCommunicationPaused = True
            CheckCBCommunicationReady_ThreadIsPaused()
        End Sub
        ''' <summary>
        ''' The state is stored before waiting, so the worker continues in that state after Resume.
        ''' Under deep sleep SetCBConnectionState does not store it.
        ''' </summary>
        Public Sub Pause_CBCommunication(oConnectionState As enConnectionState)
            IsCBCommunicationPaused = True
            SetCBConnectionState(oConnectionState)
            CheckCBCommunicationReady_ThreadIsPaused()
        End Sub
        ''' <summary>
        ''' Does nothing at all while deep sleep is on. By default it resumes in Check4Alive, which
        ''' re-checks the device found before the pause instead of probing again from scratch.
        ''' </summary>
        Public Sub Resume_CBCommunication(Optional oConnectionState As enConnectionState = enConnectionState.Check4Alive)
            If Not IsCBCommunicationDeepSleep Then
                IsCBCommunicationPaused = False
                SetCBConnectionState(oConnectionState)
            End If
        End Sub
        ''' <summary>
        ''' Busy-waits in 10 ms steps while the worker's active flag is set, for at most 600 steps.
        ''' It returns True in every case, whether the flag cleared or the wait ran out.
        ''' </summary>
        Private Function CheckCBCommunicationReady_ThreadIsPaused() As Boolean
            Dim iLoopCount As Integer = 0
            While IsCBCheckThreadCommunicationActive

                Thread.Sleep(10)
                iLoopCount += 1
                Dim oDIV As Integer = iLoopCount Mod 10
                If iLoopCount >= C_CBCONNECTIONTHREAD_SLEEP Then
                    Exit While
                End If
            End While
            Return True
        End Function

        ''' <summary>
        ''' Gate for state changes requested through this method. In deep sleep the stored state
        ''' stays unchanged and the result is False; otherwise the state is stored and the result is
        ''' True. Several callers inside this class ignore the result.
        ''' </summary>
        Private Function SetCBConnectionState(oState As enConnectionState) As Boolean
            If IsCBCommunicationDeepSleep Then
                oState = enConnectionState.GotoDisconnect
                SetCBConnectionState = False
            Else
                oCBConnectionState = oState
                SetCBConnectionState = True
            End If
        End Function

        ''' <summary>
        ''' Worker loop. Each iteration either idles while paused, idles briefly in deep sleep, or
        ''' runs one timed state machine pass and then sleeps for the rest of the 600 ms period.
        ''' </summary>
        Private Sub StartCBCheckThreadMethod()
            Dim oSW As New Stopwatch

            ' The CommGUI lives exactly as long as the loop, and Using disposes it when the loop
            ' exits, so all bus traffic of the check happens on this thread with one handler.
            Using c As CommGUI = New CommGUI(SessionData, Port, CommBase.enCCThreadHandling.NONE)
                While Not bCBThreadExitFlag
                    bCBThreadStarted = True
                    If IsCBCommunicationPaused Then
                        ' Clearing the flag here lets a caller waiting in
                        ' CheckCBCommunicationReady_ThreadIsPaused continue even if the pause
                        ' began between passes.
                        IsCBCheckThreadCommunicationActive = False
                        ' While paused the loop wakes every 600 ms and sends an empty CLEAR
                        ' update.
                        Thread.Sleep(C_CBCONNECTIONTHREAD_SLEEP)
                        Communication.Communication.CommInfoUpdateDelegate?.BeginInvoke(Communication.Communication.ECommInfoUpdate.CLEAR, "", "", Nothing, Nothing)
                    Else
                        ' In deep sleep the loop only polls every 5 ms and keeps the active flag
                        ' cleared, so no bus traffic happens until deep sleep ends and Resume is
                        ' called.
                        If Not IsCBCommunicationDeepSleep Then
                            IsCBCheckThreadCommunicationActive = True
                            ' The stopwatch measures only the state machine pass, so that the
                            ' total period, pass plus sleep, stays near 600 ms.
                            oSW.Reset()
                            oSW.Start()
                            CBCheckStateMachine(c)
                            IsCBCheckThreadCommunicationActive = False
                            Dim ms As Long = oSW.ElapsedMilliseconds
                            ' Sleeps for whatever remains of the 600 ms period, never a negative
                            ' amount. Example: a pass of 150 ms leads to a 450 ms sleep, and a
                            ' pass of 800 ms leads to no sleep at all.
                            Thread.Sleep(IIf(C_CBCONNECTIONTHREAD_SLEEP - ms < 0, 0, C_CBCONNECTIONTHREAD_SLEEP - ms))
                        Else
                            IsCBCheckThreadCommunicationActive = False
                            Thread.Sleep(5)
                        End If
                    End If
                End While
            End Using
            bCBThreadStarted = False
        End Sub
        ''' <summary>
        ''' Runs one step for the current state. The probes and alive checks it calls may change the
        ''' state, and the new state applies from the next pass on.
        ''' </summary>
        Private Sub CBCheckStateMachine(c As CommGUI)
            Select Case oCBConnectionState
                Case enConnectionState.GotoDisconnect
                    oConnectedDeviceType = EDeviceConnectionType.NONE
                    ' Replacing the connected-controlbox info drops any data left from the
                    ' previous device before the next round of probing.
                    c.CommHandler.CreateNewConnectedControlboxInfo()
                    ' Listeners always get a disconnected update here. It carries the pending
                    ' invalid-branding flag, so they can tell a refused device from an absent one.
                    updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = bInvalidBranding})
                    ' The invalid-detection notice is sent only once per refusal, because the flag
                    ' is cleared right after it.
                    If bInvalidBranding Then
                        Communication.Communication.CommInfoUpdateDelegate?.BeginInvoke(Communication.Communication.ECommInfoUpdate.DEVICE_DETECTION_INVALID, "", "", Nothing, Nothing)
                        bInvalidBranding = False
                    End If
                    ' The next pass starts probing, unless the worker is paused by then.
                    oCBConnectionState = enConnectionState.Disconnected

                Case enConnectionState.Disconnected
                    oConnectedDeviceType = EDeviceConnectionType.NONE
                    ' While paused, the state stays Disconnected and nothing is probed, so probing
                    ' starts again right after resume.
                    If IsCBCommunicationPaused Then Exit Select
                    ' When the handler must not open the port, the worker keeps announcing "not
                    ' connected" on every pass without probing, and the state stays Disconnected.
                    If c.CommHandler.DontOpenCOMPort Then
                        updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                    Else
                        StateDisconnected(c)
                    End If
                Case enConnectionState.Check4Alive
                    If IsCBCommunicationPaused Then Exit Select
                    StateCheck4Alive(c)
                ' Any other state does no bus work this pass; it only makes sure waiting pause
                ' calls are released.
                Case Else
                    IsCBCheckThreadCommunicationActive = False
            End Select
        End Sub
        ''' <summary>
        ''' Tries the probes in a fixed order, and the first one that returns True ends the chain.
        ''' Each probe checks the port type first, so only probes matching the configured port talk
        ''' to the bus. A pause between probes also ends the chain, without a broadcast. Only when
        ''' every probe fails is "not connected" announced.
        ''' </summary>
        Private Sub StateDisconnected(c As CommGUI)
            'deviceconnectionstate wird in folgenden Funktionen gesetzt: IsLOGIClinkConnected, IsCANLOGICdriveConnected, IsLINDMSConnected, IsSerialPortDeviceConnected

            If IsCBCommunicationPaused = False Then
                If Not IsLOGIClinkConnected(c) AndAlso Not IsCBCommunicationPaused Then
                    If Not IsCANLOGICdriveConnected(c) AndAlso Not IsCBCommunicationPaused Then
                        If Not IsLINDMSConnected(c) AndAlso Not IsCBCommunicationPaused Then
                            If Not IsSerialPortDeviceConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                If Not IsCANDriveBootloaderConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                    If Not IsCANHSBootloaderConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                        If Not IsLINBootloaderConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                            If Not IsUARTonLINBootloaderConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                                If Not IsSerialPortBootloaderConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                                    If Not IsSerialPortTestDeviceConnected(c) AndAlso Not IsCBCommunicationPaused Then
                                                        ' Reached only when no probe matched and the worker
                                                        ' was not paused, so listeners learn that nothing is
                                                        ' attached.
                                                        updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Opens the port as a LOGIClink. On success it records the device type, reports the
        ''' device, and moves to Check4Alive, but only if the state is still Disconnected.
        ''' </summary>
        Private Function IsLOGIClinkConnected(c As CommGUI) As Boolean
            'wenn eingesteckt, abspeichern
            If c.CommHandler.PortType = EPortType.LOGIClink AndAlso c.CommHandler.InitControlboxOpenPort(False, EDeviceClasses.LOGIClink, False) Then
                ' The device type is recorded before the pause check, so a later Check4Alive still
                ' knows what was found even if this probe stops early.
                oConnectedDeviceType = EDeviceConnectionType.LOGICLINK
                ' Exit Function returns the default False here. The caller's own pause check then
                ' ends the chain, so no other probe runs after it.
                If IsCBCommunicationPaused Then Exit Function
                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                ' The state changes only from Disconnected. If a caller set another state
                ' meanwhile, that choice wins.
                If oCBConnectionState = enConnectionState.Disconnected Then SetCBConnectionState(enConnectionState.Check4Alive)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' CAN probe covering every CAN device class. A device opened with permitted branding moves
        ''' to Check4Alive. Refused branding or a bus collision still returns True, so the later
        ''' probes do not try the port again this pass.
        ''' </summary>
        Private Function IsCANLOGICdriveConnected(c As CommGUI) As Boolean
            Dim bBusCollision As Boolean = False
            ' Or does not short-circuit, so the open attempt runs before bBusCollision is read. A
            ' collision reported by that attempt counts as a hit even when the open itself fails.
            If (c.CommHandler.PortType = EPortType.CAN_Net AndAlso c.CommHandler.InitControlboxOpenPort(False, EDeviceClasses.CanBUS_ALL, bBusCollision)) Or bBusCollision Then

                ' Returning False while paused lets the caller's pause check end the chain.
                If IsCBCommunicationPaused Then Return False
                If bBusCollision Then
                    ' On a collision the state stays Disconnected, so the next pass probes again.
                    SessionData.updateGUIDisplayUpdate_BusCollisionError()
                Else
                    'Low Speed
                    Dim bBrandingInvalid As Boolean = False
                    Dim oValidCBs As New List(Of (clsConnectedControlboxInfo, Boolean))
                    ' oValidCBs is filled with pairs of device info and an allowed flag. Only the
                    ' pairs marked allowed are reported.
                    If c.SetAll.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, oValidCBs, Nothing).OverallResult.Item2.IsError = False Then
                        Dim oList As New List(Of SConnectedDeviceInfo)
                        For Each cb In oValidCBs
                            If cb.Item2 Then oList.Add(cb.Item1.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                        Next
                        ' Moves to Check4Alive only if at least one device is allowed and the
                        ' state is still Disconnected. Example: two devices with one allowed
                        ' report a one-entry list; two devices with none allowed take the
                        ' invalid-branding branch.
                        If oValidCBs.Any(Function(o) o.Item2) AndAlso oCBConnectionState = enConnectionState.Disconnected Then
                            oConnectedDeviceType = EDeviceConnectionType.LOGICLINK
                            SetCBConnectionState(enConnectionState.Check4Alive)
                            updateCommStatusInfo(oList)
                        Else
                            bInvalidBranding = True
                            updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                        End If
                    Else
                        bInvalidBranding = True
                        updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                    End If
                    ' A refused device moves to GotoDisconnect, and that pass then raises the
                    ' invalid-detection notice and clears the flag.
                    If bInvalidBranding AndAlso oCBConnectionState = enConnectionState.Disconnected Then SetCBConnectionState(enConnectionState.GotoDisconnect)
                End If

                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same flow as the CAN probe, but for the LIN-capable port types. It asks for the LIN
        ''' class chosen by DeviceClassification, and it also asks the handler to resolve a bus
        ''' collision.
        ''' </summary>
        Private Function IsLINDMSConnected(c As CommGUI) As Boolean
            Dim bBusCollision As Boolean = False
            If (((c.CommHandler.PortType = EPortType.BABYLIN_II_DIRECTMODE_WRAPPER Or
                c.CommHandler.PortType = EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Or
                c.CommHandler.PortType = EPortType.CHANTAL Or
                c.CommHandler.PortType = EPortType.USNIFF) AndAlso
                c.CommHandler.InitControlboxOpenPort(False, getLINDeviceClassification(), bBusCollision)) Or bBusCollision) Then
                ' Exit Function returns False while paused, and the caller then ends the chain.
                If IsCBCommunicationPaused Then Exit Function
                If bBusCollision Then
                    SessionData.updateGUIDisplayUpdate_BusCollisionError()
                    ' After the collision notice, the handler is asked to clear the bus. The state
                    ' stays Disconnected, so the next pass probes again.
                    c.CommHandler.ResolveBusCollision()
                Else
                    Dim bBrandingInvalid As Boolean = False
                    Dim oValidCBs As New List(Of (clsConnectedControlboxInfo, Boolean))
                    If c.SetAll.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, oValidCBs, Nothing).OverallResult.Item2.IsError = False Then
                        Dim oList As New List(Of SConnectedDeviceInfo)
                        For Each cb In oValidCBs
                            If cb.Item2 Then oList.Add(cb.Item1.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                        Next
                        If oValidCBs.Any(Function(o) o.Item2) AndAlso oCBConnectionState = enConnectionState.Disconnected Then
                            oConnectedDeviceType = EDeviceConnectionType.LOGICLINK
                            SetCBConnectionState(enConnectionState.Check4Alive)
                            updateCommStatusInfo(oList)

                        Else
                            bInvalidBranding = True
                            updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                        End If
                    Else
                        bInvalidBranding = True
                        updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                    End If
                    If bInvalidBranding AndAlso oCBConnectionState = enConnectionState.Disconnected Then SetCBConnectionState(enConnectionState.GotoDisconnect)
                End If
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Serial single-device probe. It checks branding, then looks for a dongle and reads it,
        ''' and reports the device as SERIAL when a dongle is present or LOGICLINK when none
        ''' answers. Each early Exit Function while paused returns False.
        ''' </summary>
        Private Function IsSerialPortDeviceConnected(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.SERIALPORT AndAlso c.CommHandler.InitControlboxOpenPort(False, EDeviceClasses.SerialSingle, False) Then
                'Banding muss auch mit Dummy-Controlbox checken!!!!
                If IsCBCommunicationPaused Then Exit Function
                Dim bBrandingInvalid As Boolean = False
                ' Branding is checked on the first connected device only.
                If c.SetFirst.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, Nothing, Nothing).OverallResult.Item2.IsError = False Then
                    'Test DONGLE
                    '***********
                    If IsCBCommunicationPaused Then Exit Function
                    ' A dongle that answers leads to reading its data image. A dongle that does
                    ' not answer falls to the branch without a dongle below.
                    If c.CheckIsDongleConnected(True, Nothing).OverallResult.Item2.IsError = False Then
                        If IsCBCommunicationPaused Then Exit Function
                        ' A successful read reports the device as SERIAL.
                        Dim [result] = c.ReadDongleDataImage()
                        If [result].OverallResult.Item2.IsError = False Then
                            'dongle found
                            If IsCBCommunicationPaused Then Exit Function
                            If c.SetFirst.CommHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                                oConnectedDeviceType = EDeviceConnectionType.SERIAL
                                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                            Else
                                oConnectedDeviceType = EDeviceConnectionType.SERIAL
                                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                            End If
                        ElseIf [result].OverallResult.Item1 = enCommunicationErrors.DONGLE_APPLICATION_ERROR_ENTRY_NOT_FOUND Or [result].OverallResult.Item1 = enCommunicationErrors.DONGLE_ERROR_ENTRY_NOT_FOUND Or [result].OverallResult.Item1 = enCommunicationErrors.DONGLE_CUSTOMER_DATA_ERROR_ENTRY_NOT_FOUND Then
                            oConnectedDeviceType = EDeviceConnectionType.SERIAL
                            If IsCBCommunicationPaused Then Exit Function
                            updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))

                        Else
                            ' Any other read failure keeps the SERIAL type for the alive checks
                            ' but announces no usable device.
                            oConnectedDeviceType = EDeviceConnectionType.SERIAL
                            updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                        End If
                    Else
                        ' Without a dongle the device is tracked as LOGICLINK, so StateCheck4Alive
                        ' runs its LOGICLINK chain, which ends with the serial alive check.
                        oConnectedDeviceType = EDeviceConnectionType.LOGICLINK
                        If IsCBCommunicationPaused Then Exit Function
                        Dim oCBInfo As SConnectedDeviceInfo = c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK)
                        ' A blank name, or one shorter than 6 characters, means no real device
                        ' answered, so False lets the later serial probes try. Example: "CB 1.0"
                        ' (6 characters) passes, while "V1.0" (4) or "   " fails.
                        If oCBInfo.DisplayNameAndVersion.Replace(" ", "") = "" Or oCBInfo.DisplayNameAndVersion.Length < 6 Then
                            Return False
                        Else
                            updateCommStatusInfo(oCBInfo)
                        End If
                    End If
                Else
                    bInvalidBranding = True
                    updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                End If
                ' Every path that gets here, including the refused-branding branch, moves a
                ' Disconnected state to Check4Alive.
                If oCBConnectionState = enConnectionState.Disconnected Then SetCBConnectionState(enConnectionState.Check4Alive)
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Looks for a CAN drive bootloader and reports every device the handler lists, tracked as
        ''' CANBOOTLOADER.
        ''' </summary>
        Private Function IsCANDriveBootloaderConnected(c As CommGUI) As Boolean
            ' A fresh empty list is passed in, so the device list reported below comes from the
            ' handler's ConnectedControlboxInfoList.
            If c.CommHandler.PortType = EPortType.CAN_Net AndAlso c.CommHandler.InitBootloader(EBootloaderClasses.CanBUS_DR, True, New List(Of clsConnectedControlboxInfo), EDeviceClassifications.ALL) Then
                oConnectedDeviceType = EDeviceConnectionType.CANBOOTLOADER
                If IsCBCommunicationPaused Then Exit Function
                Dim oList As New List(Of SConnectedDeviceInfo)
                For Each cb In c.CommHandler.ConnectedControlboxInfoList
                    oList.Add(cb.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                Next
                ' Unlike the controlbox probes, this moves to Check4Alive without checking that
                ' the state is still Disconnected.
                SetCBConnectionState(enConnectionState.Check4Alive)
                updateCommStatusInfo(oList)
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Same as the CAN drive bootloader probe, but for all CAN bootloader classes. It runs only
        ''' when the drive-only search found nothing.
        ''' </summary>
        Private Function IsCANHSBootloaderConnected(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.CAN_Net AndAlso c.CommHandler.InitBootloader(EBootloaderClasses.CanBUS_ALL, True, New List(Of clsConnectedControlboxInfo), EDeviceClassifications.ALL) Then
                oConnectedDeviceType = EDeviceConnectionType.CANBOOTLOADER
                If IsCBCommunicationPaused Then Exit Function
                Dim oList As New List(Of SConnectedDeviceInfo)
                For Each cb In c.CommHandler.ConnectedControlboxInfoList
                    oList.Add(cb.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                Next
                SetCBConnectionState(enConnectionState.Check4Alive)
                updateCommStatusInfo(oList)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' LIN bootloaders are also tracked as CANBOOTLOADER, so their alive checks take the
        ''' bootloader chain in StateCheck4Alive.
        ''' </summary>
        Private Function IsLINBootloaderConnected(c As CommGUI) As Boolean
            If (c.CommHandler.PortType = EPortType.BABYLIN_II_DIRECTMODE_WRAPPER Or
                c.CommHandler.PortType = EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Or
                c.CommHandler.PortType = EPortType.CHANTAL Or
                c.CommHandler.PortType = EPortType.USNIFF) AndAlso
                c.CommHandler.InitBootloader(EBootloaderClasses.LIN_ALL, True, New List(Of clsConnectedControlboxInfo), EDeviceClassifications.ALL) Then
                oConnectedDeviceType = EDeviceConnectionType.CANBOOTLOADER
                If IsCBCommunicationPaused Then Exit Function
                Dim oList As New List(Of SConnectedDeviceInfo)
                For Each cb In c.CommHandler.ConnectedControlboxInfoList
                    oList.Add(cb.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                Next
                SetCBConnectionState(enConnectionState.Check4Alive)
                updateCommStatusInfo(oList)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Looks for a single UART-over-LIN bootloader and reports only the first connected device.
        ''' </summary>
        Private Function IsUARTonLINBootloaderConnected(c As CommGUI) As Boolean
            If (c.CommHandler.PortType = EPortType.BABYLIN_II_DIRECTMODE_WRAPPER Or
                c.CommHandler.PortType = EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Or
                c.CommHandler.PortType = EPortType.CHANTAL Or
                c.CommHandler.PortType = EPortType.USNIFF) AndAlso
                c.CommHandler.InitBootloader(EBootloaderClasses.LIN_UART, True, New List(Of clsConnectedControlboxInfo), EDeviceClassifications.ALL) Then
                oConnectedDeviceType = EDeviceConnectionType.CANBOOTLOADER
                If IsCBCommunicationPaused Then Exit Function
                SetCBConnectionState(enConnectionState.Check4Alive)
                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Or combines three bootloader classes into one argument, so one call looks for any of
        ''' them on the serial port.
        ''' </summary>
        Private Function IsSerialPortBootloaderConnected(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.SERIALPORT AndAlso c.CommHandler.InitBootloader(EBootloaderClasses.LIN_XCP_CLASSIC Or EBootloaderClasses.CanBUS_CAN_ONLY Or EBootloaderClasses.LIN_UART_DROPBOXCABLE, True, New List(Of clsConnectedControlboxInfo), EDeviceClassifications.ALL) Then
                oConnectedDeviceType = EDeviceConnectionType.CANBOOTLOADER
                If IsCBCommunicationPaused Then Exit Function
                SetCBConnectionState(enConnectionState.Check4Alive)
                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Last probe of the chain: opens the serial port as a test device. Branding is not checked
        ''' here.
        ''' </summary>
        Private Function IsSerialPortTestDeviceConnected(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.SERIALPORT AndAlso c.CommHandler.InitControlboxOpenPort(False, EDeviceClasses.SerialTestdevice, False) Then

                'banding in testdevice sollte so minimal nicht funktionieren
                '***********************************************************
                oConnectedDeviceType = EDeviceConnectionType.TESTDEVICE
                If IsCBCommunicationPaused Then Exit Function
                Dim oGUICBInfo As SConnectedDeviceInfo = c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.TESTDEVICE)
                ' The same rule as in the serial probe: a blank name or one under 6 characters
                ' gives False, and the chain then ends with a "not connected" broadcast.
                If oGUICBInfo.DisplayNameAndVersion.Replace(" ", "") = "" Or oGUICBInfo.DisplayNameAndVersion.Length < 6 Then
                    Return False
                Else
                    SetCBConnectionState(enConnectionState.Check4Alive)
                    updateCommStatusInfo(oGUICBInfo)
                    Return True
                End If
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Re-checks the device recorded by the successful probe, trying the matching alive checks
        ''' in order until one answers. If none answers, it moves to GotoDisconnect. Leaving early
        ''' while paused keeps the state unchanged, so the check repeats after resume.
        ''' </summary>
        Private Sub StateCheck4Alive(c As CommGUI)
            Dim bNoConnection As Boolean = False
            If IsCBCommunicationPaused Then Exit Sub
            Select Case oConnectedDeviceType
                ' A LOGICLINK device may be a LOGIClink, a single CAN high-speed box, a CAN
                ' multi-device setup, a LIN device or a serial device without dongle, so each
                ' alive check is tried in turn.
                Case EDeviceConnectionType.LOGICLINK
                    If IsCBCommunicationPaused Then Exit Sub
                    If Not IsLOGIClinkAlive(c) Then
                        If IsCBCommunicationPaused Then Exit Sub
                        If Not IsCANHSBusDeviceAlive(c) Then
                            If IsCBCommunicationPaused Then Exit Sub
                            If Not IsCANLOGICdriveAlive(c) Then
                                If IsCBCommunicationPaused Then Exit Sub
                                If Not IsLINDeviceAlive(c) Then
                                    If IsCBCommunicationPaused Then Exit Sub
                                    If Not IsSerialPortDeviceAlive(c) Then bNoConnection = True
                                End If
                            End If
                        End If
                    End If
                ' Covers every bootloader probe, because all of them record CANBOOTLOADER.
                Case EDeviceConnectionType.CANBOOTLOADER
                    If IsCBCommunicationPaused Then Exit Sub
                    If Not IsCANBootloaderAlive(c) Then
                        If IsCBCommunicationPaused Then Exit Sub
                        If Not IsLINMultiDeviceBootloaderAlive(c) Then
                            If IsCBCommunicationPaused Then Exit Sub
                            If Not IsLINSingleDeviceBootloaderAlive(c) Then
                                If IsCBCommunicationPaused Then Exit Sub
                                If Not IsSerialPortOrSingleBootloaderAlive(c) Then bNoConnection = True
                            End If
                        End If
                    End If
                ' SERIAL is recorded only by the serial probe when a dongle answered, so only the
                ' serial alive check applies.
                Case EDeviceConnectionType.SERIAL
                    If IsCBCommunicationPaused Then Exit Sub
                    If Not IsSerialPortDeviceAlive(c) Then bNoConnection = True
                Case EDeviceConnectionType.TESTDEVICE
                    If IsCBCommunicationPaused Then Exit Sub
                    If Not IsTestDeviceAlive(c) Then bNoConnection = True
                ' No device type is known, so the check cannot succeed and the connection is
                ' dropped.
                Case EDeviceConnectionType.NONE
                    bNoConnection = True
                Case Else
                    bNoConnection = True
            End Select
            ' GotoDisconnect then broadcasts once more on the next pass and resets the device info
            ' before probing again.
            If bNoConnection Then
                SetCBConnectionState(enConnectionState.GotoDisconnect)
                updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
            End If
        End Sub

        ''' <summary>
        ''' Alive only on a LOGIClink port where the first device answers; the fresh info is then
        ''' re-broadcast.
        ''' </summary>
        Private Function IsLOGIClinkAlive(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.LOGIClink AndAlso c.SetFirst.CheckCBIsAlive(False, EDeviceClasses.LOGIClink, False, Nothing).OverallResult.Item2.IsError = False Then
                If IsCBCommunicationPaused Then Exit Function
                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Applies only to single-device CAN systems: the handler must not report a multi-device
        ''' system and the device's version info must not claim multi-device support. Refused
        ''' branding still counts as alive, so the state stays Check4Alive while listeners see the
        ''' refusal.
        ''' </summary>
        Private Function IsCANHSBusDeviceAlive(c As CommGUI) As Boolean
            If (c.CommHandler.IsMultiDeviceSystemConnected = False And c.CommHandler.FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport = False) And c.CommHandler.PortType = EPortType.CAN_Net AndAlso c.SetFirst.CheckCBIsAlive(False, EDeviceClasses.CanBUS_High, False, Nothing).OverallResult.Item2.IsError = False Then
                Dim bBrandingInvalid As Boolean = False
                If c.SetFirst.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, Nothing, Nothing).OverallResult.Item2.IsError = False Then
                    If IsCBCommunicationPaused Then Return False

                    updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                Else
                    bInvalidBranding = True
                    updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Alive check for every CAN device. It reports the allowed devices and, on a multi-device
        ''' controlbox, also any bootloader slaves that answer. It then returns False when the slave
        ''' counts do not add up, which lets the chain go on and possibly disconnect.
        ''' </summary>
        Private Function IsCANLOGICdriveAlive(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.CAN_Net AndAlso c.SetAll.CheckCBIsAlive(False, EDeviceClasses.CanBUS_ALL, False, Nothing).OverallResult.Item2.IsError = False Then
                If IsCBCommunicationPaused Then Exit Function
                Dim bBrandingInvalid As Boolean = False
                Dim oValidCBs As New List(Of (clsConnectedControlboxInfo, Boolean))
                If c.SetAll.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, oValidCBs, Nothing).OverallResult.Item2.IsError = False Then
                    'empty list
                    Dim oDriveOnly As New List(Of SConnectedDeviceInfo)
                    For Each co In oValidCBs
                        If co.Item2 Then oDriveOnly.Add(co.Item1.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                    Next
                    ' Only a multi-device controlbox can have slaves sitting in bootloader mode,
                    ' so only then are they searched for and added to the report.
                    If TypeOf c.CommHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                        Dim oConnectedDevices As New List(Of clsConnectedControlboxInfo)
                        ' Finds drive bootloaders into a local list, and only those that answer
                        ' IsBootloaderAlive are added to the report.
                        c.InitBootloader(EBootloaderClasses.CanBUS_DR, True, oConnectedDevices, EDeviceClassifications.ALL)
                        For Each newSlave In oConnectedDevices
                            If c.CommHandler.IsBootloaderAlive(newSlave).Item2.IsError = False Then
                                'Update and add to list
                                oDriveOnly.Add(newSlave.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                            End If
                        Next
                    End If
                    ' The broadcast happens before the consistency checks, so listeners get the
                    ' device list even when the check then returns False.
                    updateCommStatusInfo(oDriveOnly)
                    If c.CommHandler.PortType = EPortType.CAN_Net AndAlso TypeOf c.CommHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                        Dim oSource As New EMultiDeviceErrors
                        Dim oCB As Communication.Base.CB.IMultiDeviceControlBox = c.CommHandler.FirstConnectedControlboxInfo.Controlbox
                        Dim i_Reports_slaves As Integer
                        Dim oReports As New List(Of Byte())
                        ' The slave search returns a count, and oSource carries the error kind
                        ' from the search.
                        i_Reports_slaves = oCB.Search4Slaves(oReports, oSource).AffectedDataBytesOrElements
                        ' A non-negative count that differs from the known device list means a
                        ' device was added or removed, so False triggers re-probing. Example: 3
                        ' slaves reported while 2 are known gives False.
                        If i_Reports_slaves >= 0 AndAlso i_Reports_slaves <> c.CommHandler.ConnectedControlboxInfoList.Count Then
                            Return False
                        End If
                        Dim i_Reports_bootloader = 0
                        oReports = New List(Of Byte())
                        ' The comparison 0 > count is true only when the XCP-on-CAN search returns
                        ' a negative count. Together with one of the three listed error kinds in
                        ' oSource, it shows the bus collision error and returns False.
                        If i_Reports_bootloader > UnknownXCPOnCANControlbox.Search4Slaves(oReports, c.CommHandler.CBCommunicationObject.SerialPort, oSource).AffectedDataBytesOrElements AndAlso (oSource = EMultiDeviceErrors.DoubleReports_XCPOnCAN Or oSource = EMultiDeviceErrors.NoReports_XXPOnHighCAN Or oSource = EMultiDeviceErrors.NonConsistentlyReports_XCPOnCAN) Then
                            SessionData.updateGUIDisplayUpdate_BusCollisionError(oSource)
                            Return False
                        ElseIf i_Reports_slaves < 0 Then
                            Return False
                        End If
                    End If

                Else
                    bInvalidBranding = True
                    updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' LIN version of the CAN alive check. It uses the class chosen by DeviceClassification,
        ''' checks for pause between steps, and checks the slave count the same way.
        ''' </summary>
        Private Function IsLINDeviceAlive(c As CommGUI) As Boolean
            If (c.CommHandler.PortType = EPortType.BABYLIN_II_DIRECTMODE_WRAPPER Or
                c.CommHandler.PortType = EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Or
                c.CommHandler.PortType = EPortType.CHANTAL Or
                c.CommHandler.PortType = EPortType.USNIFF) AndAlso c.SetAll.CheckCBIsAlive(False, getLINDeviceClassification(), False, Nothing).OverallResult.Item2.IsError = False Then
                If IsCBCommunicationPaused Then Exit Function
                Dim bBrandingInvalid As Boolean = False
                Dim oValidCBs As New List(Of (clsConnectedControlboxInfo, Boolean))
                If c.SetAll.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, oValidCBs, Nothing).OverallResult.Item2.IsError = False Then
                    'empty list
                    Dim oLinOnly As New List(Of SConnectedDeviceInfo)
                    For Each co In oValidCBs
                        If co.Item2 Then oLinOnly.Add(co.Item1.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                    Next
                    If IsCBCommunicationPaused Then Exit Function

                    If TypeOf c.CommHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                        Dim oConnectedDevices As New List(Of clsConnectedControlboxInfo)
                        ' Looks for LIN bootloader slaves with the current classification and adds
                        ' to the report those that answer.
                        c.InitBootloader(EBootloaderClasses.LIN_ALL, True, oConnectedDevices, DeviceClassification)
                        For Each newSlave In oConnectedDevices
                            ' Returning False while paused ends the LOGICLINK chain early, and the
                            ' state is left unchanged.
                            If IsCBCommunicationPaused Then Return False
                            If c.CommHandler.IsBootloaderAlive(newSlave).Item2.IsError = False Then
                                'Update and add to list
                                oLinOnly.Add(newSlave.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
                            End If
                        Next
                    End If

                    updateCommStatusInfo(oLinOnly)
                    If IsCBCommunicationPaused Then Return False
                    If (c.CommHandler.PortType = EPortType.BABYLIN_II_DIRECTMODE_WRAPPER Or
                        c.CommHandler.PortType = EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER Or
                        c.CommHandler.PortType = EPortType.CHANTAL Or
                        c.CommHandler.PortType = EPortType.USNIFF) AndAlso TypeOf c.CommHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                        Dim oSource As New EMultiDeviceErrors
                        Dim oCB As Communication.Base.CB.IMultiDeviceControlBox = c.CommHandler.FirstConnectedControlboxInfo.Controlbox
                        Dim i_Reports_slaves As Integer
                        Dim oReports As New List(Of Byte())
                        i_Reports_slaves = oCB.Search4Slaves(oReports, oSource).AffectedDataBytesOrElements
                        ' As on CAN, a non-negative slave count that differs from the known device
                        ' list fails the check so the devices can be re-probed.
                        If i_Reports_slaves >= 0 AndAlso i_Reports_slaves <> c.CommHandler.ConnectedControlboxInfoList.Count Then
                            Return False
                        End If
                        Dim i_Reports_bootloader = 0
                        oReports = New List(Of Byte())
                        Dim bCollision As Boolean
                        ' True only when the XCP-on-LIN search returns a negative count and
                        ' oSource holds one of the two listed error kinds. The collision is then
                        ' shown and the check fails.
                        If i_Reports_bootloader > UnknownXCPOnLINControlbox.Search4Slaves(oReports, c.CommHandler.CBCommunicationObject.SerialPort, oSource, bCollision).AffectedDataBytesOrElements AndAlso (oSource = EMultiDeviceErrors.DoubleReports_LINXCPCklasse Or oSource = EMultiDeviceErrors.NonConsistentlyReports_XCPOnCAN) Then
                            SessionData.updateGUIDisplayUpdate_BusCollisionError(oSource)
                            Return False
                        ElseIf i_Reports_slaves < 0 Then
                            Return False
                        End If

                    End If


                Else
                    bInvalidBranding = True
                    updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                End If
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Single-device serial alive check that also follows the dongle. A dongle that went away
        ''' or newly appeared moves to GotoDisconnect so the device is probed again, while a dongle
        ''' that is present but not yet valid is read. Every path after the alive answer returns
        ''' True, including those that already set GotoDisconnect.
        ''' </summary>
        Private Function IsSerialPortDeviceAlive(c As CommGUI) As Boolean
            If (c.CommHandler.IsMultiDeviceSystemConnected = False) And c.CommHandler.PortType = EPortType.SERIALPORT AndAlso c.SetFirst.CheckCBIsAlive(False, EDeviceClasses.SerialSingle, False, Nothing).OverallResult.Item2.IsError = False Then

                Dim bBrandingInvalid As Boolean = False
                If c.SetFirst.IsCBCommunicationAllowedOfBranding(bBrandingInvalid, Nothing, Nothing).OverallResult.Item2.IsError = False Then
                    If IsCBCommunicationPaused Then Return False
                    Dim bDongle As Boolean = False
                    ' A dongle seen before is checked first in one mode and then in the other.
                    ' Only when both fail is the dongle treated as gone.
                    If c.CommHandler.FirstConnectedControlboxInfo.IsDongleConnected Then
                        'exists and is already read

                        If c.CheckIsDongleConnected(True, Nothing).OverallResult.Item2.IsError = False Then
                            'exists
                            If IsCBCommunicationPaused Then Return False
                            ' bDongle marks a dongle that answers but whose data is not valid yet,
                            ' so its image is read further down.
                            bDongle = Not c.CommHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid
                            If bDongle = False Then updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                        Else
                            If c.CheckIsDongleConnected(False, Nothing).OverallResult.Item2.IsError = False Then
                                'exists
                                If IsCBCommunicationPaused Then Return False
                                bDongle = Not c.CommHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid
                                If bDongle = False Then updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                            Else
                                'serial port has no dongle and is not a dongle device then
                                If IsCBCommunicationPaused Then Return False
                                ' The dongle disappeared, so the device is probed again from
                                ' scratch.
                                SetCBConnectionState(enConnectionState.GotoDisconnect)
                                updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                            End If
                        End If

                    Else
                        'exists and is not yet read
                        If c.CheckIsDongleConnected(True, Nothing).OverallResult.Item2.IsError = False Then
                            ' A dongle appeared that was not known before, so GotoDisconnect leads
                            ' to a full probe that reads it.
                            SetCBConnectionState(enConnectionState.GotoDisconnect)
                            updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                        Else
                            ' No dongle before and none now: the device is reported as LOGICLINK.
                            updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.LOGICLINK))
                        End If
                    End If
                    ' Reads the image of a dongle that answered but was not valid. The outcomes
                    ' are handled as in the serial probe: missing data entries still report
                    ' SERIAL, and other failures announce no usable device.
                    If bDongle Then
                        ' wenn dongle ist noch nicht eingelesen oder dongle kann über lazy Loading geholt werden
                        Dim oDongleFlow = c.ReadDongleDataImage()
                        If oDongleFlow.OverallResult.Item2.IsError = False Then
                            'exists 
                            If IsCBCommunicationPaused Then Return False
                            If c.CommHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                            Else
                                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                            End If
                        ElseIf oDongleFlow.OverallResult.Item1 = enCommunicationErrors.DONGLE_APPLICATION_ERROR_ENTRY_NOT_FOUND Or oDongleFlow.OverallResult.Item1 = enCommunicationErrors.DONGLE_ERROR_ENTRY_NOT_FOUND Or oDongleFlow.OverallResult.Item1 = enCommunicationErrors.DONGLE_CUSTOMER_DATA_ERROR_ENTRY_NOT_FOUND Then
                            If IsCBCommunicationPaused Then Return False
                            updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.SERIAL))
                        Else
                            updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                        End If
                    End If

                Else
                    bInvalidBranding = True
                    updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                End If
                ' Returns True even after refused branding, so the state stays Check4Alive while
                ' listeners see the refusal.
                Return True
            Else
                Return False
            End If
        End Function

        Private Function IsCANBootloaderAlive(c As CommGUI) As Boolean
        End Function
        Private Function IsLINMultiDeviceBootloaderAlive(c As CommGUI) As Boolean

        End Function
        Private Function IsLINSingleDeviceBootloaderAlive(c As CommGUI) As Boolean

        End Function

        ''' <summary>
        ''' Alive check for a single bootloader. On ports other than serial it applies only when a
        ''' bootloader has been initialized and does not claim multi-device support. On serial ports
        ''' it always asks the first device.
        ''' </summary>
        Private Function IsSerialPortOrSingleBootloaderAlive(c As CommGUI) As Boolean
            ' The guard ends the LOGICLINK chain's bootloader branch for multi-device bootloaders
            ' on non-serial ports.
            If c.CommHandler.PortType <> EPortType.SERIALPORT AndAlso (c.CommHandler.FirstConnectedControlboxInfo.IsBootloaderInitialized = False OrElse c.CommHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport = True) Then Return False
            If c.SetFirst.IsBootloaderAlive(Nothing).OverallResult.Item2.IsError = False Then
                If IsCBCommunicationPaused Then Return False
                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.CANBOOTLOADER))
            Else
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Alive only on a serial port where the first device answers as a test device; the fresh
        ''' info is then re-broadcast.
        ''' </summary>
        Private Function IsTestDeviceAlive(c As CommGUI) As Boolean
            If c.CommHandler.PortType = EPortType.SERIALPORT AndAlso c.SetFirst.CheckCBIsAlive(False, EDeviceClasses.SerialTestdevice, False, Nothing).OverallResult.Item2.IsError = False Then
                If IsCBCommunicationPaused Then Return False
                updateCommStatusInfo(c.CommHandler.FirstConnectedControlboxInfo.getConnectedDeviceInfo(EDeviceConnectionType.TESTDEVICE))
                Return True
            Else
                Return False
            End If
        End Function
#End Region

#Region "Check Controlbox Changed Events via Thread"

        Private Enum EnumContinuousCBCallbackState
            WaitingForConnectionInit
            WaitingForConnectionLoop
            InvokeCallbackDelegate
            WaitingForDisconnectInit
            WaitingForDisconnectLoop
        End Enum

        Private Property ContinuousCBCallbackThreadThread As Thread
        Private Property ContinuousCBThreadAktiv As Boolean = False
        Private Property ContinuousCBCallbackWorkingFlag As Boolean = False
        Private Property ContinuousCBCallbackWorkingFinishedFlag As Boolean = False

        Public Property ExitContinuousCBCallbackThread As Boolean

        Public Property ContinuousCBCallbackMethod As delegateContinuousCBCallbackDelegate

        Private Sub setContinuousCBCallbackFinished()
            ContinuousCBCallbackWorkingFinishedFlag = True
        End Sub

        Public Property ContinuousCBCallbackFinishedDelegate As delegateContinuousCBCallbackDelegate

        ''' <summary>
        ''' Replaces the connection check with a continuous-callback thread. The check thread is
        ''' stopped first, so the two never use the bus at the same time. The returned delegate sets
        ''' the finished flag when called, so the caller can signal the end of its work.
        ''' </summary>
        Public Function startContinuousCBCallbackThread(oContinuousCBCallback As delegateContinuousCBCallbackDelegate) As delegateContinuousCBCallbackDelegate
            StopCBCheckThread()
            ContinuousCBCallbackMethod = oContinuousCBCallback
            ' Passing True stops any previous continuous thread without restarting the connection
            ' check in between.
            stopContinuousCBCallbackThread(True)
            ContinuousCBCallbackThreadThread = New Thread(AddressOf ContinuousCBCallbackThread) With {.Name = "ContinuousCBCallbackThread", .IsBackground = True}
            ExitContinuousCBCallbackThread = False
            ContinuousCBCallbackThreadThread.Start()
            ' The active flag is set only after Start, so it can be True even though the thread
            ' has already finished.
            ContinuousCBThreadAktiv = True
            ContinuousCBCallbackFinishedDelegate = New delegateContinuousCBCallbackDelegate(AddressOf setContinuousCBCallbackFinished)
            Return ContinuousCBCallbackFinishedDelegate
        End Function

        ''' <summary>
        ''' Asks the continuous thread to exit and polls every 200 ms until it has stopped,
        ''' swallowing any error. Then it restarts the connection check, unless the caller passes
        ''' True.
        ''' </summary>
        Public Sub stopContinuousCBCallbackThread(Optional bDontStartCBCheckThread As Boolean = False)
            ExitContinuousCBCallbackThread = True
            Try
                While Not (ContinuousCBCallbackThreadThread?.ThreadState = ThreadState.Stopped) And ContinuousCBCallbackThreadThread?.IsAlive
                    clsTools.waitMS(200)
                End While
            Catch ex As Exception
            End Try
            ' With the default argument, stopping the continuous thread always hands the bus back
            ' to a freshly started connection check.
            If bDontStartCBCheckThread = False Then StartCBCheckThread()

        End Sub

        ''' <summary>
        ''' Ends the continuous thread at once instead of waiting for it. Errors are swallowed, and
        ''' the connection check is restarted unless the caller passes True.
        ''' </summary>
        Public Sub abortContinuousCBCallbackThread(Optional bDontStartCBCheckThread As Boolean = False)

            Try
                ContinuousCBCallbackThreadThread?.Abort()
            Catch ex As ThreadAbortException
            Catch ex As Exception
            Finally
                ' The reference is cleared in every case, so IsContinuousCBCallbackThreadRunning
                ' returns False from then on.
                ContinuousCBCallbackThreadThread = Nothing
            End Try
            If bDontStartCBCheckThread = False Then StartCBCheckThread()

        End Sub

        Public ReadOnly Property IsContinuousCBCallbackThreadRunning As Boolean
            Get
                ' A missing, aborted or finished thread counts as not running.
                If ContinuousCBCallbackThreadThread Is Nothing OrElse ContinuousCBCallbackThreadThread.ThreadState = ThreadState.Aborted OrElse Not ContinuousCBCallbackThreadThread.IsAlive Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public Sub ContinuousCBCallbackThread()

        End Sub

#End Region
    End Class

End Namespace
