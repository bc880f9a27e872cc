' Wraps the base handler's control box and COM port operations so that each one runs while the
' background connection check thread is paused and the shared lock is held. Most public wrappers
' follow the same order: pause according to an enCCThreadHandling value, call the matching
' overload while holding padlock, then resume according to that same value. A "long-term" mode
' marks the check thread as deep sleep and turns on RaiseDoEvents on every connected control box,
' so that longer jobs such as device resets and port list rebuilds can run. Port open and close
' calls also refresh the GUI's COM state and move the check thread toward GotoDisconnect. A single
' instance is handed out through getInstance.
Option Explicit On
Option Strict On
Imports System.Threading
Imports ObjectData.ViewerObjects
Imports SRGModule
Imports ObjectData
Imports Garrovik.GUICommunication
Imports Garrovik.FlashTool
Imports Garrovik.CommonData
Imports Garrovik.Communication
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities

Namespace CommHigh

Partial Public Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

    ''' <summary>
    ''' Per-instance lock that serializes the wrapped base calls and the port handling blocks.
    ''' Monitor locks are re-entrant, so nested calls on the same thread, such as reinitCOMportList
    ''' calling performDevConCOMPortHandling, do not deadlock.
    ''' </summary>
    Private ReadOnly padlock As Object = New Object()
    ''' <summary>
    ''' Holds the one instance created by getInstance; it stays Nothing until the first call.
    ''' </summary>
    Private Shared oCommunicationHandler As clsCommunicationGUIHandler = Nothing
#Region "instanzierung"

    ''' <summary>
    ''' Private, so instances can only be created through getInstance.
    ''' </summary>
    Private Sub New(oCommunicationHelper As clsCommunicationBaseHelper)
        MyBase.New(oCommunicationHelper)

    End Sub

    ''' <summary>
    ''' Returns the shared instance and creates it on the first call. After that, the
    ''' oCommunicationHelper argument is ignored and the first instance is returned unchanged.
    ''' </summary>
    Friend Shared Function getInstance(oCommunicationHelper As clsCommunicationBaseHelper) As clsCommunicationGUIHandler

        ' Waits for the lock without a time limit. Monitor.Exit runs only when TryEnter succeeded,
        ' because exiting a monitor that is not held throws SynchronizationLockException.
        Dim bLocked As Boolean = System.Threading.Monitor.TryEnter(padlock0, Timeout.Infinite)
        Try
            If oCommunicationHandler Is Nothing Then
                oCommunicationHandler = New clsCommunicationGUIHandler(oCommunicationHelper)
            End If
            Return oCommunicationHandler
        Finally
            If bLocked Then
                Monitor.Exit(padlock0)
            End If
        End Try


    End Function


#End Region
#Region "Threadsteuerung"
    ''' <summary>
    ''' Pauses the check thread and turns on RaiseDoEvents on every connected control box. The
    ''' thread stays paused until resume_CBCommunication or another resume path runs.
    ''' </summary>
    Public Sub pause_CBCommunication()
        pauseCCThreadIfNecessary(enCCThreadHandling.PAUSE)
    End Sub


    ''' <summary>
    ''' Resumes the check thread in the given connection state (Check4Alive by default) and turns
    ''' RaiseDoEvents off again.
    ''' </summary>
    Public Sub resume_CBCommunication(Optional oConnectionState As enConnectionState = enConnectionState.Check4Alive)
        resumeCCThreadIfNecessary(enCCThreadHandling.RESUME, oConnectionState)
    End Sub


    ''' <summary>
    ''' Pauses the check thread only for PAUSE or PAUSEANDRESUME. RaiseDoEvents is turned on in
    ''' every case, including NONE and RESUME.
    ''' </summary>
    Private Sub pauseCCThreadIfNecessary(oCCThreadHandling As enCCThreadHandling)
        If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            CommunicationHelper.CommHigh.ConnectionCheckThread.pause_CBCommunication()
        End If
        For Each oControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            oControlboxInfo.Controlbox.RaiseDoEvents = True
        Next
    End Sub

    ''' <summary>
    ''' Same as the single-argument version, but the connection state is passed on to the thread's
    ''' pause call.
    ''' </summary>
    Private Sub pauseCCThreadIfNecessary(oCCThreadHandling As enCCThreadHandling, oConnectionState As enConnectionState)
        If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            CommunicationHelper.CommHigh.ConnectionCheckThread.pause_CBCommunication(oConnectionState)
        End If
        For Each oControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            oControlboxInfo.Controlbox.RaiseDoEvents = True
        Next
    End Sub

    ''' <summary>
    ''' Resumes only for RESUME or PAUSEANDRESUME, yet always clears RaiseDoEvents. Example: with
    ''' PAUSE, the thread is paused before the call and stays paused afterwards, while RaiseDoEvents
    ''' goes True and then back to False. With NONE, the thread is never touched and only
    ''' RaiseDoEvents is toggled.
    ''' </summary>
    Private Sub resumeCCThreadIfNecessary(oCCThreadHandling As enCCThreadHandling, Optional oConnectionState As enConnectionState = enConnectionState.Check4Alive)
        If oCCThreadHandling = enCCThreadHandling.RESUME Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            CommunicationHelper.CommHigh.ConnectionCheckThread.resume_CBCommunication(oConnectionState)
        End If
        For Each oControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            oControlboxInfo.Controlbox.RaiseDoEvents = False
        Next
    End Sub

    ''' <summary>
    ''' Enters long-term mode by setting the deep sleep flag on the check thread. It does not pause
    ''' the thread, because NONE only sets RaiseDoEvents. Pair each call with
    ''' releaseLongTermCommunication.
    ''' </summary>
    Public Sub setLongTermCommunication()
        CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep = True
        pauseCCThreadIfNecessary(enCCThreadHandling.NONE)
        For Each oControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            oControlboxInfo.Controlbox.RaiseDoEvents = True
        Next
    End Sub

    ''' <summary>
    ''' Leaves long-term mode: it clears the deep sleep flag, resumes the thread in the given state
    ''' unconditionally and clears RaiseDoEvents.
    ''' </summary>
    Public Sub releaseLongTermCommunication(Optional oConnectionCheckstate As enConnectionState = enConnectionState.Check4Alive)
        CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep = False
        CommunicationHelper.CommHigh.ConnectionCheckThread.resume_CBCommunication(oConnectionCheckstate)
        For Each oControlboxInfo As clsConnectedControlboxInfo In ConnectedControlboxInfoList
            oControlboxInfo.Controlbox.RaiseDoEvents = False
        Next
    End Sub

    ''' <summary>
    ''' Passes straight through to the check thread's stop and start methods, without taking
    ''' padlock.
    ''' </summary>
    Public Sub stopCBCheckThread()
        CommunicationHelper.CommHigh.ConnectionCheckThread.stopCBCheckThread()
    End Sub
    Public Sub startCBCheckThread()
        CommunicationHelper.CommHigh.ConnectionCheckThread.startCBCheckThread()
    End Sub


    ''' <summary>
    ''' Initializes the control box, with the fast-mode flag supplied by the caller.
    ''' bBusCollisionDetected is passed ByRef so the base call can report a collision back.
    ''' </summary>
    Public Overloads Function initControlbox(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean, Optional oDetectedDeviceEnumClass As EnumDeviceClass = 0, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Dim blnRetVal As Boolean = True
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        ' The result of the base call is passed on to the caller.
        SyncLock padlock
            blnRetVal = MyBase.initControlbox(bFastMode, oDetectedDeviceEnumClass, bBusCollisionDetected)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return blnRetVal
    End Function


    ''' <summary>
    ''' In this overload the fast-mode flag is not a parameter; it is derived from the thread
    ''' handling instead.
    ''' </summary>
    Public Overloads Function initControlbox(oCCThreadHandling As enCCThreadHandling, Optional oDetectedDeviceEnumClass As EnumDeviceClass = 0, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Dim blnRetVal As Boolean = True
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Fast mode is True only when oCCThreadHandling is NONE. Example: NONE passes True,
            ' while PAUSE, RESUME or PAUSEANDRESUME pass False.
            blnRetVal = MyBase.initControlbox(oCCThreadHandling = enCCThreadHandling.NONE, oDetectedDeviceEnumClass, bBusCollisionDetected)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return blnRetVal
    End Function

    ''' <summary>
    ''' Calls the parameterless reinitCB while holding the lock, wrapped in the usual pause and
    ''' resume steps.
    ''' </summary>
    Public Overloads Sub reinitCB(oCCThreadHandling As enCCThreadHandling)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            Call reinitCB()
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)

    End Sub
    ''' <summary>
    ''' Open-port variant of initControlbox with an explicit fast-mode flag; it has no collision
    ''' output.
    ''' </summary>
    Public Overloads Function initControlboxOpenPort(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean, Optional oDetectedDeviceEnumClass As EnumDeviceClass = 0) As Boolean
        Dim blnRetVal As Boolean = True
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            blnRetVal = MyBase.initControlboxOpenPort(bFastMode, oDetectedDeviceEnumClass)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return blnRetVal
    End Function

    ''' <summary>
    ''' Like the other open-port overload, but fast mode is derived as True only for NONE, and a bus
    ''' collision flag is passed back ByRef.
    ''' </summary>
    Public Overloads Function initControlboxOpenPort(oCCThreadHandling As enCCThreadHandling, Optional oDetectedDeviceEnumClass As EnumDeviceClass = 0, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Dim blnRetVal As Boolean = True
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            blnRetVal = MyBase.initControlboxOpenPort(oCCThreadHandling = enCCThreadHandling.NONE, oDetectedDeviceEnumClass, bBusCollisionDetected)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return blnRetVal
    End Function

    ''' <summary>
    ''' Opens the port through the base class. A return value of zero or more counts as success;
    ''' only then is the GUI told that the COM state changed and the check thread resumed.
    ''' </summary>
    Public Overrides Function openCOMPort(Optional bOpenPersistentClosedPort As Boolean = False) As Int32
        Dim retval As Int32 = 0
        Try
            retval = MyBase.openCOMPort(bOpenPersistentClosedPort)
            ' The GUI refresh is done while holding padlock, so it is serialized with the other
            ' wrapped operations.
            If retval > -1 Then
                SyncLock padlock
                    SessionData.updateGUIDisplayUpdate_COMStateChanged()
                End SyncLock
            End If
        Finally
            ' The resume sits in Finally, so it still runs if the GUI refresh throws after a
            ' successful open. The thread restarts in GotoDisconnect state.
            If retval > -1 Then
                Call resumeCCThreadIfNecessary(enCCThreadHandling.RESUME, enConnectionState.GotoDisconnect)
            End If
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' Closes the port first, then pauses the check thread with GotoDisconnect, so the thread does
    ''' not act on a port that has just been closed.
    ''' </summary>
    Public Overrides Sub closeCOMPort()
        Call MyBase.closeCOMPort()
        Call pauseCCThreadIfNecessary(enCCThreadHandling.PAUSE, enConnectionState.GotoDisconnect)
        SyncLock padlock
            SessionData.updateGUIDisplayUpdate_COMStateChanged()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sets DontOpenCOMPort before disconnecting, which keeps the port closed until that flag is
    ''' cleared again. The PAUSE handling leaves the check thread paused afterwards.
    ''' </summary>
    Public Sub closeCOMPortPersistent()
        DontOpenCOMPort = True
        disconnectControlbox(enCCThreadHandling.PAUSE, True)
    End Sub

    ''' <summary>
    ''' Rebuilds the list of available ports. It tries to keep the current port, otherwise falls
    ''' back to the first available one, and reopens the port.
    ''' </summary>
    Public Sub reinitCOMportList(Optional bDevconHandling As Boolean = True, Optional bDevconForKnownPortsOnly As Boolean = False)
        Dim strActualPort As String = COMPort
        ' Long-term mode is entered and released only if it was not already active, so a caller
        ' that is already in long-term mode keeps it after this method returns.
        Dim bWasDeepSleep = CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep
        If Not bWasDeepSleep Then
            setLongTermCommunication()
        End If
        SyncLock padlock
            closeCOMPortPersistent()
            ' The device handling calls pass False for reopen and for pause/resume. The port is
            ' reopened once at the end, and long-term mode is already set here. Each call is
            ' followed by a 500 ms wait.
            If bDevconHandling Then
                If bDevconHandling And bDevconForKnownPortsOnly Then
                    For Each strPort In COMPorts
                        performDevConCOMPortHandling(strPort, False, False)
                        Thread.Sleep(500)
                    Next
                Else
                    performDevConCOMPortHandling(False, False)
                    Thread.Sleep(500)
                End If
            End If
            ' The port list is read again after any device handling, so ports that came back are
            ' included.
            acquireAvailableCOMPorts()
            Try
                ' Array.IndexOf returns -1 when the previous port is no longer listed, and the
                ' first available port is selected in that case.
                If Array.IndexOf(COMPorts, strActualPort) >= 0 Then
                    COMPort = strActualPort
                Else
                    setCOMPortToFirstAvailable()
                End If
                ' DontOpenCOMPort was set by closeCOMPortPersistent and has to be cleared before
                ' openCOMPort.
                DontOpenCOMPort = False
                openCOMPort()
            Catch ex As Exception
                ' On any exception while selecting or opening, only the first available port is
                ' selected; no second open attempt is made.
                setCOMPortToFirstAvailable()
            End Try
        End SyncLock
        ' The full GUI update runs after the lock is released and long-term mode is left.
        If Not bWasDeepSleep Then
            releaseLongTermCommunication()
        End If
        SessionData.updateGUIDisplayUpdate(New clsDisplayUpdateInfo(clsDisplayUpdateInfo.enDisplayUpdateScope.enUpdateScopeTotal))

    End Sub

    ''' <summary>
    ''' Runs the device tool on all ports in two phases and returns True only if the second phase
    ''' succeeds.
    ''' </summary>
    Public Function performDevConCOMPortHandling(Optional bReopenCOMPort As Boolean = True, Optional bPauseResumeCBThread As Boolean = True) As Boolean
        Dim bRetVal As Boolean = False
        If bPauseResumeCBThread Then
            setLongTermCommunication()
        End If
        SyncLock padlock
            ' The port is closed persistently first, so the open-port logic cannot reopen it while
            ' the device tool runs.
            If IsCOMPortOpen Then
                closeCOMPortPersistent()
            End If
            ' First phase: up to 6 calls with True (i = 0 to 5), with a 250 ms wait after each
            ' failed call. If all of them fail, the method still goes on to the second phase.
            For i = 0 To 5
                If clsTools.startDevConAllPorts(True) Then
                    Exit For
                End If
                Thread.Sleep(250)
            Next

            ' Second phase: up to 7 calls with False, each preceded by a 250 ms wait. If all fail,
            ' the result stays False, which means the worst case waits about 3.25 s here.
            For i = 0 To 6
                Thread.Sleep(250)
                If clsTools.startDevConAllPorts(False) Then
                    bRetVal = True
                    Exit For
                End If
            Next

            ' When reopening, DontOpenCOMPort must be cleared first.
            If bReopenCOMPort Then
                DontOpenCOMPort = False
                openCOMPort()
            End If

        End SyncLock
        If bPauseResumeCBThread Then
            releaseLongTermCommunication()
        End If

        Return bRetVal
    End Function


    ''' <summary>
    ''' Same two-phase retry as the all-ports version, but it targets the single device returned by
    ''' getCOMPortHandler for the given port.
    ''' </summary>
    Public Function performDevConCOMPortHandling(strCOMPort As String, Optional bReopenCOMPort As Boolean = True, Optional bPauseResumeCBThread As Boolean = True) As Boolean
        Dim bRetVal As Boolean = False
        If bPauseResumeCBThread Then
            setLongTermCommunication()
        End If
        SyncLock padlock
            ' An empty port name means the current COMPort.
            If strCOMPort = "" Then
                strCOMPort = COMPort
            End If

            ' The open port is closed only when the target is the current port. Another port can
            ' be handled while the current one stays open.
            If strCOMPort = COMPort And IsCOMPortOpen Then
                closeCOMPortPersistent()
            End If
            For i = 0 To 5
                If clsTools.startDevConSingleDevice(True, getCOMPortHandler(strCOMPort, False)) Then
                    Exit For
                End If
                Thread.Sleep(250)
            Next

            For i = 0 To 6
                Thread.Sleep(250)
                If clsTools.startDevConSingleDevice(False, getCOMPortHandler(strCOMPort, False)) Then
                    bRetVal = True
                    Exit For
                End If
            Next

            If bReopenCOMPort Then
                DontOpenCOMPort = False
                openCOMPort()
            End If

        End SyncLock
        If bPauseResumeCBThread Then
            releaseLongTermCommunication()
        End If

        Return bRetVal
    End Function

    ''' <summary>
    ''' Switches to another port. It disconnects and closes persistently (the thread stays paused),
    ''' clears the connection status, sets the port, refreshes the GUI, and only then resumes the
    ''' thread.
    ''' </summary>
    Public Sub setActiveCOMPort(strCOMPort As String)

        Call disconnectControlbox(enCCThreadHandling.PAUSE, True)
        ' Reports "not connected" with connection type NONE and an empty name, so the GUI does not
        ' keep showing the previous device.
        CommunicationHelper.CommHigh.ConnectionCheckThread.updateCommStatusInfo(New SConnectedDeviceInfo(False, Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType.NONE, ""))
        COMPort = strCOMPort
        SessionData.updateGUIDisplayUpdate(New clsDisplayUpdateInfo(clsDisplayUpdateInfo.enDisplayUpdateScope.enUpdateScopeTotal))
        ' Resumes in GotoDisconnect state. Note that DontOpenCOMPort set by the persistent close
        ' is not cleared here.
        CommunicationHelper.CommHigh.ConnectionCheckThread.resume_CBCommunication(enConnectionState.GotoDisconnect)
    End Sub


    ''' <summary>
    ''' Opens or closes the port. The static flag remembers between calls whether the last attempt
    ''' found the port held by another application.
    ''' </summary>
    Public Sub toggleCOMPortOpenClose()
        ' Static, so its value persists across calls on the instance, starting as True.
        Static bForceOnOpen As Boolean = True
        If IsCOMPortOpen Then
            closeCOMPortPersistent()
            bForceOnOpen = True
        Else
            ' Example: the port is closed and used elsewhere while the flag is True, so it is
            ' closed persistently and the flag becomes False. The next toggle then takes the else
            ' branch and opens the port even though it is still in use.
            If checkIsCOMPortUsedByOtherApplication() And bForceOnOpen Then
                Call closeCOMPortPersistent()
                bForceOnOpen = False
            Else
                Call openActiveCOMPort()
                bForceOnOpen = True
            End If
        End If

    End Sub


    ''' <summary>
    ''' Reads the version string of the connected control box. strConfigVersion is passed ByRef to
    ''' the overload without thread handling.
    ''' </summary>
    Public Overloads Function readAndGetConnectedControlboxVersionInfo(oCCThreadHandling As enCCThreadHandling, Optional ByRef strConfigVersion As String = "") As String
        Dim strRetVal As String = ""
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            strRetVal = readAndGetConnectedControlboxVersionInfo(strConfigVersion)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return strRetVal
    End Function

    ''' <summary>
    ''' Same pattern for every control box in the connected list. The new Dictionary is replaced by
    ''' the result of the inner call.
    ''' </summary>
    Public Overloads Function readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
        Dim RetVal As Dictionary(Of clsConnectedControlboxInfo, String) = New Dictionary(Of clsConnectedControlboxInfo, String)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(dictConfigVersion)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return RetVal
    End Function

    Public Overloads Function readAndGetConnectedControlboxVersionInfo(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
        Dim RetVal As Dictionary(Of clsConnectedControlboxInfo, String) = New Dictionary(Of clsConnectedControlboxInfo, String)
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = readAndGetConnectedControlboxVersionInfo(lstConnectedControlboxInfo, dictConfigVersion)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return RetVal
    End Function


    ''' <summary>
    ''' The connectControlbox overloads and the list variant each wrap the matching overload without
    ''' thread handling. They resume with the default Check4Alive state.
    ''' </summary>
    Public Overloads Function connectControlbox(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = connectControlbox()
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return RetVal
    End Function

    Public Overloads Function connectControlboxAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = connectControlboxAllConnectedControlboxList()
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return RetVal
    End Function

    Public Overloads Function connectControlbox(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo)) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = connectControlbox(lstConnectedControlboxInfo)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return RetVal
    End Function

    Public Overloads Function connectControlbox(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = connectControlbox(oConnectedControlboxInfo)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling)
        Return RetVal
    End Function

    ''' <summary>
    ''' Unlike connect, the disconnect wrappers resume with GotoDisconnect. With bCloseCOMPort True,
    ''' the base call also closes the port.
    ''' </summary>
    Public Overloads Function disconnectControlbox(oCCThreadHandling As enCCThreadHandling, bCloseCOMPort As Boolean) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors = enCommunicationErrors.Success
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = disconnectControlbox(bCloseCOMPort)
        End SyncLock
        ' When oCCThreadHandling is PAUSE, this call does not resume the thread, which is what
        ' closeCOMPortPersistent and setActiveCOMPort depend on.
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return RetVal
    End Function

    Public Overloads Function disconnectControlbox(oCCThreadHandling As enCCThreadHandling, lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo), bCloseCOMPort As Boolean) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = disconnectControlbox(lstConnectedControlboxInfo, bCloseCOMPort)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return RetVal
    End Function

    Public Overloads Function disconnectControlbox(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, bCloseCOMPort As Boolean) As enCommunicationErrors
        Dim RetVal As enCommunicationErrors
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            RetVal = disconnectControlbox(oConnectedControlboxInfo, bCloseCOMPort)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return RetVal
    End Function

    ''' <summary>
    ''' Checks whether control boxes respond, optionally limited to certain device classes. Fast
    ''' mode is True only for NONE, and the thread resumes in GotoDisconnect state.
    ''' </summary>
    Public Overloads Function checkCBIsAlive(oCCThreadHandling As enCCThreadHandling, Optional oLimitCBClassesCheck As EnumDeviceClass = 0) As Boolean
        Dim bRetVal As Boolean = False
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The boolean expression is passed as the fast-mode argument of the base check.
            bRetVal = MyBase.checkCBIsAlive(oCCThreadHandling = enCCThreadHandling.NONE, oLimitCBClassesCheck)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return bRetVal
    End Function

    ''' <summary>
    ''' Same as the other overload, but the caller chooses fast mode explicitly.
    ''' </summary>
    Public Overloads Function checkCBIsAlive(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean, Optional oLimitCBClassesCheck As EnumDeviceClass = 0) As Boolean
        Dim bRetVal As Boolean = False
        Call pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            bRetVal = MyBase.checkCBIsAlive(bFastMode, oLimitCBClassesCheck)
        End SyncLock
        Call resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return bRetVal
    End Function

#End Region
End Class


End Namespace
