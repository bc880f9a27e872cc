Imports ControlBoxSim
Imports GarroVik.CommHigh

''' <summary>
''' Parameter images (global, adaptive, factory), S0 reset and restart through clsCommHigh's command
''' handler, made with 012's session as a program start makes it, against a simulated box on LIN1.
''' </summary>
Public Class SimBoxImageTests : Implements IDisposable

    ''' <summary>
    ''' A new SimControlBox for each test instance, since xUnit builds the class afresh for every
    ''' test. The assertions read its EEPROM, ID data and reset counters after each handler call.
    ''' </summary>
    Private ReadOnly oBox As New SimControlBox(0, &H11223344UI)
    ''' <summary>
    ''' Taken from a clsCommHigh built on a fresh session and connected by the constructor, so every
    ''' test starts with one box on LIN1 already connected.
    ''' </summary>
    Private ReadOnly oHandler As clsCommunicationCMDHandler

    ''' <summary>
    ''' The box is attached to the simulated bus before the port is opened, so
    ''' initControlboxOpenPort finds it. A failing assertion here fails the test before its body
    ''' runs.
    ''' </summary>
    Public Sub New()
        SimLinBus.Attach(oBox)
        oHandler = New clsCommHigh(New GarroVik.clsSessionData()).CommunicationCMDHandler
        oHandler.COMPort = "LIN1"
        Assert.True(oHandler.initControlboxOpenPort())
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.connectControlbox(False))
    End Sub

    ''' <summary>
    ''' Disconnects while the box is still on the bus, so the handler can reach it as it closes.
    ''' Attach with no boxes then leaves the bus empty for the next test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        oHandler.disconnectControlbox(True)
        SimLinBus.Attach()
    End Sub

    <Fact>
    Public Sub GlobalImageIsDownloadedCommittedAndVerified()
        ' the box's room for the global parameters is the image size
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.uploadImage())
        ' uploadImage fills EpromImage with the box's whole EEPROM, and xUnit compares the two
        ' arrays element by element.
        Assert.Equal(oBox.Eeprom, oHandler.EpromImage)
        oHandler.EpromImage(&H10) = 42
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.downloadImage(True, True, False))
        Assert.Equal(42, oBox.Eeprom(&H10))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.verifyImage())
        ' who parametrized the box went to its ID data, not into the image
        Assert.True(oBox.IdData.ContainsKey(&H1C) AndAlso oBox.IdData.ContainsKey(&H1D))
        ' The byte at 0x1C must still be 28 × 7 = 196 (masked to a byte), so the ID data stored
        ' under key 0x1C did not land in the EEPROM at that offset.
        Assert.Equal(CByte((&H1C * 7) And &HFF), oBox.Eeprom(&H1C))
    End Sub

    <Fact>
    Public Sub ValueOutsideTheBoxLimitsIsNotCommitted()
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.uploadImage())
        ' 150 at 0x10 is beyond the box's limits for that parameter, so the download reports an
        ' error and the box keeps its 50.
        oHandler.EpromImage(&H10) = 150
        Assert.NotEqual(GarroVik.enCommunicationErrors.OK, oHandler.downloadImage(True, True, False))
        Assert.Equal(50, oBox.Eeprom(&H10))
        ' Verify fails because the handler's image still holds 150 while the box holds 50.
        Assert.NotEqual(GarroVik.enCommunicationErrors.OK, oHandler.verifyImage())
    End Sub

    <Fact>
    Public Sub AdaptiveAndFactoryImagesAreDownloadedAndVerified()
        ' The size is the box's EEPROM length, so the adaptive upload covers the same span the
        ' later assertions compare.
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.uploadAdaptiveImage(oBox.Eeprom.Length))
        ' A copy, so edits to aAdaptive never touch the handler's own image buffer.
        Dim aAdaptive As Byte() = CType(oHandler.EpromImage.Clone(), Byte())
        aAdaptive(&H11) = 99
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.downloadAdaptiveImage(aAdaptive))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.verifyAdaptiveImage(aAdaptive))
        Assert.Equal(99, oBox.Eeprom(&H11))

        ' Copied from the adaptive image, so the factory image differs from it only at 0x11 (99
        ' there, 33 here). The final failed verify relies on that single difference.
        Dim aFactory As Byte() = CType(aAdaptive.Clone(), Byte())
        aFactory(&H11) = 33
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.downloadFactoryImage(aFactory))
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.verifyFactoryImage(aFactory))
        Assert.Equal(33, oBox.Eeprom(&H11))
        ' an image that differs from the box's does not verify
        Assert.NotEqual(GarroVik.enCommunicationErrors.OK, oHandler.verifyFactoryImage(aAdaptive))
    End Sub

    <Fact>
    Public Sub MetadataReadErrorsReachTheCallersDictionary()
        Dim dictMetadata As Dictionary(Of clsConnectedControlboxInfo, List(Of GarroVik.ObjectData.clsMetadataElement)) = Nothing
        Dim dictErrors As New Dictionary(Of clsConnectedControlboxInfo, GarroVik.enCommunicationErrors)
        ' The bus is emptied after the constructor connected the box, so the read fails and
        ' exactly one error entry is expected, for that one connected box.
        SimLinBus.Attach()
        Assert.NotEqual(GarroVik.enCommunicationErrors.OK, oHandler.readMetadataAllConnectedControlboxList(dictMetadata, dictErrors))
        Assert.Single(dictErrors)
    End Sub

    <Fact>
    Public Sub S0ResetAndRestartReachTheBox()
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.sendS0ResetCMDAllConnectedControlboxList())
        ' Exactly one S0 reset, as the box is new for this test.
        Assert.Equal(1, oBox.S0Resets)
        ' The reset count is read just before the restart, because the test does not assume what
        ' the count is after connecting.
        Dim iResets As Integer = oBox.Resets
        Assert.Equal(GarroVik.enCommunicationErrors.OK, oHandler.sendRestartDeviceCMD())
        Assert.Equal(iResets + 1, oBox.Resets)
    End Sub

    ''' <summary>A box of a device type the factory read lets through but holds no factory layout for.</summary>
    Private Class StsBox : Inherits GarroVik.Communication.Base.CB.ControlBox
        Public Sub New()
            MyBase.New(GarroVik.Communication.Base.DataTypes.EDeviceClasses.None, GarroVik.Communication.Base.DataTypes.EDevice.STS, "STS")
        End Sub
    End Class

    <Fact>
    Public Sub FactoryDataOfAnStsBoxIsNotSupported()
        ' The STS box is passed as the explicit list of boxes, so the call sees only this one
        ' unsupported device.
        Dim oInfo As New clsConnectedControlboxInfo(New StsBox(), New GarroVik.clsSessionData())
        Dim dictData As Dictionary(Of clsConnectedControlboxInfo, Tuple(Of Version, Dictionary(Of Integer, Decimal))) = Nothing
        Dim dictErrors As Dictionary(Of clsConnectedControlboxInfo, GarroVik.enCommunicationErrors) = Nothing
        Assert.Equal(GarroVik.enCommunicationErrors.CB_FUNCTION_NOT_ALLOWED_NOT_SUPPORTED_CB,
                     oHandler.uploadFactoryImageAllConnectedControlboxListConfigVersionIndependend(dictData, False, dictErrors, New List(Of clsConnectedControlboxInfo) From {oInfo}))
        ' dictData starts as Nothing and must come back empty rather than Nothing, so the call
        ' creates the result dictionary even when no box yields data.
        Assert.Empty(dictData)
    End Sub

    ''' <summary>The example in its own process (a UART box on a pseudo-terminal needs the modem-line stand-in preloaded).</summary>
    Private Shared Function Example(ParamArray args As String()) As String
        ' The example program and libptyserial.so are looked for next to the test assembly.
        Dim strFolder As String = IO.Path.GetDirectoryName(GetType(SimBoxImageTests).Assembly.Location)
        ' xvfb-run -a starts the program under a virtual X display on a free server number, so it
        ' can run on a machine with no screen.
        Dim oStart As New ProcessStartInfo("xvfb-run", "-a mono CommHighExample.exe " & String.Join(" ", args)) With {
            .WorkingDirectory = strFolder, .UseShellExecute = False, .RedirectStandardOutput = True}
        oStart.EnvironmentVariables("LD_PRELOAD") = IO.Path.Combine(strFolder, "libptyserial.so")
        ' MONO_IOMAP=all lets Mono resolve Windows-style paths, ignoring case and backslashes.
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(oStart)
            ' Output is read to its end before WaitForExit, so a full pipe buffer cannot block the
            ' child while the test waits for it.
            Dim strOutput As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return strOutput
        End Using
    End Function

    <Fact>
    Public Sub SingleParameterIsWrittenCommittedAndVerifiedOnAUartBox()
        Dim strOutput As String = Example("COM12", "single", "32", "1234")
        Assert.Contains("download and commit: OK", strOutput)
        Assert.Contains("verify: OK", strOutput)
        ' 1234 is 0x4D2, which appears as four little-endian bytes D2 04 00 00 at offset 32.
        Assert.Contains("box at 32: D2 04 00 00", strOutput)
        ' 150 at 0x10 is outside the box's limits: the commit is refused, the box keeps its value
        strOutput = Example("COM12", "single", "16", "150")
        Assert.Contains("download and commit: FailedWriteCommit", strOutput)
        Assert.Contains("box at 16: 32 78", strOutput)
    End Sub

End Class
