Imports ControlBoxSim
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.DataTypes

' the simulated LIN bus and the BabyLIN adapter are one per process
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' CommHigh's command handler (CommCMD over the port's CommBase from LockManager) against a
''' simulated control box on the BabyLIN stand-in's LIN bus (port LIN1), created with a session.
''' </summary>
Public Class SimBoxJobTests : Implements IDisposable

    ''' <summary>
    ''' A fresh simulated box for each test instance. The tests read its EEPROM, ID data and
    ''' Connected flag.
    ''' </summary>
    Private ReadOnly oBox As New SimControlBox(0, &H11223344UI)

    Public Sub New()
        ' Each test builds its own CommCMD or GUI handler, so the constructor only puts the box on
        ' the bus. Tests that need an empty bus call Attach() again.
        SimLinBus.Attach(oBox)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        SimLinBus.Attach()
    End Sub

    <Fact>
    Public Sub ConnectsReadsProductionDataAndDisconnects()
        Dim oCmd As New CommCMD(New GarroVik.clsSessionData(), "LIN1", False)
        Try
            ' Opening the port also detects the boxes on the bus, so it returns False when none
            ' answers (see NoBoxOnTheBusIsNotDetected).
            Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
            ' SetFirst selects the first detected box for the command, and OverallResult.Item1
            ' carries the overall error code.
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().ConnectControlbox().OverallResult.Item1)
            Assert.True(oBox.Connected)
            Dim lstData As List(Of (clsConnectedControlboxInfo, String)) = Nothing
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.ReadProductionData(lstData).OverallResult.Item1)
            ' Production data comes back as the box's ID data under key 0x10, each byte as two
            ' upper-case hex digits; for example, bytes 0A FF give "0AFF". Single also requires
            ' exactly one box in the result.
            Assert.Equal(String.Concat(oBox.IdData(&H10).Select(Function(b) b.ToString("X2"))), lstData.Single().Item2)
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.DisconnectControlboxCloseCOMPort().OverallResult.Item1)
            Assert.False(oBox.Connected)
        Finally
            ' SetAll in Finally disconnects every box and closes the port even when an assertion
            ' above threw, so the next test can open LIN1 again.
            oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Try
    End Sub

    <Fact>
    Public Sub FactoryImageIsCommittedToTheParameterMemory()
        Dim oCmd As New CommCMD(New GarroVik.clsSessionData(), "LIN1", False)
        Try
            Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
            ' A copy of the box's own EEPROM with one byte changed, so only 0x10 differs from what
            ' the box already holds.
            Dim aImage As Byte() = CType(oBox.Eeprom.Clone(), Byte())
            aImage(&H10) = 42
            Dim lstCommit As List(Of (clsConnectedControlboxInfo, GarroVik.Communication.Base.CB.ControlBoxXCP.EXCPCommitErrors)) = Nothing
            ' No connect call comes before the download; the command runs on the box selected by
            ' SetFirst right after the port is opened.
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oCmd.SetFirst().DownloadFactoryImage(aImage, lstCommit).OverallResult.Item1)
            Assert.Equal(42, oBox.Eeprom(&H10))
        Finally
            oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Try
    End Sub

    <Fact>
    Public Sub KillIDCodesWithoutAFlashImageIsRefused()
        Dim oCmd As New CommCMD(New GarroVik.clsSessionData(), "LIN1", False)
        Try
            Assert.True(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
            ' Refused with FlashImageNotLoadedError because no flash image was loaded into the
            ' command first.
            Assert.Equal(GarroVik.enCommunicationErrors.FlashImageNotLoadedError, oCmd.SetFirst().SendKillIDCodeBootloaderCommand().OverallResult.Item1)
        Finally
            oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Try
    End Sub

    <Fact>
    Public Sub NoBoxOnTheBusIsNotDetected()
        ' Empties the bus that the constructor filled, before any port is opened.
        SimLinBus.Attach()
        Dim oCmd As New CommCMD(New GarroVik.clsSessionData(), "LIN1", False)
        Try
            Assert.False(oCmd.InitControlboxOpenPort(False, EDeviceClasses.XCPOnLINDevices))
        Finally
            ' Cleanup runs on this path too, after the failed init.
            oCmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Try
    End Sub

    <Fact>
    Public Sub GuiHandlerReportsAnInitWithNoBoxOnTheBus()
        SimLinBus.Attach()
        Dim oHandler = New clsCommHigh(New GarroVik.clsSessionData()).CommunicationGUIHandler
        oHandler.COMPort = "LIN1"
        Try
            ' initControlbox returns False with no box on the bus, the same result CommCMD's
            ' InitControlboxOpenPort gives.
            Assert.False(oHandler.initControlbox(clsCommunicationGUIHandler.enCCThreadHandling.NONE, False, EDeviceClasses.XCPOnLINDevices))
        Finally
            oHandler.disconnectControlbox(clsCommunicationGUIHandler.enCCThreadHandling.NONE, True)
        End Try
    End Sub

    ''' <summary>Runs a GUI-handler call on its own task; it must return within a minute (the handler waits five).</summary>
    Private Shared Function Within(Of T)(fCall As Func(Of T)) As T
        Dim oCall As Task(Of T) = Task.Run(fCall)
        Assert.True(oCall.Wait(TimeSpan.FromMinutes(1)), "the call did not return")
        Return oCall.Result
    End Function

    <Fact>
    Public Sub GuiHandlerWritesAndReadsTheFactoryImage()
        Dim oHandler = New clsCommHigh(New GarroVik.clsSessionData()).CommunicationGUIHandler
        Dim NONE = clsCommunicationGUIHandler.enCCThreadHandling.NONE
        oHandler.COMPort = "LIN1"
        Try
            Assert.True(oHandler.initControlbox(NONE, False, EDeviceClasses.XCPOnLINDevices))
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.connectControlbox(NONE))
            Dim aImage As Byte() = CType(oBox.Eeprom.Clone(), Byte())
            aImage(&H10) = 42
            ' Routed through Within because these handler calls can wait up to the handler's five
            ' minutes.
            Assert.Equal(GarroVik.enCommunicationErrors.OK, Within(Function() oHandler.downloadFactoryImage(NONE, aImage)))
            Assert.Equal(42, oBox.Eeprom(&H10))
            ' VB array bounds are inclusive, so aRead holds 0x20 = 32 bytes, enough to cover
            ' offset 0x10.
            Dim aRead(&H1F) As Byte
            Assert.Equal(GarroVik.enCommunicationErrors.OK, Within(Function() oHandler.readFactoryDataFromCB(NONE, aRead)))
            Assert.Equal(42, aRead(&H10))
            ' the list write writes the caller's data to each box, to be committed after
            aImage(&H11) = 33
            Dim dictWritten As Dictionary(Of clsConnectedControlboxInfo, Integer) = Nothing
            ' A copy goes in, so aImage stays intact for the comparison below. The returned 484 is
            ' the same length the EEPROM comparison then checks.
            Assert.Equal(484, Within(Function() oHandler.writeFactoryDataToCBAllConnectedControlboxList(NONE, CType(aImage.Clone(), Byte()), True, dictWritten)))
            ' The list write only writes; this separate call commits what was written to each box.
            Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.commitWrittenFactoryDataToCBAllConnectedControlboxList(NONE))
            Assert.Equal(aImage.Take(484), oBox.Eeprom.Take(484))
        Finally
            ' Disconnect also runs inside Within, so a hang during cleanup cannot stall the run.
            Within(Function() oHandler.disconnectControlbox(NONE, True))
        End Try
    End Sub

End Class
