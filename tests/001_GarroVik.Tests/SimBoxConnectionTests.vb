Imports ControlBoxSim
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.Wrapper.DataTypes

''' <summary>
''' CommHigh's port list, port open/close, connection, alive check, connection-check thread and ID
''' reads, as a program start makes them (012's session, CommCMD/CommGUI on LIN1), against a
''' simulated box on the BabyLIN stand-in's bus.
''' </summary>
Public Class SimBoxConnectionTests : Implements IDisposable

    ''' <summary>
    ''' Each test gets a fresh simulated box, shared by the constructor, the tests and Dispose.
    ''' </summary>
    Private ReadOnly oBox As New SimControlBox(0, &H11223344UI)
    Private ReadOnly oCmd As CommCMD

    Public Sub New()
        ' The box goes on the bus before the CommCMD for LIN1 exists; Dispose calls Attach again
        ' with no box.
        SimLinBus.Attach(oBox)
        ' The port is not opened here; each test opens or connects it itself.
        oCmd = New CommCMD(New GarroVik.clsSessionData(), "LIN1", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Running in Dispose, the disconnect and close happen even when a test's assert fails.
        oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        SimLinBus.Attach()
    End Sub

    <Fact>
    Public Sub PortListHasTheBabyLinAndPortsOpenAndClose()
        ' The port list is acquired with the WMI_PnPEntity detection method before LIN1 is looked
        ' up in it.
        Ports.PortDetectionMethod = EPortDetectionMethod.WMI_PnPEntity
        Ports.AcquireAvailableCOMPorts()
        Assert.True(Ports.IsCOMPortAvailable("LIN1"))

        ' OpenCOMPort gives 0 when the port opens and -1 for a port that is not present, as the
        ' XYZ9 case below shows.
        Assert.Equal(0, oCmd.OpenCOMPort())
        Assert.True(oCmd.CommHandler.IsCOMPortOpen)
        oCmd.CloseCOMPort()
        Assert.False(oCmd.CommHandler.IsCOMPortOpen)

        ' a port this machine does not have
        Dim oMissing As New CommCMD(New GarroVik.clsSessionData(), "XYZ9", False)
        Assert.Equal(-1, oMissing.OpenCOMPort())
        Assert.False(oMissing.CommHandler.IsCOMPortOpen)
    End Sub

    <Fact>
    Public Sub ToggleClosesThePortAndOpensItAgain()
        Assert.Equal(0, oCmd.OpenCOMPort())
        ' On the open port the first toggle closes it.
        oCmd.SetAll().ToggleCOMPortOpenClose()
        Assert.False(oCmd.CommHandler.IsCOMPortOpen)
        ' a port the busy check finds in use is closed once more before the toggle opens it
        For i As Integer = 1 To 2
            If oCmd.CommHandler.IsCOMPortOpen Then Exit For
            oCmd.SetAll().ToggleCOMPortOpenClose()
        Next
        Assert.True(oCmd.CommHandler.IsCOMPortOpen)
    End Sub

    <Fact>
    Public Sub ConnectedBoxIsAliveUntilItFallsSilent()
        Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ConnectControlbox().OverallResult.Item1)
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().CheckCBIsAlive(False).OverallResult.Item1)
        oBox.Answering = False
        ' Once the box stops answering, the same alive check must report something other than OK.
        Assert.NotEqual(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().CheckCBIsAlive(False).OverallResult.Item1)
    End Sub

    <Fact>
    Public Sub CheckThreadReportsTheBoxAndItsLoss()
        ' Reports come from the check thread, so a concurrent queue passes them to the test
        ' thread.
        Dim lstReports As New Concurrent.ConcurrentQueue(Of List(Of SConnectedDeviceInfo))
        ' Drains every queued report and returns True at the first list with a matching device;
        ' otherwise it sleeps 100 ms and tries again for up to 15 s. Lists taken before a match
        ' are dropped, but those queued after it stay for the next wait.
        Dim fnWaitFor = Function(fnMatch As Func(Of SConnectedDeviceInfo, Boolean)) As Boolean
                            Dim oWatch As Stopwatch = Stopwatch.StartNew()
                            While oWatch.ElapsedMilliseconds < 15000
                                Dim lst As List(Of SConnectedDeviceInfo) = Nothing
                                While lstReports.TryDequeue(lst)
                                    If lst.Any(fnMatch) Then Return True
                                End While
                                Threading.Thread.Sleep(100)
                            End While
                            Return False
                        End Function
        ' the start's setting for taking every box (the session has no box database)
        CommBase.IsRecognitionOfAllCBAllowed = True
        Dim oGui As New CommGUI(New GarroVik.clsSessionData(), "LIN1", True)
        Try
            oGui.CommHandler.ConnectionCheckThread.addInfoCOMStatusDelegate(Sub(lst) lstReports.Enqueue(lst))
            ' The box must be reported as connected, with a name and version ending in 2.5.1 and
            ' valid branding.
            Assert.True(fnWaitFor(Function(o) o.Connection AndAlso o.DisplayNameAndVersion.EndsWith("2.5.1") AndAlso Not o.InvalidBranding))
            oBox.Answering = False
            ' After silence, a report must show the box without connection and with connection
            ' type NONE.
            Assert.True(fnWaitFor(Function(o) Not o.Connection AndAlso o.DeviceInfo.ConnectionType = EDeviceConnectionType.NONE))
        Finally
            oGui.CommHandler.ConnectionCheckThread.StopCBCheckThread()
            CommBase.IsRecognitionOfAllCBAllowed = False
        End Try
    End Sub

    <Fact>
    Public Sub IdSweepVersionAndNameAreReadFromTheBoxIds()
        ' The name is padded with zeros to 30 bytes; the read at the end must still return just
        ' "SIM-DMS".
        oBox.IdData(&H18) = Text.Encoding.ASCII.GetBytes("SIM-DMS".PadRight(30, ChrW(0)))
        Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
        Dim strInfo As String = Nothing
        ' Only the port is initialised here; ConnectControlbox is not called before this read.
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.UploadFirstControlboxInfo(strInfo).OverallResult.Item1)
        ' the production information (ID 0x10), as the item table shows it
        Assert.Contains(String.Join(" ", oBox.IdData(&H10).Take(16)), strInfo)

        Dim lstVersion As List(Of (clsConnectedControlboxInfo, Version)) = Nothing
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ReadIDFWVersion(lstVersion).OverallResult.Item1)
        Dim aApp As Byte() = oBox.IdData(&H0)
        ' Major is byte 0, minor byte 1, and the build is bytes 2 and 3 low byte first: bytes
        ' {2,5,1,7} would give 2.5.(7*256+1) = 2.5.1793.
        Assert.Equal(New Version(aApp(0), aApp(1), aApp(3) * 256 + aApp(2)), lstVersion.Single().Item2)

        Dim lstName As List(Of (clsConnectedControlboxInfo, String)) = Nothing
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ReadDisplayedControlboxName(lstName).OverallResult.Item1)
        Assert.Equal("SIM-DMS", lstName.Single().Item2)
    End Sub

    <Fact>
    Public Sub IdSweepFilesNoIdThatWasReadAsFailed()
        Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ConnectControlbox().OverallResult.Item1)
        ' Item1 holds the read elements, and Item2 maps each XCP error code to the IDs that failed
        ' with it; both are filled through the ByRef argument.
        Dim oResult As (List(Of GarroVik.CBCommunicationDataElement.IDataElement), Dictionary(Of GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPErrorPacketCode, List(Of ECBIDData))) = Nothing
        oCmd.CommHandler.GetCBIDData(oCmd.CommHandler.FirstConnectedControlboxInfo, (True, False, Nothing), oResult)
        ' the version is read (see above), so no failure list holds it
        Assert.DoesNotContain(ECBIDData.APP_VERSION, oResult.Item2.Values.SelectMany(Function(l) l))
    End Sub

End Class
