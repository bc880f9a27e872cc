' Polls the configured port in the background to find and re-check controlboxes, dongles and
' bootloaders, and hands each result to registered listeners as lists of SConnectedDeviceInfo.
' startCBCheckThread runs startCBCheckThreadMethod, a state machine over oCBConnectionState. It
' goes from GotoDisconnect to Disconnected to Check4Alive, and back to GotoDisconnect when a check
' fails; each pass is padded to about 600 ms. Callers steer it through shared flags: pausing waits
' until the worker reports idle, resuming picks the next state, and deep sleep forces a pause.
' startContinuousCBCallbackThread replaces polling with a loop that calls a supplied delegate once
' per connected device and waits for its finished signal.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports System.Threading
Imports GarroVik.CommHigh.clsCommunicationGUIHandler
Imports GarroVik.Communication
Imports GarroVik.Communication.Communication
Imports GarroVik.Communication.Wrapper.Base
Imports GarroVik.Communication.Wrapper.Base.DataTypes
Imports GarroVik.Communication.Wrapper.Interfaces
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Base
Imports GarroVik.Communication.Base.CB.DataTypes
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Communication.CAN.Base
Imports GarroVik.Communication.LIN.Base
Imports GarroVik.Tools.Utilities


Namespace CommHigh
''' <summary>
''' Each instance is created for one clsCommHigh and holds at most one polling worker and one
''' continuous-callback worker at a time. The fields below are how those workers and the calling
''' threads coordinate. Apart from the listener list, which padlockD guards, they are plain fields
''' read and written from several threads.
''' </summary>
Public Class clsConnectionCheckThread
    ''' <summary>
    ''' Current step of the polling state machine. It starts at Disconnected, but startCBCheckThread
    ''' moves it to GotoDisconnect before the worker runs. The worker reads it once per pass to
    ''' choose a branch. Caller threads also write it, through setCBConnectionState or directly in
    ''' the DeviceClassification setter, so a write between passes decides what the next pass does.
    ''' </summary>
    Private oCBConnectionState As enConnectionState = enConnectionState.Disconnected
    ''' <summary>
    ''' The polling worker. It is Nothing before the first start and after stopCBCheckThread.
    ''' IsConnectionCheckThreadAvailable only tests that this reference is set, not that the thread
    ''' is alive.
    ''' </summary>
    Private oCBCheckThread As Thread
    ''' <summary>
    ''' Stop request for the polling loop. It is tested only at the top of each pass, so a stop
    ''' takes effect once the current pass and its padding sleep have finished.
    ''' </summary>
    Private bCBThreadExitFlag As Boolean = False
    ''' <summary>
    ''' Set True on every pass of the polling loop and False when the loop ends or stopCBCheckThread
    ''' completes.
    ''' </summary>
    Private bCBThreadStarted As Boolean = False
    ''' <summary>
    ''' Serves two purposes. It is the target length in milliseconds of one polling pass: a pass
    ''' taking 150 ms is followed by a 450 ms sleep. It is also the iteration cap of
    ''' checkCBCommunicationReady_ThreadIsPaused, whose 10 ms sleeps give a wait of at most about
    ''' 600 × 10 = 6000 ms. Changing it alters both.
    ''' </summary>
    Private Const C_CBCONNECTIONTHREAD_SLEEP As Integer = 600
    ''' <summary>
    ''' Listener delegates that receive every status report, each called asynchronously by
    ''' updateCommStatusInfo. Access goes through padlockD, and addInfoCOMStatusDelegate keeps each
    ''' delegate at most once.
    ''' </summary>
    Private dCommUpdateInfo As New List(Of delegateCBInfoUpdate)
    ''' <summary>
    ''' Owning object passed to the constructor. CommunicationGUIHandler and the SessionData
    ''' bus-collision reports are reached through it, so it must be set before either worker runs.
    ''' </summary>
    Private oCommHigh As clsCommHigh = Nothing
    ''' <summary>
    ''' CommunicationHigh-Communikationsklasse
    ''' </summary>
    ''' <returns>CommunicationHigh-Communikationsklasse</returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property CommHigh() As clsCommHigh
        Get
            Return oCommHigh
        End Get
    End Property

    Public ReadOnly Property CommunicationGUIHandler As clsCommunicationGUIHandler
        Get
            ' Re-read from the owner on every access. The loops call it many times per pass, so
            ' every device call uses whatever handler the owner holds at that moment.
            Return Me.CommHigh.CommunicationGUIHandler
        End Get
    End Property
    ''' <summary>
    ''' Classification used for LIN detection and for the LIN bootloader calls; it starts at LIN_SP.
    ''' </summary>
    Private oDeviceClassification As EDeviceClassifications = EDeviceClassifications.LIN_SP

    Public Property DeviceClassification As EDeviceClassifications
        Get
            Return oDeviceClassification
        End Get
        Set(ByVal value As EDeviceClassifications)
            ' A changed classification forces the next polling pass into GotoDisconnect, so
            ' detection runs again with the new value; assigning the same value leaves the state
            ' alone. The field is written directly here, so unlike setCBConnectionState this also
            ' applies during deep sleep.
            If Not oDeviceClassification = value Then
                oCBConnectionState = enConnectionState.GotoDisconnect
            End If
            oDeviceClassification = value
        End Set
    End Property

    ''' <summary>
    ''' Maps the classification onto the device-class value that the LIN open and alive calls take,
    ''' one to one for the four listed values; for example, LIN_MP gives EDeviceClasses.LIN_MP. The
    ''' Disconnected and Check4Alive LIN branches both use it.
    ''' </summary>
    Private Function getLINDeviceClassification() As EDeviceClasses
        Select Case Me.DeviceClassification
            Case EDeviceClassifications.LIN_SP
                Return EDeviceClasses.LIN_SP
            Case EDeviceClassifications.LIN_MP
                Return EDeviceClasses.LIN_MP
            Case EDeviceClassifications.LIN_HP
                Return EDeviceClasses.LIN_HP
            Case EDeviceClassifications.LIN_SP_MP_HP
                Return EDeviceClasses.LIN_SP_MP_HP
            Case Else
                ' Any other classification value falls back to the combined LIN_SP_MP_HP class
                ' instead of failing.
                Return EDeviceClasses.LIN_SP_MP_HP
        End Select
    End Function

    ''' <summary>
    ''' Only stores the owner. No thread is started until startCBCheckThread or
    ''' startContinuousCBCallbackThread is called.
    ''' </summary>
    Public Sub New(oCommunicationHigh As clsCommHigh)
        Me.oCommHigh = oCommunicationHigh
    End Sub

    ''' <summary>
    ''' Shared by all instances and read only by ContinuousCBCallbackThread. When True, each
    ''' connection records the device's mode, firmware revision and, optionally, production data,
    ''' and the disconnect wait restarts the cycle when any of these changes.
    ''' </summary>
    Private Shared bCheckControlboxChangedContinuousMode As Boolean = False
    ''' <summary>
    ''' When True together with the flag above, production data is read at connection and re-read
    ''' while waiting. The cycle restarts only if both the recorded and the fresh value are
    ''' non-empty and differ.
    ''' </summary>
    Private Shared bCheckControlboxChangedContinuousModeProductionData As Boolean = False
    ''' <summary>
    ''' When True, a firmware revision equal to the flash image revision read at thread start also
    ''' counts as unchanged in the disconnect wait. A device whose revision has become that image
    ''' revision therefore does not start a new cycle.
    ''' </summary>
    Private Shared bCheckControlboxChangedContinuousModeIgnoreTargetFirmware As Boolean = False
    Public Shared Property CheckControlboxChangedContinuousMode() As Boolean
        Get
            Return bCheckControlboxChangedContinuousMode
        End Get
        Set(ByVal value As Boolean)
            bCheckControlboxChangedContinuousMode = value
        End Set
    End Property
    Public Shared Property CheckControlboxChangedContinuousModeProductionData() As Boolean
        Get
            Return bCheckControlboxChangedContinuousModeProductionData
        End Get
        Set(ByVal value As Boolean)
            bCheckControlboxChangedContinuousModeProductionData = value
        End Set
    End Property
    Public Shared Property CheckControlboxChangedContinuousModeIgnoreTargetFirmware() As Boolean
        Get
            Return bCheckControlboxChangedContinuousModeIgnoreTargetFirmware
        End Get
        Set(ByVal value As Boolean)
            bCheckControlboxChangedContinuousModeIgnoreTargetFirmware = value
        End Set
    End Property


    ''' <summary>
    ''' Shared lock object, so add, remove and broadcast calls on all instances of this class
    ''' serialise on one lock, not only calls on the same instance.
    ''' </summary>
    Private Shared ReadOnly padlockD As New Object()
    ''' <summary>
    ''' Callback für neue Information von der Controlbox hinzufügen
    ''' </summary>
    ''' <param name="d">Callback</param>
    ''' <remarks></remarks>
    Public Sub addInfoCOMStatusDelegate(ByVal d As delegateCBInfoUpdate)
        ' Held across the check and the add, so two threads cannot both pass the Contains test and
        ' add the same delegate twice.
        SyncLock padlockD
            ' Contains uses delegate equality (same method and same target), so registering the
            ' same handler again does nothing and a single removal undoes it.
            If Not Me.dCommUpdateInfo.Contains(d) Then
                dCommUpdateInfo.Add(d)
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Callback für neue Information von der Controlbox entfernen
    ''' </summary>
    ''' <param name="d">Callback</param>
    ''' <remarks></remarks>
    Public Sub removeInfoCOMStatusDelegate(ByVal d As delegateCBInfoUpdate)
        SyncLock padlockD
            ' Removing a delegate that was never added does nothing.
            If Me.dCommUpdateInfo.Contains(d) Then
                dCommUpdateInfo.Remove(d)
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Callback für neue Information von der Controlbox aufrufen
    ''' </summary>
    ''' <param name="oCBInfo">Information</param>
    ''' <remarks></remarks>
    Public Sub updateCommStatusInfo(ByVal oCBInfo As SConnectedDeviceInfo)
        ' Wraps a single report in a one-element list, so listeners always receive a list.
        updateCommStatusInfo(New SConnectedDeviceInfo() {oCBInfo}.ToList)
    End Sub

    ''' <summary>
    ''' Starts every listener asynchronously through BeginInvoke while holding padlockD, and returns
    ''' without waiting for them. Listeners therefore run on pool threads in no fixed order and may
    ''' still be running when the next report is sent. Every listener receives the same list
    ''' instance. Because EndInvoke is never called, exceptions thrown inside a listener do not
    ''' surface here.
    ''' </summary>
    Public Sub updateCommStatusInfo(ByVal lstCBInfo As List(Of SConnectedDeviceInfo))
        SyncLock padlockD
            For Each d As delegateCBInfoUpdate In Me.dCommUpdateInfo
                ' A failure to start one listener is swallowed, so the remaining listeners still
                ' get the report.
                Try
                    ' Null entries are skipped; addInfoCOMStatusDelegate does not reject Nothing,
                    ' so one can be in the list.
                    If Not d Is Nothing Then
                        d.BeginInvoke(lstCBInfo, Nothing, Nothing)
                    End If
                Catch e As Exception
                End Try
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Die Controlbox-Kommunikation erfolgt im ConnectionCheckThread (checkCBConnection)
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if [is connection check thread communication active]; otherwise, <c>false</c>.
    ''' </value>
    ''' <remarks></remarks>
    Public Property IsCBCheckThreadCommunicationActive As Boolean = False
    ''' <summary>
    ''' Pausieren der Kommunikation des ConnectionCheckThreads (checkCBConnection)
    ''' </summary>
    Private Property IsCBCommunicationPaused() As Boolean = True
    ''' <summary>
    ''' Backing field for IsCBCommunicationDeepSleep. While it is True, setCBConnectionState refuses
    ''' state changes and resume_CBCommunication does nothing.
    ''' </summary>
    Private bCBCommuncationDeepSleep As Boolean = False
    Public Property IsCBCommunicationDeepSleep() As Boolean
        Get

            Return bCBCommuncationDeepSleep
        End Get
        Set(ByVal value As Boolean)
            bCBCommuncationDeepSleep = value
            ' Setting True also raises the pause flag, but setting False does not lower it. To
            ' leave deep sleep, clear this first and then call resume_CBCommunication, which is
            ' ignored while the flag is still set.
            If bCBCommuncationDeepSleep Then
                IsCBCommunicationPaused = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Verfügbarkeits-Check der Connection-Check-Thread
    ''' </summary>
    ''' <value>
    ''' <c>true</c> if [connection check thread available]; otherwise, <c>false</c>.
    ''' </value>
    ''' <remarks></remarks>
    Public ReadOnly Property IsConnectionCheckThreadAvailable As Boolean
        Get
            ' Tests only that a worker reference is held, not that the thread is alive.
            Return oCBCheckThread IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Starten des Threads, der zyklisch auf Vollzugriffs-Kommando von der Bedienoberfläche wartet
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub startCBCheckThread()
        ' Called before anything else and reached through FirstConnectedControlboxInfo.Controlbox,
        ' so the handler must already hold a first controlbox entry with a Controlbox object when
        ' polling starts.
        Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.SendBurst()
        ' Any existing worker is stopped first. stopCBCheckThread waits for the old pass to finish
        ' before the new thread is created.
        If Me.IsConnectionCheckThreadAvailable Then
            Me.stopCBCheckThread()
        End If
        ' The thread runs startCBCheckThreadMethod on this instance, so the Static locals there
        ' are shared by every worker started from this object.
        oCBCheckThread = New Thread(New ThreadStart(AddressOf startCBCheckThreadMethod))
        ' Background thread, so it does not keep the process alive on shutdown.
        oCBCheckThread.IsBackground = True
        oCBCheckThread.Priority = ThreadPriority.BelowNormal
        oCBCheckThread.Name = "ConnectionCheck"
        ' Must follow stopCBCheckThread, which sets this flag True; otherwise the new worker would
        ' leave its loop on the first test.
        bCBThreadExitFlag = False
        ' Starting in GotoDisconnect makes the first pass rebuild the connection info and report
        ' "not connected" before any detection. In deep sleep, setCBConnectionState ignores this
        ' and the previous state stays.
        setCBConnectionState(enConnectionState.GotoDisconnect)
        ' Written directly rather than through resume_CBCommunication, so polling is unpaused even
        ' in deep sleep. In that case the loop sits in its 5 ms deep-sleep wait instead of
        ' touching the port.
        Me.IsCBCommunicationPaused = False
        oCBCheckThread.Start()
    End Sub

    ''' <summary>
    ''' Beenden des Threads, der zyklisch auf Vollzugriffs-Kommando von der Bedienoberfläche wartet
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub stopCBCheckThread()
        ' Raises the exit flag and polls every 200 ms until the worker has left its loop, which
        ' can take one full pass plus its padding sleep. With no worker, the null-conditional
        ' makes the While condition Nothing, which counts as False. Exceptions are swallowed, and
        ' the Finally block resets the reference and both flags whatever happened, so a caller can
        ' start a new worker right afterwards.
        Try
            bCBThreadExitFlag = True
            While Not oCBCheckThread?.ThreadState = System.Threading.ThreadState.Stopped AndAlso oCBCheckThread?.IsAlive
                clsTools.waitMS(200)
            End While
            If Not oCBCheckThread Is Nothing Then
                ' Join returns once the thread method has returned.
                oCBCheckThread.Join()
                clsTools.waitMS(200)
                oCBCheckThread.Abort()
            End If
        Catch tae As ThreadAbortException
        Catch e As Exception
        Finally
            oCBCheckThread = Nothing
            Me.IsCBCheckThreadCommunicationActive = False
            bCBThreadStarted = False
        End Try
    End Sub

    ''' <summary>
    ''' Pausieren der Kommunikation des ConnectionCheckThreads (checkCBConnection)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub pause_CBCommunication()
        ' Raises the pause flag, then blocks until the worker reports no device access, for up to
        ' about 6 s. The worker tests the pause flag between its device calls and at the start of
        ' each pass. The wait therefore ends once the call in progress returns and the worker
        ' reaches its next pause test or the end of the pass.
        Me.IsCBCommunicationPaused = True
        ' The result is not used. The call returns after the worker went idle or after about 6 s,
        ' whichever comes first.
        Me.checkCBCommunicationReady_ThreadIsPaused()
    End Sub
    ''' <summary>
    ''' Pausieren der Kommunikation des ConnectionCheckThreads (checkCBConnection)
    ''' mit vordefinierten Status
    ''' </summary>
    Public Sub pause_CBCommunication(ByVal oConnectionState As enConnectionState)
        ' Same as the overload above, but first stores the given state through
        ' setCBConnectionState, which leaves the state unchanged in deep sleep. A later
        ' resume_CBCommunication stores its own argument over it.
        Me.IsCBCommunicationPaused = True
        Me.setCBConnectionState(oConnectionState)
        Me.checkCBCommunicationReady_ThreadIsPaused()
    End Sub
    ''' <summary>
    ''' Setzen des Status auf CB-Check am ConnectionCheckThread (checkCBConnection)
    ''' </summary>
    ''' <param name="oConnectionState">Status</param>
    ''' <remarks></remarks>
    Public Sub resume_CBCommunication(Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
        ' Ignored in deep sleep, so the pause set by the deep-sleep setter holds until that flag
        ' is cleared or polling is restarted. The default Check4Alive keeps the existing
        ' connection and only re-checks it; passing GotoDisconnect forces a full re-detection on
        ' the next pass.
        If Not IsCBCommunicationDeepSleep Then
            Me.IsCBCommunicationPaused = False
            Me.setCBConnectionState(oConnectionState)
        End If
    End Sub
    ''' <summary>
    ''' Überprüfen, ob der ConnectionCheckThread pausiert wurde
    ''' </summary>
    ''' <returns>
    ''' <c>true</c> wenn ConnectionCheckThread momentan nicht mehr auf die Controlbox zugreift;
    ''' <c>false</c> kein Zugriff mehr auf die Controlbox
    ''' </returns>
    ''' <remarks></remarks>
    Private Function checkCBCommunicationReady_ThreadIsPaused() As Boolean
        'Prüft, ob der Thread momentan auf die Kommunikation zugreift 
        'oder erst gestoppt hat.
        'Sicherheitsgrenze: Wenn der Thread stehenbleibt
        'kann der Controlboxstrom nicht ausgeschaltet werden (Problem bei Deepsleep mit Magnet!!)
        Dim iTimeCount As Integer = 0

        ' Polls every 10 ms while the worker reports device access and gives up after
        ' C_CBCONNECTIONTHREAD_SLEEP rounds, about 6000 ms. For example, a pass that needs another
        ' 250 ms ends the wait after roughly 25 rounds. The result is True whether or not the
        ' worker went idle.
        While Me.IsCBCheckThreadCommunicationActive
            System.Threading.Thread.Sleep(10)
            iTimeCount += 1
            If iTimeCount >= C_CBCONNECTIONTHREAD_SLEEP Then
                Exit While
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Setzen des Status für den ConnectionCheckThread (checkCBConnection)
    ''' </summary>
    ''' <param name="oState">Status</param>
    ''' <remarks></remarks>
    Private Function setCBConnectionState(ByVal oState As enConnectionState) As Boolean
        ' In deep sleep the stored state stays as it is and False is returned; otherwise the new
        ' state is stored and True is returned. No caller in this class reads the result.
        Dim bResult As Boolean = True
        'Im DeepSleep sollte der ConnectionCheck-Thread nicht arbeiten
        If IsCBCommunicationDeepSleep Then
            oState = enConnectionState.GotoDisconnect
            bResult = False
        Else
            oCBConnectionState = oState
            bResult = True
        End If
        Return bResult
    End Function
    ''' <summary>
    ''' Zyklisches Prüfen, ob die Controlbox am COMPort weiterhin erreichbar ist
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub startCBCheckThreadMethod()
        ' Static locals keep their values between calls to this method on the same instance, so
        ' they survive a stop and restart of the worker. This one records which kind of device the
        ' Disconnected branch found. Check4Alive dispatches on it, and a value of NONE there
        ' counts as a lost connection.
        Static eConnectedDeviceType As EDeviceConnectionType = EDeviceConnectionType.NONE
        ' Set when detection or a re-check finds a branding mismatch. The next pass through
        ' GotoDisconnect includes it in its report, posts DEVICE_DETECTION_INVALID once and clears
        ' it. Like the local above, it persists across worker restarts.
        Static bBrandingIsInvalid As Boolean = False
        ' Measures how long the device work of one pass takes, so the sleep at the end can pad the
        ' pass to C_CBCONNECTIONTHREAD_SLEEP.
        Dim oSW As Stopwatch = New Stopwatch
        While Not bCBThreadExitFlag
            Me.bCBThreadStarted = True

            ' While paused the loop makes no bus access. It clears the active flag so a waiting
            ' pause call returns, and it posts ECommInfoUpdate.CLEAR about every 600 ms.
            If Me.IsCBCommunicationPaused Then
                ' Lowered here as well, because a paused pass never reaches the end-of-pass reset.
                Me.IsCBCheckThreadCommunicationActive = False
                System.Threading.Thread.Sleep(C_CBCONNECTIONTHREAD_SLEEP)
                ' The null-conditional skips the post when no CommInfoUpdateDelegate is set.
                Communication.Communication.CommInfoUpdateDelegate?.BeginInvoke(ECommInfoUpdate.CLEAR, "", "", Nothing, Nothing)
                Continue While
            End If

            ' Reached only when the pause flag is off during deep sleep, which in this class
            ' happens when startCBCheckThread runs in deep sleep. The loop then idles in 5 ms
            ' steps without posting anything.
            If Me.IsCBCommunicationDeepSleep Then
                Me.IsCBCheckThreadCommunicationActive = False
                System.Threading.Thread.Sleep(5)
                Continue While
            End If

            ' Raised before any device access, so a pause request arriving now waits for this
            ' pass; it is lowered again at the end of the pass.
            Me.IsCBCheckThreadCommunicationActive = True
            oSW.Reset()
            oSW.Start()

            ' Dispatches on the state read now. A state written by another thread during the pass
            ' takes effect on the next pass.
            Select Case Me.oCBConnectionState
                Case enConnectionState.GotoDisconnect
                    ' GotoDisconnect forgets the device type, has the handler build fresh
                    ' connection info and reports "not connected". It then moves on to
                    ' Disconnected unconditionally, so detection starts on the next pass about 600
                    ' ms later.
                    eConnectedDeviceType = EDeviceConnectionType.NONE
                    Me.CommunicationGUIHandler.createNewConnectedControlboxInfo()
                    ' InvalidBranding carries the flag from the last failed detection into this
                    ' report.
                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = bBrandingIsInvalid})
                    If bBrandingIsInvalid Then
                        Communication.Communication.CommInfoUpdateDelegate?.BeginInvoke(ECommInfoUpdate.DEVICE_DETECTION_INVALID, "", "", Nothing, Nothing)
                        bBrandingIsInvalid = False
                    End If
                    Me.oCBConnectionState = enConnectionState.Disconnected
                Case enConnectionState.Disconnected
                    'Die Elemente eines Interfaces müssen initialisiert werden
                    'Solange wird auch der Zustand DISCONNECTED beibehalten
                    eConnectedDeviceType = EDeviceConnectionType.NONE
                    ' The pause flag is tested again because it can be raised after the test at
                    ' the top of the loop. Exit Select here leaves the state unchanged, so
                    ' detection resumes after unpausing.
                    If Me.IsCBCommunicationPaused Then
                        Exit Select
                    End If
                    ' With port opening disabled, every pass in this state reports "not connected"
                    ' and stays in Disconnected without touching the port.
                    If Me.CommunicationGUIHandler.DontOpenCOMPort Then
                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                    Else

                        ' Handed to initControlboxOpenPort in the PEAKCAN and LIN branches. Those
                        ' branches are entered when the open succeeds or when this flag reads True
                        ' afterwards, and a True value sends the bus-collision report instead of a
                        ' device list.
                        Dim bInvalidBranding As Boolean = False

                        ' USBCAN makes one open attempt with the IDPROBE_USBCAN class. On failure,
                        ' no later test matches USBCAN until the final fallback, so the pass ends
                        ' with a "not connected" report and the state stays Disconnected.
                        If Me.CommunicationGUIHandler.PortType = EPortType.USBCAN Then
                            If Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, EDeviceClasses.IDPROBE_USBCAN) Then
                                eConnectedDeviceType = EDeviceConnectionType.USB_CANAlyzer
                                If Me.IsCBCommunicationPaused Then
                                    Exit Select
                                End If
                                ' The first entry's own alive flag is reported as the connected
                                ' value, so a report can show the device as not alive while the
                                ' state still advances below.
                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive,
                                                                                 EDeviceConnectionType.USB_CANAlyzer,
                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                 Me.CommunicationGUIHandler.getConnectedControlboxVersionInfo("", False),
                                                                                 ""))
                                ' Advances only if the state is still Disconnected, so a state
                                ' another thread wrote during the open is kept.
                                If oCBConnectionState = enConnectionState.Disconnected Then
                                    Me.setCBConnectionState(enConnectionState.Check4Alive)
                                End If
                                Exit Select
                            End If
                        End If

                        ' PEAKCAN application firmware. The device classes are combined as flags,
                        ' and the non-short-circuit Or enters the branch when the open succeeds or
                        ' reports an invalid branding. Once the branch is entered, the bootloader
                        ' probing below is skipped for this pass even if nothing is reported.
                        If Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN AndAlso
                           (Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, EDeviceClasses.ISO_TP Or EDeviceClasses.XCP_ON_CAN Or EDeviceClasses.LIN2CAN, bInvalidBranding) Or bInvalidBranding) Then
                            ' A pause raised during the open suppresses all reporting, and the
                            ' state stays Disconnected.
                            If Not Me.IsCBCommunicationPaused Then
                                ' A wrong device family is reported as a bus collision and the
                                ' state stays Disconnected, so the open is retried on the next
                                ' pass.
                                If bInvalidBranding Then
                                    'Falsche Steuergerätefamilie => Busko und Fehler an die GUI senden
                                    Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError()
                                Else
                                    Dim lstControlboxList As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)
                                    ' Fills the empty list with the entries that pass the branding
                                    ' check. A False result means communication is refused, and
                                    ' the pass reports an invalid branding instead of a device
                                    ' list.
                                    If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(
                                        enCCThreadHandling.NONE,
                                        lstControlboxList) Then
                                        Dim oInfoList As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                        Dim iCount As Integer = 0
                                        ' Entries are numbered from 1 in list order, so three
                                        ' entries are tagged 1, 2 and 3. All are reported with
                                        ' connection type USB_CANAlyzer, which is the type
                                        ' Check4Alive re-checks as application firmware.
                                        For Each CB As clsConnectedControlboxInfo In lstControlboxList
                                            iCount = iCount + 1
                                            oInfoList.Add(New SConnectedDeviceInfo(CB.IsControlboxAlive,
                                                                                   EDeviceConnectionType.USB_CANAlyzer,
                                                                                   CB,
                                                                                   CB.Controlbox.DeviceType,
                                                                                   CB.CTFirmwareRevision,
                                                                                   CB.CBVersionInfo.ConfigVersion,
                                                                                   CB.CBVersionInfo.FactoryConfigVersion,
                                                                                   CB.CBVersionInfo.AdaptiveConfigVersion,
                                                                                   CB.getConnectedControlboxVersionInfo("", False),
                                                                                   iCount.ToString))
                                        Next
                                        'Nur dann die Verbindung erkennen, wenn die Firmware zu der Hardware passt
                                        If lstControlboxList.Count > 0 AndAlso Me.oCBConnectionState = enConnectionState.Disconnected Then
                                            ' A non-empty list moves the machine to Check4Alive
                                            ' and reports all entries in one call. An empty list,
                                            ' or a state another thread changed during the checks,
                                            ' falls through to the invalid-branding report below.
                                            eConnectedDeviceType = EDeviceConnectionType.USB_CANAlyzer
                                            Me.setCBConnectionState(enConnectionState.Check4Alive)
                                            Me.updateCommStatusInfo(oInfoList)
                                        Else
                                            ' Marks the failure, so the next time the machine
                                            ' passes through GotoDisconnect it posts
                                            ' DEVICE_DETECTION_INVALID. The state here stays
                                            ' Disconnected, so detection repeats on the next pass.
                                            bBrandingIsInvalid = True
                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                        End If
                                    Else
                                        bBrandingIsInvalid = True
                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                    End If

                                End If
                            End If
                        ElseIf (Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP Or
                                Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP Or
                                Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_1Kb Or
                                Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_9Kb) AndAlso
                               (Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, getLINDeviceClassification, bInvalidBranding) Or bInvalidBranding) Then
                            ' LIN port types follow the same flow as the PEAKCAN branch, with the
                            ' device class taken from getLINDeviceClassification. A wrong device
                            ' family also clears the bus collision right after reporting it.
                            If Not Me.IsCBCommunicationPaused Then
                                If bInvalidBranding Then
                                    'Falsche Steuergerätefamilie => Busko und Fehler an die GUI senden
                                    Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError()

                                    'Wenn ein neues Kabel angeschlossen ist (Busmode Wechsel => NoBus nach BusCollision),
                                    ' wird die Busko aufgehoben, da evt. aktuelles Kabel nicht für Bussko erkannt wird und
                                    ' die normale Erkennungs über checkCBIsAliveAllConnectedControlboxList läuft.
                                    Me.CommunicationGUIHandler.ResolveBusCollision(enCCThreadHandling.NONE)

                                Else
                                    Dim lstControlboxList As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)
                                    If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(
                                        enCCThreadHandling.NONE,
                                        lstControlboxList) Then
                                        Dim oInfoList As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                        Dim iCount As Integer = 0
                                        For Each CB As clsConnectedControlboxInfo In lstControlboxList
                                            iCount = iCount + 1
                                            oInfoList.Add(New SConnectedDeviceInfo(CB.IsControlboxAlive,
                                                                                   EDeviceConnectionType.USB_CANAlyzer,
                                                                                   CB,
                                                                                   CB.Controlbox.DeviceType,
                                                                                   CB.CTFirmwareRevision,
                                                                                   CB.CBVersionInfo.ConfigVersion,
                                                                                   CB.CBVersionInfo.FactoryConfigVersion,
                                                                                   CB.CBVersionInfo.AdaptiveConfigVersion,
                                                                                   CB.getConnectedControlboxVersionInfo("", False),
                                                                                   iCount.ToString))
                                        Next
                                        'Nur dann die Verbindung erkennen, wenn die Firmware zu der Hardware passt
                                        If lstControlboxList.Count > 0 AndAlso Me.oCBConnectionState = enConnectionState.Disconnected Then
                                            eConnectedDeviceType = EDeviceConnectionType.USB_CANAlyzer
                                            Me.setCBConnectionState(enConnectionState.Check4Alive)
                                            Me.updateCommStatusInfo(oInfoList)
                                        Else
                                            bBrandingIsInvalid = True
                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                        End If
                                    Else
                                        bBrandingIsInvalid = True
                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                    End If
                                End If
                            End If
                        Else
                            ' Reached when neither branch above was entered: USB_TTL2, USBCAN
                            ' after a failed open, and PEAKCAN or LIN ports whose open failed
                            ' without an invalid branding.
                            If Me.CommunicationGUIHandler.PortType = EPortType.USB_TTL2 Then
                                ' USB_TTL2: after a successful open, the chain is branding, then
                                ' dongle presence, then the dongle data image. There is a pause
                                ' test before each next device call, so a pause request is
                                ' honoured between steps.
                                If Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, EDeviceClasses.ISO_TP Or EDeviceClasses.USB_TTL2) Then
                                    If Me.IsCBCommunicationPaused Then
                                        Exit Select
                                    End If
                                    ' A refused branding skips the dongle chain and goes to the
                                    ' invalid-branding report further down.
                                    If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBranding(enCCThreadHandling.NONE) Then
                                        If Me.IsCBCommunicationPaused Then
                                            Exit Select
                                        End If
                                        ' With a dongle attached, the device type becomes
                                        ' USB_Dongle; without one, the controlbox itself is
                                        ' reported.
                                        If Me.CommunicationGUIHandler.checkIsDongleConnected(enCCThreadHandling.NONE, True) Then
                                            If Me.IsCBCommunicationPaused Then
                                                Exit Select
                                            End If
                                            ' The data image result decides the report. OK reports
                                            ' the dongle; a port that is not recognised or refuses
                                            ' access still reports the dongle as connected; any
                                            ' other error reports "not connected". In all three
                                            ' cases the state still moves to Check4Alive further
                                            ' down.
                                            Dim etError As enCommunicationErrors = Me.CommunicationGUIHandler.readDongleDataImage(enCCThreadHandling.NONE)
                                            If etError = enCommunicationErrors.OK Then
                                                If Me.IsCBCommunicationPaused Then
                                                    Exit Select
                                                End If
                                                If Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                                                    eConnectedDeviceType = EDeviceConnectionType.USB_Dongle
                                                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                     EDeviceConnectionType.USB_Dongle,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                     ""))
                                                Else
                                                    eConnectedDeviceType = EDeviceConnectionType.USB_Dongle
                                                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                     EDeviceConnectionType.USB_Dongle,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                     ""))
                                                End If
                                            ElseIf etError = enCommunicationErrors.COMPortNotRecognized Or etError = enCommunicationErrors.COMPortAccessDenied Then
                                                eConnectedDeviceType = EDeviceConnectionType.USB_Dongle
                                                If Me.IsCBCommunicationPaused Then
                                                    Exit Select
                                                End If
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                 EDeviceConnectionType.USB_Dongle,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                 ""))
                                            Else
                                                eConnectedDeviceType = EDeviceConnectionType.USB_Dongle
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                                            End If
                                        Else
                                            ' No dongle: the controlbox itself is reported as
                                            ' USB_CANAlyzer.
                                            eConnectedDeviceType = EDeviceConnectionType.USB_CANAlyzer
                                            If Me.IsCBCommunicationPaused Then
                                                Exit Select
                                            End If
                                            Dim oDeviceInfo As SConnectedDeviceInfo = New SConnectedDeviceInfo(Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive,
                                                                                                               EDeviceConnectionType.USB_CANAlyzer,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                                               Me.CommunicationGUIHandler.getConnectedControlboxVersionInfo("", False),
                                                                                                               "")
                                            ' A display string that is blank after removing
                                            ' spaces, or shorter than 6 characters, ends the pass
                                            ' without a report and without leaving Disconnected.
                                            ' For example, a 5-character string is retried on the
                                            ' next pass.
                                            If oDeviceInfo.DisplayNameAndVersion.Replace(" ", "") = "" Or oDeviceInfo.DisplayNameAndVersion.Length < 6 Then
                                                Exit Select
                                            End If
                                            Me.updateCommStatusInfo(oDeviceInfo)
                                        End If
                                    Else
                                        ' Branding refused: an invalid branding is reported, but
                                        ' the code below still moves to Check4Alive with the
                                        ' device type left at NONE. The next pass therefore counts
                                        ' the connection as lost, goes through GotoDisconnect and
                                        ' posts DEVICE_DETECTION_INVALID.
                                        bBrandingIsInvalid = True
                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                    End If
                                    ' Reached after every completed USB_TTL2 outcome above,
                                    ' including dongle errors and refused branding; only paused or
                                    ' too-short-name exits skip it.
                                    If oCBConnectionState = enConnectionState.Disconnected Then
                                        Me.setCBConnectionState(enConnectionState.Check4Alive)
                                    End If
                                    Exit Select
                                End If
                            End If
                            ' Bootloader probing, reached when no application was opened above.
                            ' The tries run in this order: PEAKCAN XCP_ON_CAN, PEAKCAN ISO_TP, LIN
                            ' XCP_ON_LIN with the current classification, LINCAN_SP
                            ' XCP_LIN_SLAVE_HP, then USB_TTL2 XCP_ON_RS232. The first success sets
                            ' CAN_Bootloader and Check4Alive, and the later tries are skipped.
                            If Not Me.IsCBCommunicationPaused Then
                                If Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN AndAlso
                                    Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.XCP_ON_CAN, EDeviceClassifications.LIN_SP_MP_HP) Then
                                    ' Every entry of ConnectedControlboxInfoList is reported as a
                                    ' bootloader, unlike the LINCAN_SP and USB_TTL2 tries below,
                                    ' which report only the first entry.
                                    eConnectedDeviceType = EDeviceConnectionType.CAN_Bootloader
                                    If Not Me.IsCBCommunicationPaused Then
                                        ' Check4Alive is stored without first testing for
                                        ' Disconnected, unlike the application paths above.
                                        setCBConnectionState(enConnectionState.Check4Alive)
                                        Dim oInfoList As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                        For Each CB As clsConnectedControlboxInfo In Me.CommunicationGUIHandler.ConnectedControlboxInfoList
                                            oInfoList.Add(New SConnectedDeviceInfo(True,
                                                                                   EDeviceConnectionType.CAN_Bootloader,
                                                                                   CB,
                                                                                   CB.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                   CB.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                   Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, CB, ""),
                                                                                   ""))
                                        Next
                                        Me.updateCommStatusInfo(oInfoList)
                                    End If
                                ElseIf (Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN) AndAlso
                                    Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.ISO_TP, EDeviceClassifications.LIN_SP_MP_HP) Then
                                    ' Second PEAKCAN try, made only when the XCP_ON_CAN bootloader
                                    ' did not answer.
                                    eConnectedDeviceType = EDeviceConnectionType.CAN_Bootloader
                                    If Not Me.IsCBCommunicationPaused Then
                                        setCBConnectionState(enConnectionState.Check4Alive)
                                        Dim oInfoList As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                        For Each CB As clsConnectedControlboxInfo In Me.CommunicationGUIHandler.ConnectedControlboxInfoList
                                            oInfoList.Add(New SConnectedDeviceInfo(True,
                                                                                   EDeviceConnectionType.CAN_Bootloader,
                                                                                   CB,
                                                                                   CB.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                   CB.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                   Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, CB, ""),
                                                                                   ""))
                                        Next
                                        Me.updateCommStatusInfo(oInfoList)
                                    End If
                                ElseIf (Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP Or
                                        Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP Or
                                        Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_1Kb Or
                                        Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_9Kb) AndAlso
                                       Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.XCP_ON_LIN, Me.DeviceClassification) Then
                                    ' Uses the current DeviceClassification instead of the fixed
                                    ' combined class used by the other tries.
                                    eConnectedDeviceType = EDeviceConnectionType.CAN_Bootloader
                                    If Not Me.IsCBCommunicationPaused Then
                                        setCBConnectionState(enConnectionState.Check4Alive)
                                        Dim oInfoList As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                        For Each CB As clsConnectedControlboxInfo In Me.CommunicationGUIHandler.ConnectedControlboxInfoList
                                            oInfoList.Add(New SConnectedDeviceInfo(True,
                                                                                   EDeviceConnectionType.CAN_Bootloader,
                                                                                   CB,
                                                                                   CB.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                   CB.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                   Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, CB, ""),
                                                                                   ""))
                                        Next
                                        Me.updateCommStatusInfo(oInfoList)
                                    End If
                                ElseIf Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP AndAlso
                                    Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.XCP_LIN_SLAVE_HP, EDeviceClassifications.LIN_SP_MP_HP) Then
                                    ' Reached for LINCAN_SP only after the XCP_ON_LIN try above
                                    ' failed.
                                    eConnectedDeviceType = EDeviceConnectionType.CAN_Bootloader
                                    If Not Me.IsCBCommunicationPaused Then
                                        setCBConnectionState(enConnectionState.Check4Alive)
                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                         EDeviceConnectionType.CAN_Bootloader,
                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                         Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, ""),
                                                                                         ""))
                                    End If
                                ElseIf Me.CommunicationGUIHandler.PortType = EPortType.USB_TTL2 AndAlso
                                    Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.XCP_ON_RS232, EDeviceClassifications.LIN_SP_MP_HP) Then
                                    eConnectedDeviceType = EDeviceConnectionType.CAN_Bootloader
                                    If Not Me.IsCBCommunicationPaused Then
                                        setCBConnectionState(enConnectionState.Check4Alive)
                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                         EDeviceConnectionType.CAN_Bootloader,
                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                         Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, ""),
                                                                                         ""))
                                    End If
                                Else
                                    ' Last resort on USB_TTL2: a TCP_ON_IP open, accepted only if
                                    ' the display string passes the same blank and 6-character
                                    ' check as above.
                                    If Me.CommunicationGUIHandler.PortType = EPortType.USB_TTL2 Then
                                        If Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, EDeviceClasses.TCP_ON_IP) Then
                                            eConnectedDeviceType = EDeviceConnectionType.TCP_ON_IP
                                            If Me.IsCBCommunicationPaused Then
                                                Exit Select
                                            End If
                                            Dim oDeviceInfo As SConnectedDeviceInfo = New SConnectedDeviceInfo(True,
                                                                                                               EDeviceConnectionType.TCP_ON_IP,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                                               Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                                               Me.CommunicationGUIHandler.getConnectedControlboxVersionInfo("", False),
                                                                                                               "")
                                            If oDeviceInfo.DisplayNameAndVersion.Replace(" ", "") = "" Or oDeviceInfo.DisplayNameAndVersion.Length < 6 Then
                                                Exit Select
                                            End If
                                            Me.setCBConnectionState(enConnectionState.Check4Alive)
                                            Me.updateCommStatusInfo(oDeviceInfo)
                                            Exit Select
                                        End If
                                    End If
                                    ' Nothing answered, so "not connected" is reported unless
                                    ' paused. The state stays Disconnected and the whole detection
                                    ' runs again on the next pass.
                                    If Not Me.IsCBCommunicationPaused Then
                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                                    End If
                                End If
                            End If
                        End If
                    End If
                Case enConnectionState.Check4Alive
                    'Im DISCONNECTED-Zustand: Alle Elemente eines Interfaces sind initialisiert
                    'Es wird hier zyklisch versucht eine Steuergerät zu finden, sobald die Pause aufgehoben ist der Zustand von GotoConnect

                    If Not Me.IsCBCommunicationPaused Then
                        ' Set by any check below that finds the device gone. It is evaluated once
                        ' after the inner Select, where it sends the machine to GotoDisconnect.
                        Dim bConnectionLost As Boolean = False
                        ' Exit Select anywhere inside this inner Select leaves only the inner
                        ' Select, so the bConnectionLost test after it still runs with the value
                        ' reached so far.
                        Select Case eConnectedDeviceType
                            ' Application firmware found through any port type; the port type
                            ' decides which re-check runs. The checks are tried in the order
                            ' USBCAN, single-device PEAKCAN, multi-device PEAKCAN, LIN, USB_TTL2.
                            ' A port type matched by none of them counts as lost.
                            Case EDeviceConnectionType.USB_CANAlyzer, EDeviceConnectionType.USB_Dongle
                                'Check4Alive ist nur bei CANAlyzer- bzw. USB2TTL-Modus möglich
                                If Me.CommunicationGUIHandler.PortType = EPortType.USBCAN AndAlso Me.CommunicationGUIHandler.checkCBIsAlive(
                                    enCCThreadHandling.NONE, False, EDeviceClasses.IDPROBE_USBCAN) Then
                                    ' USBCAN alive: the first entry is re-reported and the state
                                    ' stays Check4Alive. A failed USBCAN check matches none of the
                                    ' port tests below and ends in the lost-connection branch at
                                    ' the bottom.
                                    If Me.IsCBCommunicationPaused Then
                                        Exit Select
                                    End If
                                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive,
                                                                                     EDeviceConnectionType.USB_CANAlyzer,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                     Me.CommunicationGUIHandler.getConnectedControlboxVersionInfo("", False),
                                                                                     ""))
                                Else
                                    If Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN Then
                                        ' And and AndAlso share precedence and bind left to right,
                                        ' and And does not short-circuit, so MultiDeviceSupport is
                                        ' read even when a multi-device system is connected. The
                                        ' alive check runs only when both flags are False. If it
                                        ' fails, the multi-device path below is tried next instead
                                        ' of declaring the connection lost.
                                        If Not Me.CommunicationGUIHandler.IsMultiDeviceSystemConnected And
                                           Not Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.MultiDeviceSupport AndAlso
                                           Me.CommunicationGUIHandler.checkCBIsAlive(enCCThreadHandling.NONE, False, EDeviceClasses.ISO_TP Or EDeviceClasses.LIN2CAN) Then
                                            ' Both outcomes end the re-check without setting
                                            ' bConnectionLost, so an invalid branding keeps
                                            ' Check4Alive and is checked again on the next pass.
                                            If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBranding(enCCThreadHandling.NONE) Then
                                                If Me.IsCBCommunicationPaused Then
                                                    Exit Select
                                                End If
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive,
                                                                                                 EDeviceConnectionType.USB_CANAlyzer,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedControlboxVersionInfo("", False),
                                                                                                 ""))
                                            Else
                                                bBrandingIsInvalid = True
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                            End If
                                            Exit Select
                                        End If
                                    End If

                                    ' Multi-device PEAKCAN path: checks every known entry, reports
                                    ' the branding-approved list plus any live bootloaders, then
                                    ' compares a slave search with the known count. If the alive
                                    ' check fails, no later test matches PEAKCAN and the
                                    ' connection is lost.
                                    If Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN Then
                                        'Behandlung bei 2CAN
                                        If Me.CommunicationGUIHandler.checkCBIsAliveAllConnectedControlboxList(
                                            enCCThreadHandling.NONE,
                                            False,
                                            EDeviceClasses.ISO_TP Or EDeviceClasses.XCP_ON_CAN Or EDeviceClasses.LIN2CAN, False) Then
                                            If Me.IsCBCommunicationPaused Then
                                                Exit Select
                                            End If

                                            ' Filled by the branding check with the approved
                                            ' entries, as in detection.
                                            Dim lstControlboxList2 As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)
                                            If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(
                                                enCCThreadHandling.NONE,
                                                lstControlboxList2) Then

                                                Dim oInfoDirectBus As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                                Dim iCount As Integer = 0
                                                For Each CB As clsConnectedControlboxInfo In lstControlboxList2
                                                    iCount = iCount + 1
                                                    oInfoDirectBus.Add(New SConnectedDeviceInfo(CB.IsControlboxAlive,
                                                                                                EDeviceConnectionType.USB_CANAlyzer,
                                                                                                CB,
                                                                                                CB.Controlbox.DeviceType,
                                                                                                CB.CTFirmwareRevision,
                                                                                                CB.CBVersionInfo.ConfigVersion,
                                                                                                CB.CBVersionInfo.FactoryConfigVersion,
                                                                                                CB.CBVersionInfo.AdaptiveConfigVersion,
                                                                                                CB.getConnectedControlboxVersionInfo("", False),
                                                                                                iCount.ToString))
                                                Next
                                                ' Only for multi-device controlboxes: bootloaders
                                                ' found on the same bus are added after the
                                                ' application entries, so listeners get both in one
                                                ' list.
                                                If TypeOf Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                                                    Dim lstBootloaderList As New List(Of clsConnectedControlboxInfo)
                                                    Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE,
                                                                                              EBootloaderClasses.XCP_ON_CAN,
                                                                                              True, lstBootloaderList, EDeviceClassifications.LIN_SP_MP_HP)
                                                    'Wenn eine Bootloader-Firmware verwendet wird (ISOTP oder XCPonCAN),
                                                    'dann wird versucht alle weiteren, noch nicht angesteckten, Controlboxen zu erkennen
                                                    Dim iCount2 As Integer = 0
                                                    ' Only bootloaders that answer are added to the
                                                    ' report.
                                                    For Each oBootloaderBL As clsConnectedControlboxInfo In lstBootloaderList
                                                        If Me.CommunicationGUIHandler.isBootloaderAlive(
                                                        enCCThreadHandling.NONE,
                                                        oBootloaderBL) Then
                                                            iCount2 += 1
                                                            oInfoDirectBus.Add(New SConnectedDeviceInfo(True,
                                                                                                        EDeviceConnectionType.CAN_Bootloader,
                                                                                                        oBootloaderBL,
                                                                                                        oBootloaderBL.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                                        oBootloaderBL.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                                        Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, oBootloaderBL, ""),
                                                                                                        ""))
                                                        End If
                                                    Next
                                                End If

                                                ' One report carries the application entries
                                                ' followed by the bootloader entries.
                                                Me.updateCommStatusInfo(oInfoDirectBus)

                                                If Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN AndAlso TypeOf Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                                                    'Für den Slavebetrieb die Slaves suchen, sofern nicht alle geöffnet
                                                    'sind bei nächsten Auffrischung des Panels nach neuen Slaves suchen
                                                    Dim etMDStatus As EMultiDeviceErrors = EMultiDeviceErrors.NONE
                                                    ' The TypeOf test in the condition guarantees this
                                                    ' cast succeeds.
                                                    Dim oMDS As Communication.Base.CB.IMultiDeviceControlBox = CType(Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox, Communication.Base.CB.IMultiDeviceControlBox)
                                                    Dim oError As SCommunicationError
                                                    Dim lstSlaveIDs As List(Of Byte()) = New List(Of Byte())
                                                    ' The element count of the returned error is used as
                                                    ' the number of slaves found; a negative value is
                                                    ' treated as a failed search below.
                                                    oError = oMDS.Search4Slaves(lstSlaveIDs, etMDStatus)
                                                    Dim iResult As Integer = oError.AffectedDataBytesOrElements
                                                    ' A non-negative slave count that differs from the
                                                    ' known entry count marks the connection lost, which
                                                    ' sends the next pass through GotoDisconnect and a
                                                    ' full re-detection. For example, 2 slaves found
                                                    ' with 1 known entry gives lost; 2 with 2 goes on to
                                                    ' the XCP search.
                                                    If iResult >= 0 AndAlso iResult <> Me.CommunicationGUIHandler.ConnectedControlboxInfoList.Count Then
                                                        bConnectionLost = True
                                                    Else
                                                        'suchen nach XCPonCAN-Slaves
                                                        Dim ctIndex As Integer = 0
                                                        ' Reaching here means the first search returned a
                                                        ' negative count or matched the known count.
                                                        lstSlaveIDs = New List(Of Byte())
                                                        oError = UnknownXCPOnCANControlbox.Search4Slaves(lstSlaveIDs, Me.CommunicationGUIHandler.CBCommunicationObject.SerialPort, etMDStatus)
                                                        ' ctIndex stays 0, so this branch needs a negative
                                                        ' element count from the XCP search together with
                                                        ' one of the three listed statuses. The status is
                                                        ' then reported as a bus collision and the
                                                        ' connection counts as lost.
                                                        If ctIndex > oError.AffectedDataBytesOrElements AndAlso (etMDStatus = EMultiDeviceErrors.CANErrorBusWarning Or etMDStatus = EMultiDeviceErrors.DirectBusCollision Or etMDStatus = EMultiDeviceErrors.STD_Error) Then
                                                            'Busko an die GUI melden
                                                            Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError(CType(etMDStatus, Global.GarroVik.Communication.IMultiDeviceControlbox.EnumMultiDeviceError))
                                                            bConnectionLost = True
                                                        Else
                                                            ' Otherwise, a negative count from the first search
                                                            ' counts as lost, and a matching count keeps the
                                                            ' connection.
                                                            If iResult < 0 Then
                                                                bConnectionLost = True
                                                            Else
                                                                'Im CANAnalyzer-Modus ein Slave reicht
                                                            End If
                                                        End If
                                                    End If
                                                Else
                                                    'RS232, USB2TTL
                                                End If
                                                'Wenn ein andere (als die verbundenen) Controlboxen mit dem CANAnalyzer-Betrieb gefunden -> Fehler melden
                                                'Alle Slaves finden (mit allen Elementen initialiseren)

                                            Else
                                                ' Branding refused for the list: reported as invalid
                                                ' without marking the connection lost.
                                                bBrandingIsInvalid = True
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                            End If
                                            Exit Select
                                        End If
                                    End If

                                    If Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP Or
                                       Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP Or
                                       Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_1Kb Or
                                       Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_9Kb Then
                                        ' LIN path: same structure as the multi-device PEAKCAN
                                        ' path, with the classification from
                                        ' getLINDeviceClassification but with pause tests inside
                                        ' the loops. A pause there leaves this inner Select with
                                        ' nothing reported for the pass.
                                        If Me.CommunicationGUIHandler.checkCBIsAliveAllConnectedControlboxList(
                                            enCCThreadHandling.NONE,
                                            True,
                                            getLINDeviceClassification,
                                            False) Then
                                            If Me.IsCBCommunicationPaused Then
                                                Exit Select
                                            End If

                                            'Sucht bei MTC1 und MTC3 und MTC4 für den Direktbus
                                            Dim lstControlboxList2 As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)
                                            If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(
                                                enCCThreadHandling.NONE,
                                                lstControlboxList2) Then
                                                Dim oInfoDirectBus As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                                Dim iCount As Integer = 0
                                                For Each CB As clsConnectedControlboxInfo In lstControlboxList2
                                                    If Me.IsCBCommunicationPaused Then
                                                        Exit Select
                                                    End If
                                                    iCount += 1
                                                    oInfoDirectBus.Add(New SConnectedDeviceInfo(CB.IsControlboxAlive,
                                                                                                EDeviceConnectionType.USB_CANAlyzer,
                                                                                                CB,
                                                                                                CB.Controlbox.DeviceType,
                                                                                                CB.CTFirmwareRevision,
                                                                                                CB.CBVersionInfo.ConfigVersion,
                                                                                                CB.CBVersionInfo.FactoryConfigVersion,
                                                                                                CB.CBVersionInfo.AdaptiveConfigVersion,
                                                                                                CB.getConnectedControlboxVersionInfo("", False),
                                                                                                iCount.ToString))
                                                Next
                                                If Me.IsCBCommunicationPaused Then
                                                    Exit Select
                                                End If
                                                If TypeOf Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                                                    Dim lstBootloaderList As New List(Of clsConnectedControlboxInfo)
                                                    ' The bootloader search over LIN uses the current
                                                    ' DeviceClassification.
                                                    Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE,
                                                                                              EBootloaderClasses.XCP_ON_LIN,
                                                                                              True, lstBootloaderList, Me.DeviceClassification)
                                                    'Wenn eine Bootloader-Firmware verwendet wird (ISOTP oder XCPonLIN),
                                                    'dann wird versucht alle weiteren, noch nicht angesteckten, Controlboxen zu erkennen
                                                    Dim iCount2 As Integer = 0
                                                    For Each oBootloaderBL As clsConnectedControlboxInfo In lstBootloaderList
                                                        If Me.IsCBCommunicationPaused Then
                                                            Exit Select
                                                        End If
                                                        If Me.CommunicationGUIHandler.isBootloaderAlive(
                                                            enCCThreadHandling.NONE,
                                                            oBootloaderBL) Then
                                                            iCount2 += 1
                                                            oInfoDirectBus.Add(New SConnectedDeviceInfo(True,
                                                                                                        EDeviceConnectionType.CAN_Bootloader,
                                                                                                        oBootloaderBL,
                                                                                                        oBootloaderBL.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                                        oBootloaderBL.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                                        Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, oBootloaderBL, ""),
                                                                                                        ""))
                                                        End If
                                                    Next
                                                End If


                                                ' Reported before the slave search, so listeners see
                                                ' the list even when that search then marks the
                                                ' connection lost.
                                                Me.updateCommStatusInfo(oInfoDirectBus)

                                                If Me.IsCBCommunicationPaused Then
                                                    Exit Select
                                                End If
                                                If (Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP Or
                                                    Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP Or
                                                    Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_1Kb Or
                                                    Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_9Kb) AndAlso
                                                    TypeOf Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox Is Communication.Base.CB.IMultiDeviceControlBox Then
                                                    'Für den Slavebetrieb die Slaves suchen, sofern nicht alle geöffnet
                                                    'sind bei nächsten Auffrischung des Panels nach neuen Slaves suchen
                                                    Dim etMDStatus As EMultiDeviceErrors = EMultiDeviceErrors.NONE
                                                    Dim oMDS As Communication.Base.CB.IMultiDeviceControlBox = CType(Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox, Communication.Base.CB.IMultiDeviceControlBox)
                                                    Dim oError As SCommunicationError
                                                    Dim lstSlaveIDs As List(Of Byte()) = New List(Of Byte())
                                                    oError = oMDS.Search4Slaves(lstSlaveIDs, etMDStatus)
                                                    Dim iResult As Integer = oError.AffectedDataBytesOrElements
                                                    ' Same count comparison as in the PEAKCAN path. Here
                                                    ' the follow-up XCP search over LIN treats only the
                                                    ' LIN bus warning and the standard error status as a
                                                    ' collision.
                                                    If iResult >= 0 AndAlso iResult <> Me.CommunicationGUIHandler.ConnectedControlboxInfoList.Count Then
                                                        bConnectionLost = True
                                                    Else
                                                        'suchen nach XCPonLIN-Slaves
                                                        Dim ctIndex As Integer = 0
                                                        lstSlaveIDs = New List(Of Byte())
                                                        oError = UnknownXCPOnLINControlbox.Search4Slaves(lstSlaveIDs,
                                                                                                         Me.CommunicationGUIHandler.CBCommunicationObject.SerialPort,
                                                                                                         etMDStatus,
                                                                                                         False)
                                                        If ctIndex > oError.AffectedDataBytesOrElements AndAlso (etMDStatus = EMultiDeviceErrors.LINErrorBusWarning Or etMDStatus = EMultiDeviceErrors.STD_Error) Then
                                                            'Busko an die GUI melden
                                                            Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError(CType(etMDStatus, Global.GarroVik.Communication.IMultiDeviceControlbox.EnumMultiDeviceError))
                                                            bConnectionLost = True
                                                        Else
                                                            If iResult < 0 Then
                                                                bConnectionLost = True
                                                            Else
                                                                'Im CANAnalyzer-Modus ein Slave reicht
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                'Wenn ein andere (als die verbundenen) Controlboxen mit dem CANAnalyzer-Betrieb gefunden -> Fehler melden
                                                'Alle Slaves finden (mit allen Elementen initialiseren)

                                            Else
                                                bBrandingIsInvalid = True
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                            End If
                                            Exit Select
                                        End If
                                    End If

                                    ' USB_TTL2 without a multi-device system. After the alive and
                                    ' branding checks, the dongle state decides the report, and a
                                    ' change in dongle presence forces re-detection through
                                    ' GotoDisconnect. A failed test here falls through to the lost
                                    ' branch.
                                    If Not Me.CommunicationGUIHandler.IsMultiDeviceSystemConnected And Me.CommunicationGUIHandler.PortType = EPortType.USB_TTL2 AndAlso Me.CommunicationGUIHandler.checkCBIsAlive(
                                        enCCThreadHandling.NONE, EDeviceClasses.ISO_TP Or EDeviceClasses.USB_TTL2) Then

                                        If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBranding(enCCThreadHandling.NONE) Then
                                            If Not Me.IsCBCommunicationPaused Then
                                                ' True when the dongle answers but its data is not
                                                ' valid, so the data image must be read again below
                                                ' before reporting.
                                                Dim bDongleDataReadMustBeTransmitted As Boolean = False
                                                'Es gibt einen Fall, dass eine angeschlossene Controlbox nicht erkannt wird,
                                                'was dann der Fall ist, wenn bei Verbindung ein Hard-Reset (siehe OpenCOMPortUSB2TTL2)
                                                'der Controlbox erfolgt ist. 
                                                'Das korrigiert sich dann beim Lesen des Dongle Datenbilds (readDongleBytes)
                                                If Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsDongleConnected Then
                                                    ' A dongle seen before is checked first with True
                                                    ' and, if that fails, once more with False.
                                                    ' Re-detection is forced only when both fail.
                                                    If Me.CommunicationGUIHandler.checkIsDongleConnected(enCCThreadHandling.NONE, True) Then
                                                        If Me.IsCBCommunicationPaused Then
                                                            Exit Select
                                                        End If
                                                        bDongleDataReadMustBeTransmitted = Not Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid
                                                        If Not bDongleDataReadMustBeTransmitted Then
                                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                             EDeviceConnectionType.USB_Dongle,
                                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                             ""))
                                                        End If
                                                    Else
                                                        ' Second attempt with False before giving up on the
                                                        ' dongle.
                                                        If Me.CommunicationGUIHandler.checkIsDongleConnected(enCCThreadHandling.NONE, False) Then
                                                            If Me.IsCBCommunicationPaused Then
                                                                Exit Select
                                                            End If
                                                            bDongleDataReadMustBeTransmitted = Not Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid
                                                            If Not bDongleDataReadMustBeTransmitted Then
                                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                                 EDeviceConnectionType.USB_Dongle,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                                 ""))
                                                            End If
                                                        Else
                                                            If Me.IsCBCommunicationPaused Then
                                                                Exit Select
                                                            End If
                                                            ' Dongle gone: the state goes to GotoDisconnect
                                                            ' directly while bConnectionLost stays False, so the
                                                            ' final block does not report a second time.
                                                            Me.setCBConnectionState(enConnectionState.GotoDisconnect)
                                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                                                        End If
                                                    End If
                                                    If bDongleDataReadMustBeTransmitted Then
                                                        ' The result handling matches the one in the
                                                        ' Disconnected branch, except that COMPortInUse also
                                                        ' counts as still connected. Any other error reports
                                                        ' "not connected" without changing the state.
                                                        Dim etError As enCommunicationErrors = Me.CommunicationGUIHandler.readDongleDataImage(enCCThreadHandling.NONE)
                                                        If etError = enCommunicationErrors.OK Then
                                                            If Not Me.IsCBCommunicationPaused Then
                                                                If Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.IsValid Then
                                                                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                                     EDeviceConnectionType.USB_Dongle,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                                     ""))

                                                                Else
                                                                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                                     EDeviceConnectionType.USB_Dongle,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                                     ""))
                                                                End If
                                                            End If
                                                        ElseIf etError = enCommunicationErrors.COMPortNotRecognized Or
                                                               etError = enCommunicationErrors.COMPortAccessDenied Or
                                                               etError = enCommunicationErrors.COMPortInUse Then
                                                            If Not Me.IsCBCommunicationPaused Then
                                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                                 EDeviceConnectionType.USB_Dongle,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.DeviceType,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.ConnectedDongle.ConfigVersion,
                                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDongleVersionInfo(""),
                                                                                                                 ""))
                                                            End If
                                                        Else
                                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                                                        End If
                                                    End If
                                                Else
                                                    ' No dongle was known but one answers now, so the
                                                    ' device is re-detected from scratch, where the
                                                    ' USB_TTL2 detection sets the USB_Dongle type.
                                                    If Me.CommunicationGUIHandler.checkIsDongleConnected(enCCThreadHandling.NONE, True) Then
                                                        'Wieder das Science Modul angesteckt
                                                        Me.setCBConnectionState(enConnectionState.GotoDisconnect)
                                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                                                    Else
                                                        'Nur Neuladen des Initscripts, die CB determiniert sich nach einer Pause selbst
                                                        Dim bDongleConnected As Boolean = Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsControlboxAlive
                                                        ' Otherwise the controlbox is re-reported as
                                                        ' USB_CANAlyzer, with its own alive flag as the
                                                        ' connected value.
                                                        Me.updateCommStatusInfo(New SConnectedDeviceInfo(bDongleConnected,
                                                                                                         EDeviceConnectionType.USB_CANAlyzer,
                                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                                         Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedControlboxVersionInfo("", False),
                                                                                                         ""))
                                                    End If
                                                End If

                                            End If
                                        Else
                                            ' Branding refused: an invalid branding is reported
                                            ' and the connection stays in Check4Alive.
                                            bBrandingIsInvalid = True
                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                        End If
                                    Else
                                        ' Reached when no port test above matched or the USB_TTL2
                                        ' alive check failed.
                                        bConnectionLost = True
                                    End If
                                End If

                            ' A bootloader was found last time. The branch depends on the port
                            ' type and on whether the first entry's bootloader is initialised and
                            ' supports multiple devices. The two multi-device branches first look
                            ' for slaves running application firmware; otherwise the bootloader
                            ' itself is re-checked.
                            Case EDeviceConnectionType.CAN_Bootloader
                                ' And is not short-circuit, so the first entry's bootloader fields
                                ' are read whatever the port type. The AndAlso in brackets keeps
                                ' Bootloader from being read when it is not initialised.
                                If Me.CommunicationGUIHandler.PortType = EPortType.PEAKCAN And
                                    (Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsBootloaderInitialized AndAlso
                                    Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport) Then
                                    Dim lstSlaveIDs As List(Of Byte()) = New List(Of Byte())
                                    Dim oError As SCommunicationError
                                    Dim iResult As Integer
                                    Dim eMDStatus As EMultiDeviceErrors = Nothing
                                    ' Searches the serial port for XCP-on-CAN slaves; the element
                                    ' count decides whether the application or the bootloader is
                                    ' checked next.
                                    oError = UnknownXCPOnCANControlbox.Search4Slaves(lstSlaveIDs, Me.CommunicationGUIHandler.CBCommunicationObject.SerialPort, eMDStatus)
                                    iResult = oError.AffectedDataBytesOrElements
                                    ' Cleared here so a value from an earlier pass does not
                                    ' produce an invalid-branding report below.
                                    bBrandingIsInvalid = False
                                    'Für den Slavebetrieb die Slaves suchen
                                    If iResult > 0 Then
                                        'Slave-Application
                                        If Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, EDeviceClasses.XCP_ON_CAN) Then
                                            ' Slaves answered and the application opened. With an
                                            ' approved, non-empty list, the device type switches
                                            ' to USB_CANAlyzer, so the next pass re-checks it as
                                            ' application firmware.
                                            Dim lstControlboxList2 As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)
                                            If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(enCCThreadHandling.NONE, lstControlboxList2) Then
                                                Dim oInfoDirectBus As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                                Dim iCount As Integer = 0
                                                For Each CB As clsConnectedControlboxInfo In lstControlboxList2
                                                    iCount = iCount + 1
                                                    oInfoDirectBus.Add(New SConnectedDeviceInfo(CB.IsControlboxAlive,
                                                                                                EDeviceConnectionType.USB_CANAlyzer,
                                                                                                CB,
                                                                                                CB.Controlbox.DeviceType,
                                                                                                CB.CTFirmwareRevision,
                                                                                                CB.CBVersionInfo.ConfigVersion,
                                                                                                CB.CBVersionInfo.FactoryConfigVersion,
                                                                                                CB.CBVersionInfo.AdaptiveConfigVersion,
                                                                                                CB.getConnectedControlboxVersionInfo("", False),
                                                                                                iCount.ToString))
                                                Next
                                                'Nur dann die Verbindung erkennen, wenn die Firmware zu der Hardware passt
                                                If lstControlboxList2.Count > 0 Then
                                                    eConnectedDeviceType = EDeviceConnectionType.USB_CANAlyzer
                                                    Me.setCBConnectionState(enConnectionState.Check4Alive)
                                                    Me.updateCommStatusInfo(oInfoDirectBus)
                                                Else
                                                    ' An empty or refused list resets iResult to 0, so
                                                    ' the bootloader re-check below runs and reports the
                                                    ' remembered invalid branding if that also fails. If
                                                    ' the application open itself fails, iResult stays
                                                    ' positive, the re-check is skipped and the
                                                    ' connection counts as lost.
                                                    iResult = 0
                                                    bBrandingIsInvalid = True
                                                End If
                                            Else
                                                iResult = 0
                                                bBrandingIsInvalid = True
                                            End If
                                        End If
                                    Else
                                        ' No slaves or a negative count: fall through to the
                                        ' bootloader re-check.
                                        iResult = 0
                                    End If
                                    ' Keine Slaves vorhanden, so testen ob der Master noch in der Bootloader-Firmware ist
                                    If iResult = 0 AndAlso Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.XCP_ON_CAN, EDeviceClassifications.LIN_SP_MP_HP) Then
                                        ' Master still in the bootloader: every known entry is
                                        ' reported as a bootloader and the state stays
                                        ' Check4Alive.
                                        If Not Me.IsCBCommunicationPaused Then
                                            Dim oInfoDirectBus As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                            Dim iCount As Integer = 0
                                            For Each CB As clsConnectedControlboxInfo In Me.CommunicationGUIHandler.ConnectedControlboxInfoList
                                                iCount = iCount + 1
                                                oInfoDirectBus.Add(New SConnectedDeviceInfo(True,
                                                                                            EDeviceConnectionType.CAN_Bootloader,
                                                                                            CB,
                                                                                            CB.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                            CB.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                            Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, CB, ""),
                                                                                            ""))
                                            Next
                                            Me.updateCommStatusInfo(oInfoDirectBus)
                                        End If
                                    Else
                                        ' Neither slaves nor a bootloader answered. An earlier
                                        ' branding failure is reported as invalid before the
                                        ' connection is dropped.
                                        If bBrandingIsInvalid Then
                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                        End If
                                        bConnectionLost = True
                                    End If
                                ElseIf ((Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP OrElse Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP) Or
                                        Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_1Kb Or
                                        Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_DP_9Kb) And
                                       (Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsBootloaderInitialized AndAlso
                                        Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport) Then
                                    'Hier wird auf XCP-on-Lin-Bootloader mit mehr als einem Communicaiton
                                    ' Communication unterstützt
                                    Dim bCheckSlaveInBootloader As Boolean = False
                                    ' LIN multi-device bootloader: same idea as the PEAKCAN
                                    ' branch, with the slave search over LIN. Only a
                                    ' classification containing the LIN_SP flag looks at slave
                                    ' applications; all others go straight to the bootloader
                                    ' re-check.
                                    Dim etMDErrors As EMultiDeviceErrors = EMultiDeviceErrors.NONE
                                    Dim lstSlaveIDs As List(Of Byte()) = New List(Of Byte())
                                    Dim oError As SCommunicationError
                                    Dim iResult As Integer
                                    oError = UnknownXCPOnLINControlbox.Search4Slaves(lstSlaveIDs, Me.CommunicationGUIHandler.CBCommunicationObject.SerialPort, etMDErrors, bCheckSlaveInBootloader)
                                    iResult = oError.AffectedDataBytesOrElements
                                    ' Cleared for the same reason as in the PEAKCAN branch.
                                    bBrandingIsInvalid = False

                                    ' Bit test on the classification; the MP and HP branches below
                                    ' only set iResult to 0.
                                    If (Me.DeviceClassification And EDeviceClassifications.LIN_SP) = EDeviceClassifications.LIN_SP Then
                                        'LIN Slave-Application
                                        If iResult > 0 Then
                                            ' Positive slave count: open the application with the
                                            ' combined LIN class and continue as in the PEAKCAN
                                            ' branch.
                                            If Me.CommunicationGUIHandler.initControlboxOpenPort(enCCThreadHandling.NONE, EDeviceClasses.LIN_SP_MP_HP) Then
                                                Dim lstControlboxList2 As List(Of clsConnectedControlboxInfo) = New List(Of clsConnectedControlboxInfo)
                                                If Me.CommunicationGUIHandler.isCBCommunicationAllowedOfBrandingAllConnectedControlboxList(enCCThreadHandling.NONE, lstControlboxList2) Then
                                                    Dim oInfoDirectBus As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                                    Dim iCount As Integer = 0
                                                    For Each CB As clsConnectedControlboxInfo In lstControlboxList2
                                                        iCount = iCount + 1
                                                        oInfoDirectBus.Add(New SConnectedDeviceInfo(CB.IsControlboxAlive,
                                                                                                    EDeviceConnectionType.USB_CANAlyzer,
                                                                                                    CB,
                                                                                                    CB.Controlbox.DeviceType,
                                                                                                    CB.CTFirmwareRevision,
                                                                                                    CB.CBVersionInfo.ConfigVersion,
                                                                                                    CB.CBVersionInfo.FactoryConfigVersion,
                                                                                                    CB.CBVersionInfo.AdaptiveConfigVersion,
                                                                                                    CB.getConnectedControlboxVersionInfo("", False),
                                                                                                    iCount.ToString))
                                                    Next
                                                    'Nur dann die Verbindung erkennen, wenn die Firmware zu der Hardware passt
                                                    If lstControlboxList2.Count > 0 Then
                                                        eConnectedDeviceType = EDeviceConnectionType.USB_CANAlyzer
                                                        Me.setCBConnectionState(enConnectionState.Check4Alive)
                                                        Me.updateCommStatusInfo(oInfoDirectBus)
                                                    Else
                                                        iResult = 0
                                                        bBrandingIsInvalid = True
                                                    End If
                                                Else
                                                    iResult = 0
                                                    bBrandingIsInvalid = True
                                                End If
                                            End If
                                        ElseIf etMDErrors = EMultiDeviceErrors.LINErrorBusWarning Or etMDErrors = EMultiDeviceErrors.STD_Error Then
                                            'Busko an die GUI melden
                                            Me.CommHigh.SessionData.updateGUIDisplayUpdate_BusCollisionError(CType(etMDErrors, Global.GarroVik.Communication.IMultiDeviceControlbox.EnumMultiDeviceError))
                                            ' A bus warning or standard error from a search with
                                            ' no positive count is reported as a bus collision and
                                            ' marks the connection lost. Because bConnectionLost
                                            ' is already set, the pass ends in GotoDisconnect even
                                            ' if the bootloader re-check below succeeds and
                                            ' reports.
                                            bConnectionLost = True
                                        Else
                                            iResult = 0
                                        End If

                                    ElseIf (Me.DeviceClassification And EDeviceClassifications.LIN_MP) = EDeviceClassifications.LIN_MP Then
                                        ' LIN_MP, LIN_HP and any other classification skip the
                                        ' slave check and go straight to the bootloader re-check.
                                        iResult = 0
                                    ElseIf (Me.DeviceClassification And EDeviceClassifications.LIN_HP) = EDeviceClassifications.LIN_HP Then
                                        iResult = 0
                                    Else
                                        iResult = 0
                                    End If

                                    ' Keine Slaves vorhanden, so testen ob der Master noch in der Bootloader-Firmware ist
                                    If iResult = 0 AndAlso Me.CommunicationGUIHandler.initBootloader(enCCThreadHandling.NONE, EBootloaderClasses.XCP_ON_LIN, Me.DeviceClassification) Then
                                        ' Same bootloader re-check and report as in the PEAKCAN
                                        ' branch, using the current DeviceClassification.
                                        If Not Me.IsCBCommunicationPaused Then
                                            Dim oInfoDirectBus As List(Of SConnectedDeviceInfo) = New List(Of SConnectedDeviceInfo)
                                            Dim iCount As Integer = 0
                                            For Each CB As clsConnectedControlboxInfo In Me.CommunicationGUIHandler.ConnectedControlboxInfoList
                                                iCount = iCount + 1
                                                oInfoDirectBus.Add(New SConnectedDeviceInfo(True,
                                                                                            EDeviceConnectionType.CAN_Bootloader,
                                                                                            CB,
                                                                                            CB.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                            CB.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                            Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, CB, ""),
                                                                                            ""))
                                            Next
                                            Me.updateCommStatusInfo(oInfoDirectBus)
                                        End If
                                    Else
                                        If bBrandingIsInvalid Then
                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, "") With {.InvalidBranding = True})
                                        End If
                                        bConnectionLost = True
                                    End If

                                Else
                                    ' Single-device bootloader on LINCAN_SP: an answer keeps the
                                    ' connection, silence marks it lost. With multi-device
                                    ' support, this falls through to the test below.
                                    If Me.CommunicationGUIHandler.PortType = EPortType.LINCAN_SP AndAlso
                                       Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsBootloaderInitialized Then
                                        If Not Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport Then
                                            If Me.CommunicationGUIHandler.isBootloaderAlive(enCCThreadHandling.NONE) Then
                                                If Me.IsCBCommunicationPaused Then
                                                    Exit Select
                                                End If
                                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                                 EDeviceConnectionType.CAN_Bootloader,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                                 Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                                 Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, ""),
                                                                                                 ""))
                                                Exit Select
                                            End If
                                            bConnectionLost = True
                                            Exit Select
                                        End If
                                    End If
                                    ' AndAlso binds tighter than OrElse, so this reads as
                                    ' USB_TTL2, or any port whose first entry has an initialised
                                    ' bootloader without multi-device support. Anything else, such
                                    ' as a PEAKCAN bootloader that is not initialised, counts as
                                    ' lost.
                                    If Me.CommunicationGUIHandler.PortType = EPortType.USB_TTL2 OrElse
                                       Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.IsBootloaderInitialized AndAlso
                                       Not Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.MultiDeviceSupport Then
                                        ' An answer re-reports the first entry's bootloader; no
                                        ' answer marks the connection lost.
                                        If Me.CommunicationGUIHandler.isBootloaderAlive(enCCThreadHandling.NONE) Then
                                            If Me.IsCBCommunicationPaused Then
                                                Exit Select
                                            End If
                                            Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                             EDeviceConnectionType.CAN_Bootloader,
                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.BootloaderType,
                                                                                             Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Bootloader.BootloaderVersionInfo.SWVersion,
                                                                                             Me.CommunicationGUIHandler.getBootloaderVersionInfo(enCCThreadHandling.NONE, ""),
                                                                                             ""))
                                        Else
                                            bConnectionLost = True
                                        End If
                                    Else
                                        bConnectionLost = True
                                    End If
                                End If
                            ' TCP_ON_IP is set only by the last-resort detection. An answer
                            ' re-reports the device; otherwise the connection counts as lost.
                            Case EDeviceConnectionType.TCP_ON_IP
                                If Me.CommunicationGUIHandler.checkCBIsAlive(
                                    enCCThreadHandling.NONE,
                                    False, EDeviceClasses.TCP_ON_IP) Then
                                    If Me.IsCBCommunicationPaused Then
                                        Exit Select
                                    End If
                                    Me.updateCommStatusInfo(New SConnectedDeviceInfo(True,
                                                                                     EDeviceConnectionType.TCP_ON_IP,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CTFirmwareRevision,
                                                                                     Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.CBVersionInfo.ConfigVersion,
                                                                                     Me.CommunicationGUIHandler.getConnectedControlboxVersionInfo("", False),
                                                                                     ""))
                                Else
                                    bConnectionLost = True
                                End If
                            ' No device type, for example after a branding failure on USB_TTL2,
                            ' counts as lost, so the machine returns through GotoDisconnect.
                            Case EDeviceConnectionType.NONE
                                bConnectionLost = True
                            Case Else
                                bConnectionLost = True
                        End Select
                        If bConnectionLost Then
                            ' Refused in deep sleep, where the state stays Check4Alive.
                            Me.setCBConnectionState(enConnectionState.GotoDisconnect)
                            ' The report is skipped while paused. resume_CBCommunication stores
                            ' its own state over this GotoDisconnect, so with its default
                            ' Check4Alive the next pass re-checks instead of re-detecting.
                            If Not Me.IsCBCommunicationPaused Then
                                'Verlieren der Verbindung während bereit
                                Me.updateCommStatusInfo(New SConnectedDeviceInfo(False, EDeviceConnectionType.NONE, ""))
                            End If
                        End If
                    End If
                ' A state other than the three handled ones does no device work; the pass only
                ' sleeps.
                Case Else
                    Me.IsCBCheckThreadCommunicationActive = False
            End Select
            ' Lowered after every pass, including passes left early by Exit Select, so the wait in
            ' pause_CBCommunication ends.
            Me.IsCBCheckThreadCommunicationActive = False


            ' Pads the pass to C_CBCONNECTIONTHREAD_SLEEP: a 150 ms pass sleeps 450 ms, and a 900
            ' ms pass sleeps 0. IIf evaluates both branches before choosing, and CInt narrows the
            ' Long result, which is at most 600.
            Dim lElapsedMilliseconds As Long = oSW.ElapsedMilliseconds
            System.Threading.Thread.Sleep(CInt(IIf(C_CBCONNECTIONTHREAD_SLEEP - lElapsedMilliseconds < 0,
                                                   0,
                                                   C_CBCONNECTIONTHREAD_SLEEP - lElapsedMilliseconds)))
        End While
        ' Reached once the exit flag is seen; stopCBCheckThread also resets this flag in its
        ' Finally block.
        bCBThreadStarted = False
    End Sub

    ''' <summary>
    ''' States of ContinuousCBCallbackThread, cycled in the order listed: reset the device record,
    ''' search for a device, run the callback and wait for its finished signal, reopen the port,
    ''' then wait until the device disappears or changes and start over.
    ''' </summary>
    Private Enum EnumContinuousCBCallbackState
        WaitingForConnectionInit
        WaitingForConnectionLoop
        InvokeCallbackDelegate
        WaitingForDisconnectInit
        WaitingForDisconnectLoop
    End Enum
    ''' <summary>
    ''' Reference to the callback thread. stopContinuousCBCallbackThread keeps it,
    ''' abortContinuousCBCallbackThread clears it, and IsContinuousCBCallbackThreadRunning tests it.
    ''' </summary>
    Private Property ContinuousCBCallbackThreadThread As Thread
    ''' <summary>
    ''' True from Start until the loop ends normally.
    ''' </summary>
    Private Property ContinuousCBThreadAktiv As Boolean = False
    ''' <summary>
    ''' Set when the callback is invoked; together with the next flag it forms the handshake that
    ''' InvokeCallbackDelegate waits on.
    ''' </summary>
    Private Property ContinuousCBCallbackWorkingFlag As Boolean = False
    ''' <summary>
    ''' Set only through the delegate returned by startContinuousCBCallbackThread. When both flags
    ''' are True, the thread moves on to waiting for a disconnect.
    ''' </summary>
    Private Property ContinuousCBCallbackWorkingFinishedFlag As Boolean = False
    ''' <summary>
    ''' Tested at the top of each pass of the callback thread; the thread also sets it itself when
    ''' no callback method is stored.
    ''' </summary>
    Public Property ExitContinuousCBCallbackThread As Boolean
    ''' <summary>
    ''' Callback run once per detected device; replaced on each startContinuousCBCallbackThread
    ''' call.
    ''' </summary>
    Public Property ContinuousCBCallbackMethod As delegateContinuousCBCallbackDelegate
    ''' <summary>
    ''' The delegate the caller must invoke when its callback work is done; until then the thread
    ''' stays in InvokeCallbackDelegate.
    ''' </summary>
    Public Property ContinuousCBCallbackFinishedDelegate As delegateContinuousCBCallbackDelegate

    ''' <summary>
    ''' Target of that delegate. It only raises the finished flag, and the thread notices it on its
    ''' next pass.
    ''' </summary>
    Private Sub setContinuousCBCallbackFinished()
        ContinuousCBCallbackWorkingFinishedFlag = True
    End Sub
    ''' <summary>
    ''' Starts the callback mode and returns the delegate that the callback must invoke when it is
    ''' done.
    ''' </summary>
    Public Function startContinuousCBCallbackThread(ByVal oContinuousCBCallback As delegateContinuousCBCallbackDelegate) As delegateContinuousCBCallbackDelegate
        ' The polling worker is stopped before the callback thread starts.
        Me.stopCBCheckThread()
        Me.ContinuousCBCallbackMethod = oContinuousCBCallback
        ' True keeps this stop from restarting the polling worker that was just stopped. The call
        ' waits for any previous callback thread to leave its loop.
        Me.stopContinuousCBCallbackThread(True)
        ContinuousCBCallbackThreadThread = New Thread(New ThreadStart(AddressOf ContinuousCBCallbackThread))
        ContinuousCBCallbackThreadThread.Name = "ContinuousCBCallbackThread"
        ContinuousCBCallbackThreadThread.IsBackground = True
        ' Must come after the stop call above, which sets it True; otherwise the new thread would
        ' leave its loop at once.
        Me.ExitContinuousCBCallbackThread = False
        ContinuousCBCallbackThreadThread.Start()
        ' Set after Start and cleared by the thread when its loop ends.
        ContinuousCBThreadAktiv = True
        ' A new finished delegate is made for each start and returned; the caller's callback must
        ' invoke it before the thread continues.
        ContinuousCBCallbackFinishedDelegate = (New delegateContinuousCBCallbackDelegate(AddressOf setContinuousCBCallbackFinished))
        Return ContinuousCBCallbackFinishedDelegate
    End Function

    Public Sub stopContinuousCBCallbackThread(Optional ByVal bDontStartCBCheckThread As Boolean = False)
        ' Raises the exit flag and polls every 200 ms until the thread is no longer alive. The
        ' callback runs synchronously on that thread, so this also waits for a callback in
        ' progress to return. The thread reference is kept, and polling restarts unless
        ' bDontStartCBCheckThread is True.
        Me.ExitContinuousCBCallbackThread = True
        Try
            While Not ContinuousCBCallbackThreadThread?.ThreadState = System.Threading.ThreadState.Stopped AndAlso ContinuousCBCallbackThreadThread?.IsAlive
                clsTools.waitMS(200)
            End While
        Catch e As Exception

        End Try
        If bDontStartCBCheckThread = False Then
            Me.startCBCheckThread()
        End If
    End Sub

    Public Sub abortContinuousCBCallbackThread(Optional ByVal bDontStartCBCheckThread As Boolean = False)
        Try
            ' Does not wait. The reference is cleared in Finally whether or not Abort throws, and
            ' polling restarts unless told not to.
            ContinuousCBCallbackThreadThread?.Abort()
        Catch tae As ThreadAbortException
        Catch e As Exception
        Finally
            ContinuousCBCallbackThreadThread = Nothing
        End Try
        If bDontStartCBCheckThread = False Then
            Me.startCBCheckThread()
        End If
    End Sub

    Public ReadOnly Property IsContinuousCBCallbackThreadRunning As Boolean
        Get
            ' Reads as running only while a thread exists and is alive. Without a thread, or once
            ' it has stopped or was aborted, it reads as not running.
            If ContinuousCBCallbackThreadThread Is Nothing OrElse Not ContinuousCBCallbackThreadThread.IsAlive Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Zyklisches Prüfen, ob die Controlbox am COMPort weiterhin erreichbar ist
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ContinuousCBCallbackThread()
        ' Record where the device was found: by the bootloader port lookup or by the XCP
        ' application lookup. They are declared without an initial value and so start False.
        Dim bFoundInBootloader As Boolean
        Dim bFoundInApplication As Boolean
        Dim sComPort As String = ""
        ' Identity of the device seen at the last connection (mode, firmware revision, production
        ' data); the disconnect wait compares against it when change checking is on.
        Dim slastConnectedDeviceInfo As clsConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Unknown, New Version(0, 0, 0), "")
        ' Flash image revision read once when the thread starts; later changes to the image take
        ' effect only after the thread is restarted.
        Dim verTargetIDFirmwareRevision As System.Version = Me.CommunicationGUIHandler.getFlashImageFWRev()
        ' Each thread start begins by looking for a connection.
        Dim etContinuousCBCallbackState As EnumContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
        ' Each pass handles one state and then sleeps at least 1 ms at the bottom.
        While Not ExitContinuousCBCallbackThread
            Select Case etContinuousCBCallbackState
                Case EnumContinuousCBCallbackState.WaitingForConnectionInit
                    ' Resets the record to unknown mode with revision 0.0.0, so nothing from the
                    ' previous device is compared against the next one.
                    slastConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Unknown, New Version(0, 0, 0), "")
                    etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionLoop
                Case EnumContinuousCBCallbackState.WaitingForConnectionLoop
                    ' Revision handed to the port lookups below and stored in the device record.
                    Dim verIDFirmwareRevision As New Version

                    ' Cleared every round, so a port found in an earlier round is not reused.
                    sComPort = ""
                    If Me.CommunicationGUIHandler.SwitchingCOMPort Then
                        ' While the handler is switching ports, nothing is probed; the state stays
                        ' WaitingForConnectionLoop and is retried after 300 ms.
                        System.Threading.Thread.Sleep(300)
                    Else
                        If Not Me.CommunicationGUIHandler.DontOpenCOMPort Then
                            ' The bootloader lookup runs first, and the application lookup runs
                            ' only if it found nothing. A non-empty port string marks the device
                            ' as found.
                            sComPort = Me.CommunicationGUIHandler.getComPortOfConnectedControlboxBootloader(verIDFirmwareRevision, Me.CommunicationGUIHandler.COMPort)
                        End If
                        If sComPort <> "" Then
                            bFoundInBootloader = True
                        End If
                        If sComPort = "" Then
                            If Not Me.CommunicationGUIHandler.DontOpenCOMPort Then
                                sComPort = Me.CommunicationGUIHandler.getComPortOfConnectedControlboxXCP(verIDFirmwareRevision, Me.CommunicationGUIHandler.COMPort)
                            End If
                            If sComPort <> "" Then
                                bFoundInApplication = True
                            End If
                        End If
                        ' The port is reopened after the lookups and before any reads of version
                        ' or production data below.
                        If Not Me.CommunicationGUIHandler.DontOpenCOMPort AndAlso Not Me.CommunicationGUIHandler.IsCOMPortOpen Then
                            Me.CommunicationGUIHandler.openCOMPort(False)
                        End If
                        If sComPort <> "" Then
                            ' In change-check mode, the device's identity is recorded before the
                            ' callback runs. A device found in the bootloader is also probed for
                            ' application firmware, and application firmware wins: the record then
                            ' gets mode Firmware and, if enabled, production data. Otherwise it
                            ' gets mode Bootloader without production data.
                            If clsConnectionCheckThread.CheckControlboxChangedContinuousMode Then
                                Dim sControlboxProductionData As String = ""
                                If bFoundInBootloader Then
                                    ' Probed again for application firmware even though the device
                                    ' was found in the bootloader.
                                    bFoundInApplication = Me.CommunicationGUIHandler.getComPortOfConnectedControlboxXCP(verIDFirmwareRevision, Me.CommunicationGUIHandler.COMPort) <> ""
                                End If
                                If bFoundInApplication Then
                                    If clsConnectionCheckThread.CheckControlboxChangedContinuousModeProductionData Then
                                        ' Production data is read only for application firmware,
                                        ' and only when that flag is on.
                                        Me.CommunicationGUIHandler.readProductionData(enCCThreadHandling.NONE, sControlboxProductionData)
                                    End If
                                    slastConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Firmware, verIDFirmwareRevision, sControlboxProductionData)
                                ElseIf bFoundInBootloader Then
                                    slastConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Bootloader, verIDFirmwareRevision, "")
                                End If
                            End If
                            ' Clearing both flags arms the handshake, so the next pass invokes the
                            ' callback.
                            etContinuousCBCallbackState = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                            Me.ContinuousCBCallbackWorkingFlag = False
                            Me.ContinuousCBCallbackWorkingFinishedFlag = False
                        Else
                            ' No port lookup succeeded, so the handler is asked to initialise a
                            ' controlbox directly. The three listed device types are treated as
                            ' found, with verIDFirmwareRevision as the recorded revision; any
                            ' other type keeps searching.
                            Me.CommunicationGUIHandler.initControlbox(enCCThreadHandling.NONE, EDeviceClasses.IDPROBE_USBCAN Or EDeviceClasses.ISO_TP)
                            Select Case Me.CommunicationGUIHandler.FirstConnectedControlboxInfo.getConnectedDeviceType(False)
                                Case EDevice.IDPROBE
                                    slastConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Firmware, verIDFirmwareRevision, "")
                                    etContinuousCBCallbackState = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                                    Me.ContinuousCBCallbackWorkingFlag = False
                                    Me.ContinuousCBCallbackWorkingFinishedFlag = False
                                Case EDevice.ScienceMode
                                    slastConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Firmware, verIDFirmwareRevision, "")
                                    etContinuousCBCallbackState = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                                    Me.ContinuousCBCallbackWorkingFlag = False
                                    Me.ContinuousCBCallbackWorkingFinishedFlag = False
                                Case EDevice.Central
                                    slastConnectedDeviceInfo = New clsConnectedDeviceInfo(EDeviceOperatingMode.Firmware, verIDFirmwareRevision, "")
                                    etContinuousCBCallbackState = EnumContinuousCBCallbackState.InvokeCallbackDelegate
                                    Me.ContinuousCBCallbackWorkingFlag = False
                                    Me.ContinuousCBCallbackWorkingFinishedFlag = False
                                Case Else

                            End Select

                        End If
                        ' 100 ms between search rounds.
                        System.Threading.Thread.Sleep(100)
                    End If
                Case EnumContinuousCBCallbackState.InvokeCallbackDelegate
                    ' Neither flag set: mark the callback as working and run it synchronously on
                    ' this thread, so the loop is blocked until it returns. If no callback is
                    ' stored, the thread ends.
                    If Not Me.ContinuousCBCallbackWorkingFlag And Not Me.ContinuousCBCallbackWorkingFinishedFlag Then
                        If Not Me.ContinuousCBCallbackMethod Is Nothing Then
                            Me.ContinuousCBCallbackWorkingFlag = True
                            Me.ContinuousCBCallbackWorkingFinishedFlag = False
                            Me.ContinuousCBCallbackMethod.Invoke()
                        Else
                            ' With no callback there is nothing to wait for, so the thread ends at
                            ' the top of the next pass.
                            Me.ExitContinuousCBCallbackThread = True
                        End If
                    ElseIf Me.ContinuousCBCallbackWorkingFlag And Me.ContinuousCBCallbackWorkingFinishedFlag Then
                        ' The callback ran and signalled finished: move on to the disconnect wait.
                        etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForDisconnectInit
                    Else
                        ' Any other flag combination is checked again after 300 ms. For example, a
                        ' callback that returns without calling the finished delegate leaves the
                        ' thread here until the caller invokes it.
                        System.Threading.Thread.Sleep(300)
                    End If
                Case EnumContinuousCBCallbackState.WaitingForDisconnectInit
                    ' The port is reopened after the callback, and a negative result from
                    ' openCOMPort restarts the search. With port opening disabled there is no
                    ' disconnect wait: the search starts again at once, so the same device can
                    ' trigger the callback again.
                    If Not Me.CommunicationGUIHandler.DontOpenCOMPort Then
                        If Me.CommunicationGUIHandler.openCOMPort(False) < 0 Then
                            etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
                        Else
                            etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForDisconnectLoop
                        End If
                    Else
                        etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
                    End If
                Case EnumContinuousCBCallbackState.WaitingForDisconnectLoop
                    ' A device that no longer answers restarts the cycle, so the callback runs
                    ' again for the next device found.
                    If Not Me.CommunicationGUIHandler.checkCBIsAlive(enCCThreadHandling.NONE, False, EDeviceClasses.NONE) Then
                        etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
                    Else
                        If clsConnectionCheckThread.CheckControlboxChangedContinuousMode Then
                            ' A device recorded in bootloader mode restarts the cycle after one
                            ' alive check, so in change-check mode it triggers the callback again
                            ' on every cycle.
                            If slastConnectedDeviceInfo.ControlboxMode = EDeviceOperatingMode.Bootloader Then
                                etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
                            Else
                                Dim verIDFirmwareRevision As New Version
                                Dim sControlboxProductionData As String = ""
                                ' If the revision cannot be read, nothing is decided this round
                                ' and the wait continues.
                                If Me.CommunicationGUIHandler.readIDFWVersion(enCCThreadHandling.NONE, verIDFirmwareRevision) Then
                                    ' And binds tighter than OrElse. The revision counts as
                                    ' unchanged if it equals the last recorded one, or if the
                                    ' ignore flag is on and it equals the flash image revision.
                                    ' For example, with 1.2.0 recorded, image 1.3.0 and the device
                                    ' reading 1.3.0, it is unchanged with the flag and restarts
                                    ' the cycle without it.
                                    If clsConnectionCheckThread.CheckControlboxChangedContinuousModeIgnoreTargetFirmware And
                                       verIDFirmwareRevision.CompareTo(verTargetIDFirmwareRevision) = 0 OrElse
                                       verIDFirmwareRevision.CompareTo(slastConnectedDeviceInfo.ActiveVersion) = 0 Then
                                        If clsConnectionCheckThread.CheckControlboxChangedContinuousModeProductionData Then
                                            Me.CommunicationGUIHandler.readProductionData(enCCThreadHandling.NONE, sControlboxProductionData)
                                            ' Production data restarts the cycle only when both
                                            ' the old and the new value are non-empty and differ;
                                            ' an empty read on either side is treated as
                                            ' unchanged.
                                            If slastConnectedDeviceInfo.ProductionData <> "" And
                                               sControlboxProductionData <> "" And
                                               slastConnectedDeviceInfo.ProductionData <> sControlboxProductionData Then
                                                etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
                                            End If
                                        End If
                                    Else
                                        ' Any other revision counts as a change and restarts the
                                        ' cycle.
                                        etContinuousCBCallbackState = EnumContinuousCBCallbackState.WaitingForConnectionInit
                                    End If
                                End If
                            End If

                        End If
                        ' About 100 ms between alive checks while the device stays connected and
                        ' unchanged.
                        clsTools.waitMS(100)
                    End If
            End Select
            ' Short sleep after every state, so the loop yields on each pass.
            System.Threading.Thread.Sleep(1)

        End While
        ' Cleared once the loop ends normally.
        ContinuousCBThreadAktiv = False
    End Sub

End Class

End Namespace
