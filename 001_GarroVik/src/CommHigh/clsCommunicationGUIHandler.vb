' Wraps the base controlbox communication handler for GUI-side callers. Each public operation
' first pauses the background connection-check thread, or leaves it running, according to an
' enCCThreadHandling value. It then runs the base call inside a SyncLock on a private padlock and
' resumes the thread as requested. Pausing sets RaiseDoEvents on every connected controlbox and
' resuming clears it, even when the thread itself is left alone. A separate long-term (deep sleep)
' mode brackets slow COM-port work such as device resets and port-list rebuilds, and the open and
' close paths push a COM-state refresh to SessionData.
Namespace CommHigh
Partial Public NotInheritable Class clsCommunicationGUIHandler
    Inherits clsCommunicationBaseHandler

    Public Sub New(oCommunicationHelper As clsCommunicationBaseHelper)
        MyBase.New(oCommunicationHelper)
    End Sub

    ''' <summary>
    ''' Serialises the base-handler calls made through this class. SyncLock is a re-entrant Monitor
    ''' lock, so nested paths on one thread take it again without blocking, such as
    ''' reinitCOMportList calling closeCOMPortPersistent and then disconnectControlbox.
    ''' toggleCOMPortOpenClose uses the base class padlock0 instead.
    ''' </summary>
    Private ReadOnly padlock As New Object

#Region "общее"
    Public Sub pause_CBCommunication()
        pauseCCThreadIfNecessary(enCCThreadHandling.PAUSE)
    End Sub

    ''' <summary>
    ''' The caller picks the state the check thread resumes into, Check4Alive unless given.
    ''' </summary>
    Public Sub resume_CBCommunication(Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
        resumeCCThreadIfNecessary(enCCThreadHandling.RESUME, oConnectionState)
    End Sub

    ''' <summary>
    ''' PAUSE and PAUSEANDRESUME pause the check thread, while RESUME and NONE leave it running. In
    ''' all four cases RaiseDoEvents is set on every connected controlbox.
    ''' </summary>
    Private Sub pauseCCThreadIfNecessary(oCCThreadHandling As enCCThreadHandling)
        If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            CommunicationHelper.CommHigh.ConnectionCheckThread.pause_CBCommunication()
        End If
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
            oConnectedControlboxInfo.Controlbox.RaiseDoEvents = True
        Next
    End Sub

    ''' <summary>
    ''' Same as the one-argument version but hands a connection state to the thread's pause call;
    ''' closeCOMPort uses it with GotoDisconnect.
    ''' </summary>
    Private Sub pauseCCThreadIfNecessary(oCCThreadHandling As enCCThreadHandling, oConnectionState As enConnectionState)
        If oCCThreadHandling = enCCThreadHandling.PAUSE Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            CommunicationHelper.CommHigh.ConnectionCheckThread.pause_CBCommunication(oConnectionState)
        End If
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
            oConnectedControlboxInfo.Controlbox.RaiseDoEvents = True
        Next
    End Sub

    ''' <summary>
    ''' Mirrors the pause helper: only RESUME and PAUSEANDRESUME restart the thread, while
    ''' RaiseDoEvents is cleared in every case. A caller passing PAUSE therefore leaves the thread
    ''' paused after the call, and one passing RESUME restarts it without having paused it.
    ''' </summary>
    Private Sub resumeCCThreadIfNecessary(oCCThreadHandling As enCCThreadHandling, Optional ByVal oConnectionState As enConnectionState = enConnectionState.Check4Alive)
        If oCCThreadHandling = enCCThreadHandling.RESUME Or oCCThreadHandling = enCCThreadHandling.PAUSEANDRESUME Then
            CommunicationHelper.CommHigh.ConnectionCheckThread.resume_CBCommunication(oConnectionState)
        End If
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
            oConnectedControlboxInfo.Controlbox.RaiseDoEvents = False
        Next
    End Sub


    Public ReadOnly Property IsDeepSleep As Boolean
        Get
            Return CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep
        End Get
    End Property

    ''' <summary>
    ''' Enters deep sleep by setting the flag on the check thread. The thread's own pause call is
    ''' not made here, because the helper is passed NONE. RaiseDoEvents stays set on every
    ''' controlbox until releaseLongTermCommunication runs.
    ''' </summary>
    Public Sub setLongTermCommunication()
        CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep = True
        pauseCCThreadIfNecessary(enCCThreadHandling.NONE)
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
            oConnectedControlboxInfo.Controlbox.RaiseDoEvents = True
        Next
    End Sub

    ''' <summary>
    ''' Clears the deep sleep flag, resumes the check thread unconditionally (Check4Alive by
    ''' default), then clears RaiseDoEvents.
    ''' </summary>
    Public Sub releaseLongTermCommunication(Optional ByVal oConnectionCheckstate As enConnectionState = enConnectionState.Check4Alive)
        CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep = False
        CommunicationHelper.CommHigh.ConnectionCheckThread.resume_CBCommunication(oConnectionCheckstate)
        For Each oConnectedControlboxInfo In ConnectedControlboxInfoList
            oConnectedControlboxInfo.Controlbox.RaiseDoEvents = False
        Next
    End Sub

    Public Sub startCBCheckThread()
        CommunicationHelper.CommHigh.ConnectionCheckThread.startCBCheckThread()
    End Sub

    ''' <summary>
    ''' Runs base initialisation with the caller's fast-mode choice; bBusCollisionDetected is passed
    ''' on ByRef so the base result reaches the caller.
    ''' </summary>
    Public Overloads Function initControlbox(oCCThreadHandling As enCCThreadHandling,
                                   bFastMode As Boolean,
                                   Optional oDetectedDeviceEnumClass As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Dim bSuccess As Boolean = True
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            bSuccess = MyBase.initControlbox(bFastMode, oDetectedDeviceEnumClass, bBusCollisionDetected)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return bSuccess
    End Function

    Public Overloads Function initControlbox(oCCThreadHandling As enCCThreadHandling,
                         Optional oDetectedDeviceEnumClass As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Dim bSuccess As Boolean = True
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Fast mode is derived from the handling: NONE gives True, any other value False. For
            ' example, PAUSEANDRESUME initialises in normal mode while the check thread is paused.
            bSuccess = MyBase.initControlbox(oCCThreadHandling = enCCThreadHandling.NONE, oDetectedDeviceEnumClass, bBusCollisionDetected)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return bSuccess
    End Function

    Public Overloads Sub reinitCB(oCCThreadHandling As enCCThreadHandling)
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            MyBase.reinitCB()
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
    End Sub

    Public Overloads Function initControlboxOpenPort(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean,
                                           Optional oDetectedDeviceEnumClass As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE) As Boolean
        Dim bSuccess As Boolean = True
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            bSuccess = MyBase.initControlboxOpenPort(bFastMode, oDetectedDeviceEnumClass)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return bSuccess
    End Function

    Public Overloads Function initControlboxOpenPort(oCCThreadHandling As enCCThreadHandling, Optional ByVal oDetectedDeviceEnumClass As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE, Optional ByRef bBusCollisionDetected As Boolean = False) As Boolean
        Dim bSuccess As Boolean = True
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Same derivation as in initControlbox: only NONE opens in fast mode.
            bSuccess = MyBase.initControlboxOpenPort(oCCThreadHandling = enCCThreadHandling.NONE, oDetectedDeviceEnumClass, bBusCollisionDetected)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return bSuccess
    End Function

    ''' <summary>
    ''' Reads and writes the delegate through the Communication type itself, so all handler
    ''' instances share one delegate taking an update kind and two strings.
    ''' </summary>
    Public Property CommInfoUpdateDelegate As Action(Of GarroVik.Communication.Communication.ECommInfoUpdate, String, String)
        Get
            Return GarroVik.Communication.Communication.CommInfoUpdateDelegate
        End Get
        Set(ByVal value As Action(Of GarroVik.Communication.Communication.ECommInfoUpdate, String, String))
            GarroVik.Communication.Communication.CommInfoUpdateDelegate = value
        End Set
    End Property

    Public Overrides Function openCOMPort(Optional ByVal bOpenPersistentClosedPort As Boolean = False) As Integer
        Dim iResult As Integer = 0
        Try
            iResult = MyBase.openCOMPort(bOpenPersistentClosedPort)
            ' A result of -1 or lower means the open failed; then the GUI is not refreshed and the
            ' thread is not resumed.
            If iResult > -1 Then
                SyncLock padlock
                    SessionData.updateGUIDisplayUpdate_COMStateChanged()
                End SyncLock
            End If
        Finally
            ' No pause precedes the open, and the resume uses GotoDisconnect. iResult starts at 0,
            ' so if the base call throws, this block still resumes the thread before the exception
            ' leaves the method.
            If iResult > -1 Then
                resumeCCThreadIfNecessary(enCCThreadHandling.RESUME, enConnectionState.GotoDisconnect)
            End If
        End Try
        Return iResult
    End Function

    Public Overrides Sub closeCOMPort()
        closeCOMPort(True)
    End Sub

    ''' <summary>
    ''' With bPause the thread is paused toward GotoDisconnect, and no resume follows in this
    ''' method; a later successful openCOMPort resumes it.
    ''' </summary>
    Public Overloads Sub closeCOMPort(ByVal bPause As Boolean)
        If bPause Then
            pauseCCThreadIfNecessary(enCCThreadHandling.PAUSE, enConnectionState.GotoDisconnect)
        End If
        MyBase.closeCOMPort()
        SyncLock padlock
            SessionData.updateGUIDisplayUpdate_COMStateChanged()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Marks the port as not to be reopened and notifies the delegate asynchronously with
    ''' BUS_COLLISION and empty texts, skipped when no delegate is set. It then disconnects all
    ''' controlboxes and closes the port. That disconnect passes PAUSE, so the check thread stays
    ''' paused afterwards. DontOpenCOMPort stays True until cleared, as reinitCOMportList and the
    ''' device reset routines do before reopening.
    ''' </summary>
    Public Sub closeCOMPortPersistent()
        DontOpenCOMPort = True
        CommInfoUpdateDelegate?.BeginInvoke(GarroVik.Communication.Communication.ECommInfoUpdate.BUS_COLLISION, "", "", Nothing, Nothing)
        disconnectControlbox(enCCThreadHandling.PAUSE, True)
    End Sub

    Public Sub reinitCOMportList(Optional ByVal bDevconHandling As Boolean = True, Optional bDevconForKnownPortsOnly As Boolean = False)
        Dim sPreviousCOMPort = COMPort
        ' Deep sleep is entered and released only when it was not already active, so a caller that
        ' set it still has it after this method returns.
        Dim bAlreadyInLongTermCommunication = CommunicationHelper.CommHigh.ConnectionCheckThread.IsCBCommunicationDeepSleep
        If Not bAlreadyInLongTermCommunication Then
            setLongTermCommunication()
        End If
        SyncLock padlock
            closeCOMPortPersistent()
            If bDevconHandling Then
                If bDevconHandling = True And bDevconForKnownPortsOnly = True Then
                    ' Known-ports mode resets each listed port separately, with 500 ms between
                    ' them; otherwise one reset covers all ports. Both pass False, False because
                    ' this method already holds deep sleep and reopens the port itself below.
                    For Each sCOMPort In COMPorts
                        performDevConCOMPortHandling(sCOMPort, False, False)
                        Threading.Thread.Sleep(500)
                    Next
                Else
                    performDevConCOMPortHandling(False, False)
                    Threading.Thread.Sleep(500)
                End If
            End If
            acquireAvailableCOMPorts()
            Try
                ' The previous port is kept if it is still listed after the rebuild; otherwise the
                ' first available one is selected. The catch only selects the first available port
                ' and does not retry the open.
                If COMPorts.Contains(sPreviousCOMPort) Then
                    COMPort = sPreviousCOMPort
                Else
                    setCOMPortToFirstAvailable()
                End If
                DontOpenCOMPort = False
                openCOMPort()
            Catch ex As Exception
                setCOMPortToFirstAvailable()
            End Try
        End SyncLock
        If Not bAlreadyInLongTermCommunication Then
            releaseLongTermCommunication()
        End If
        ' Runs after the lock and deep sleep are released, so the GUI refresh reflects the final
        ' port selection.
        SessionData.updateGUIDisplayUpdate(New GUICommunication.clsDisplayUpdateInfo(GUICommunication.clsDisplayUpdateInfo.enDisplayUpdateScope.CONNECTEDCONTROLBOXINFO_CHANGED))
    End Sub


    ''' <summary>
    ''' Resets all COM devices in two phases and returns True only if the second phase reports
    ''' success; the first phase's outcome does not affect the result. In the worst case the first
    ''' phase tries 6 times with 250 ms after each failure and the second tries 7 times with 250 ms
    ''' before each. That is 1500 + 1750 = 3250 ms of sleeping.
    ''' </summary>
    Private Function performDevConCOMPortHandling(Optional bReopenCOMPort As Boolean = True, Optional bPauseResumeCBThread As Boolean = True) As Boolean
        Dim bResult As Boolean = False
        If bPauseResumeCBThread Then
            ' Пауза CB Communication и входим permanent в DoEvents
            setLongTermCommunication()
        End If
        SyncLock padlock
            ' Closing persistently sets DontOpenCOMPort during the reset; it is cleared again
            ' below only when bReopenCOMPort is True.
            If IsCOMPortOpen Then
                closeCOMPortPersistent()
            End If
            For i As Integer = 0 To 5
                If Tools.Utilities.clsTools.startDevConAllPorts(True) Then
                    Exit For
                Else
                    Threading.Thread.Sleep(250)
                End If
            Next
            For i As Integer = 0 To 6
                Threading.Thread.Sleep(250)
                If Tools.Utilities.clsTools.startDevConAllPorts(False) Then
                    bResult = True
                    Exit For
                End If
            Next
            If bReopenCOMPort Then
                DontOpenCOMPort = False
                openCOMPort(False)
            End If
        End SyncLock
        If bPauseResumeCBThread Then
            ' CB Communication fortsetzen und Deep sleep auflösen
            releaseLongTermCommunication()
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Runs the same two-phase reset for a single device, found through getCOMPortHandler for the
    ''' given port. An empty name means the current COMPort. The open port is closed only when the
    ''' target is that current port, so resetting another port does not close the active one.
    ''' </summary>
    Private Function performDevConCOMPortHandling(strCOMPort As String, Optional bReopenCOMPort As Boolean = True, Optional bPauseResumeCBThread As Boolean = True) As Boolean
        Dim bResult As Boolean = False
        If bPauseResumeCBThread Then
            ' Пауза CB Communication und входим permanent в DoEvents
            setLongTermCommunication()
        End If
        SyncLock padlock
            If strCOMPort = "" Then
                strCOMPort = COMPort
            End If
            If strCOMPort = COMPort And IsCOMPortOpen Then
                closeCOMPortPersistent()
            End If
            For i As Integer = 0 To 5
                If Tools.Utilities.clsTools.startDevConSingleDevice(True, getCOMPortHandler(strCOMPort, False)) Then
                    Exit For
                Else
                    Threading.Thread.Sleep(250)
                End If
            Next
            For i As Integer = 0 To 6
                Threading.Thread.Sleep(250)
                If Tools.Utilities.clsTools.startDevConSingleDevice(False, getCOMPortHandler(strCOMPort, False)) Then
                    bResult = True
                    Exit For
                End If
            Next
            If bReopenCOMPort Then
                DontOpenCOMPort = False
                openCOMPort(False)
            End If
        End SyncLock
        If bPauseResumeCBThread Then
            ' CB Communication fortsetzen und Deep sleep aufheben
            releaseLongTermCommunication()
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Switches the active port without opening it. All controlboxes are disconnected and the port
    ''' closed, the check thread gets a not-connected status, the new name is stored and the GUI is
    ''' refreshed. The final resume with GotoDisconnect restarts the thread that the PAUSE
    ''' disconnect left paused.
    ''' </summary>
    Public Sub setActiveCOMPort(ByVal strCOMPort As String)
        disconnectControlbox(enCCThreadHandling.PAUSE, True)
        CommunicationHelper.CommHigh.ConnectionCheckThread.updateCommStatusInfo(New SConnectedDeviceInfo(False, GarroVik.Communication.Base.DataTypes.EDeviceConnectionType.ACKERMANN, ""))
        COMPort = strCOMPort
        Call SessionData.updateGUIDisplayUpdate(New GUICommunication.clsDisplayUpdateInfo(GUICommunication.clsDisplayUpdateInfo.enDisplayUpdateScope.CONNECTEDCONTROLBOXINFO_CHANGED))
        ' CB Communication fortsetzen
        CommunicationHelper.CommHigh.ConnectionCheckThread.resume_CBCommunication(enConnectionState.GotoDisconnect)
    End Sub

    Public Sub toggleCOMPortOpenClose()
        ' Static local: it keeps its value between calls and starts as True.
        Static bWasOpen As Boolean = True
        ' Waits up to 5000 ms for the base class padlock0. The toggle runs even if the lock was
        ' not obtained, and Finally releases it only when it was actually taken.
        Dim bCanContinue As Boolean = Threading.Monitor.TryEnter(clsCommunicationBaseHandler.padlock0, 5000)
        Try
            ' is port open
            If IsCOMPortOpen Then
                ' close port
                closeCOMPortPersistent()
                bWasOpen = True
            Else
                ' bWasOpen decides the closed-port case when another application holds the port.
                ' Example: with the port closed, busy elsewhere and bWasOpen True, the first
                ' toggle only closes persistently and sets bWasOpen False. The next toggle then
                ' tries openActiveCOMPort and sets it True again.
                If checkIsCOMPortUsedByOtherApplication() And bWasOpen Then
                    closeCOMPortPersistent()
                    bWasOpen = False
                Else
                    openActiveCOMPort()
                    bWasOpen = True
                End If
            End If
        Finally
            If bCanContinue Then
                Threading.Monitor.Exit(clsCommunicationBaseHandler.padlock0)
            End If
        End Try
    End Sub
#End Region

#Region "ACBConnect"
    Public Overloads Function readAndGetConnectedControlboxVersionInfo(oCCThreadHandling As enCCThreadHandling, Optional ByRef strConfigVersion As String = "") As String
        Dim strHardwareVersion = ""
        pauseCCThreadIfNecessary(oCCThreadHandling)
        ' Reads the first connected controlbox's versions on a pool thread while this thread holds
        ' padlock.
        SyncLock padlock
            Dim strConfigVersionLocal As String = ""
            ' A ByRef parameter cannot be used inside a lambda, so the config version goes through
            ' a local copy. On the 300000 ms (5 min) timeout an empty hardware version is
            ' returned once the task has finished.
            Dim oTask As Task = Task.Run(
                Sub()
                    strHardwareVersion = MyBase.readAndGetConnectedControlboxVersionInfo(FirstConnectedControlboxInfo, strConfigVersionLocal)
                End Sub)
            If Not oTask.Wait(TimeSpan.FromMilliseconds(300000)) Then
                ' This wait has no limit, so the method and the lock both wait for the base call
                ' to end; the timeout only decides whether its hardware version is discarded.
                oTask.Wait()
                strHardwareVersion = ""
            End If
            ' After a timeout this is what the finished task left in the local, which may be empty.
            strConfigVersion = strConfigVersionLocal
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return strHardwareVersion
    End Function

    Public Overloads Function readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional ByRef dictConfigVersion As Dictionary(Of clsConnectedControlboxInfo, String) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Dictionary(Of clsConnectedControlboxInfo, String)
        Dim dictHardwareVersion As New Dictionary(Of clsConnectedControlboxInfo, String)
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            Dim dictConfigVersionLocal As New Dictionary(Of clsConnectedControlboxInfo, String)
            ' The base fills a fresh local dictionary, which then replaces the caller's ByRef
            ' reference. A dictionary passed in is therefore swapped for the new one rather than
            ' filled. A Nothing list is passed to the base unchanged.
            dictHardwareVersion = MyBase.readAndGetConnectedControlboxVersionInfoAllConnectedControlboxList(dictConfigVersionLocal, lstConnectedControlboxInfo)
            dictConfigVersion = dictConfigVersionLocal
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return dictHardwareVersion
    End Function

#End Region

#Region "ACBDisConnect"

    ''' <summary>
    ''' Connects the first connected controlbox. Connect paths resume the thread with the default
    ''' Check4Alive, while the disconnect and alive-check paths below resume with GotoDisconnect.
    ''' </summary>
    Public Overloads Function connectControlbox(oCCThreadHandling As enCCThreadHandling) As enCommunicationErrors
        pauseCCThreadIfNecessary(oCCThreadHandling)
        Dim eResult As enCommunicationErrors
        SyncLock padlock
            eResult = MyBase.connectControlbox(FirstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return eResult
    End Function

    Public Overloads Function connectControlboxAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        pauseCCThreadIfNecessary(oCCThreadHandling)
        Dim eResult As enCommunicationErrors
        SyncLock padlock
            eResult = MyBase.connectControlboxAllConnectedControlboxList(lstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return eResult
    End Function

    Public Overloads Function connectControlbox(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo) As enCommunicationErrors
        pauseCCThreadIfNecessary(oCCThreadHandling)
        Dim eResult As enCommunicationErrors
        SyncLock padlock
            eResult = MyBase.connectControlbox(oConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling)
        Return eResult
    End Function

    ''' <summary>
    ''' Despite the single-box signature, this disconnects through the base list method with no list
    ''' argument.
    ''' </summary>
    Public Overloads Function disconnectControlbox(oCCThreadHandling As enCCThreadHandling, bCloseCOMPort As Boolean) As enCommunicationErrors
        Dim oStopwatch As Stopwatch = New Stopwatch()
        oStopwatch.Start()
        pauseCCThreadIfNecessary(oCCThreadHandling)
        Dim eResult As enCommunicationErrors
        SyncLock padlock
            eResult = MyBase.disconnectControlboxAllConnectedControlboxList(bCloseCOMPort)
        End SyncLock
        ' GotoDisconnect is used whatever eResult is, so a resumed thread always starts from the
        ' disconnect state.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return eResult
    End Function

    Public Overloads Function disconnectControlboxAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, bCloseCOMPort As Boolean, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As enCommunicationErrors
        pauseCCThreadIfNecessary(oCCThreadHandling)
        Dim eResult As enCommunicationErrors
        SyncLock padlock
            eResult = MyBase.disconnectControlboxAllConnectedControlboxList(bCloseCOMPort, lstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return eResult
    End Function

    Public Overloads Function disconnectControlbox(oCCThreadHandling As enCCThreadHandling, oConnectedControlboxInfo As clsConnectedControlboxInfo, bCloseCOMPort As Boolean) As enCommunicationErrors
        pauseCCThreadIfNecessary(oCCThreadHandling)
        Dim eResult As enCommunicationErrors
        SyncLock padlock
            eResult = MyBase.disconnectControlbox(oConnectedControlboxInfo, bCloseCOMPort)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return eResult
    End Function

#End Region

#Region "ACBCheckIsAlive"

    Public Overloads Function checkCBIsAlive(oCCThreadHandling As enCCThreadHandling, Optional oLimitCBClassesCheck As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE) As Boolean
        Dim bResult As Boolean = False
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' Checks the first connected controlbox; as in initControlbox, NONE selects fast mode.
            bResult = MyBase.checkCBIsAlive(MyBase.FirstConnectedControlboxInfo, oCCThreadHandling = enCCThreadHandling.NONE, oLimitCBClassesCheck:=oLimitCBClassesCheck)
        End SyncLock
        ' Resumes toward GotoDisconnect whether or not the controlbox answered.
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return bResult
    End Function

    Public Overloads Function checkCBIsAlive(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean, Optional oLimitCBClassesCheck As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE) As Boolean
        Dim bResult As Boolean = False
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            bResult = MyBase.checkCBIsAlive(MyBase.FirstConnectedControlboxInfo, bFastMode:=bFastMode, oLimitCBClassesCheck:=oLimitCBClassesCheck)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return bResult
    End Function

    Public Overloads Function checkCBIsAliveAllConnectedControlboxList(oCCThreadHandling As enCCThreadHandling, bFastMode As Boolean, Optional oLimitCBClassesCheck As GarroVik.Communication.Base.DataTypes.EDeviceClasses = Communication.Base.DataTypes.EDeviceClasses.NONE, Optional bBreakOnFirstLostDevice As Boolean = False, Optional ByRef lstAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional ByRef lstNotAliveControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing, Optional lstConnectedControlboxInfo As List(Of clsConnectedControlboxInfo) = Nothing) As Boolean
        Dim bResult As Boolean = False
        pauseCCThreadIfNecessary(oCCThreadHandling)
        SyncLock padlock
            ' The ByRef alive and not-alive lists from this method are handed straight to the base
            ' by name, together with the optional list to check.
            bResult = MyBase.checkCBIsAliveAllConnectedControlboxList(bFastMode:=bFastMode, oLimitCBClassesCheck:=oLimitCBClassesCheck, _
                                                                      bBreakOnFirstLostDevice:=bBreakOnFirstLostDevice, _
                                                                      lstAliveControlboxInfo:=lstAliveControlboxInfo, lstNotAliveControlboxInfo:=lstNotAliveControlboxInfo, _
                                                                      lstConnectedControlboxInfo:=lstConnectedControlboxInfo)
        End SyncLock
        resumeCCThreadIfNecessary(oCCThreadHandling, enConnectionState.GotoDisconnect)
        Return bResult
    End Function

#End Region

End Class
End Namespace
