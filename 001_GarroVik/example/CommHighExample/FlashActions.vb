' Actions of the example: firmware flashed through the box's LD bootloader (stubs/ControlBoxSim/SimBootloaderLD.cs).
Imports ControlBoxSim
Imports GarroVik.CommHigh

Public Module FlashActions

    ''' <summary>flash file.hex: a UART box with the LD bootloader and no application yet. Loads and
    ''' parses the firmware file (Intel hex with its app header) into CommData's flashers, opens the
    ''' port, finds the bootloader and reads its version, flashes (pages written, the box starts the
    ''' new application) and compares what the box holds with the image.</summary>
    Public Sub FlashAction()
        If ActionArgs.Length = 0 Then
            Console.WriteLine("usage: CommHighExample.exe COMn flash <file.hex>")
            Failed = True
            Return
        End If
        ' a box whose flash holds no application yet: it sits in its LD bootloader
        Dim oBootloader As New SimLDBootloader() With {.Active = True}
        If Box IsNot Nothing Then Box.Bootloader = oBootloader
        If ActionArgs.Contains("handler") Then
            HandlerFlashAction(oBootloader)
            Return
        End If
        If Not Show("load " & IO.Path.GetFileName(ActionArgs(0)), Cmd.CommHandler.CommData.LoadAndParseFlashHexFile(ActionArgs(0)).Item1) Then Return
        Console.WriteLine("  image version " & Cmd.CommHandler.CommData.GetFlashImageFWRev().ToString())
        Show("open", Cmd.OpenCOMPort() = 0)
        If Not Show("bootloader", Cmd.InitBootloader(GarroVik.Communication.Base.DataTypes.EBootloaderClasses.LD__R8C_STM32_FM4_STM8)) Then Return
        Dim lstVersion As List(Of (clsConnectedControlboxInfo, (String, String))) = Nothing
        If Show("bootloader version", Cmd.SetFirst().GetBootloaderVersionInfo(lstVersion).OverallResult.Item1) Then
            For Each oItem In lstVersion
                Console.WriteLine("  " & oItem.Item2.Item1 & " " & oItem.Item2.Item2)
            Next
        End If
        Show("flash", Cmd.SetFirst().FlashFirmware(False, False, False).OverallResult.Item1)
        ' what the device should hold: the image over its flash (erased bytes after the image's end)
        Dim aImage As Byte() = Cmd.CommHandler.CommData.Flasher(0).FlashImageParser.FlashData.FlashImageData
        Dim aExpected As Byte() = Enumerable.Range(0, oBootloader.Flash.Length).Select(Function(i) If(i < aImage.Length, aImage(i), CByte(&HFF))).ToArray()
        Console.WriteLine("device: " & If(oBootloader.Active, "in its bootloader", "runs its application") & ", pages programmed " & oBootloader.PagesProgrammed &
                          ", flash CRC " & oBootloader.FlashCrc.ToString("X4") & ", image CRC " & SimBootloader.Crc16(aExpected, 0, aExpected.Length, &HFFFFUS).ToString("X4"))
    End Sub

    Private Sub HandlerFlashAction(oBootloader As SimLDBootloader)
        Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
        oHandler.COMPort = Port
        If Not Show("load " & IO.Path.GetFileName(ActionArgs(0)), oHandler.loadAndParseFlashHexFile(ActionArgs(0))) Then Return
        Show("open", oHandler.openCOMPort() = 0)
        If Not Show("bootloader", oHandler.initBootloader()) Then Return
        Dim sVersion As String = ""
        Console.WriteLine("  " & oHandler.getBootloaderVersionInfo(sVersion) & " " & sVersion)
        Show("flash", oHandler.flashFirmwareProduction(True))
        Console.WriteLine("device: " & If(oBootloader.Active, "in its bootloader", "runs its application") & ", pages programmed " & oBootloader.PagesProgrammed)
    End Sub

End Module
