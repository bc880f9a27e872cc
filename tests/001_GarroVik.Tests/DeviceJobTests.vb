Imports System.Diagnostics
Imports System.IO

''' <summary>
''' CommHigh's dongle, accessory and flashing jobs through the example program (CommHighExample),
''' which puts the simulated box behind the port named. UART ports are pseudo-terminals that Mono's
''' SerialPort opens only with the modem-line stand-in preloaded, so the example runs in its own process.
''' </summary>
Public Class DeviceJobTests

    Private Shared Function RunExample(ParamArray args As String()) As (Code As Integer, Output As String)
        Dim sFolder As String = Path.GetDirectoryName(GetType(DeviceJobTests).Assembly.Location)
        Dim oStart As New ProcessStartInfo("mono", "CommHighExample.exe " & String.Join(" ", args)) With {
            .WorkingDirectory = sFolder, .UseShellExecute = False, .RedirectStandardOutput = True}
        oStart.EnvironmentVariables("LD_PRELOAD") = Path.Combine(sFolder, "libptyserial.so")
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        Using p As Process = Process.Start(oStart)
            Dim sOutput As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return (p.ExitCode, sOutput)
        End Using
    End Function

    <Fact>
    Public Sub DongleIsParametrizedVerifiedAndReadBack()
        Dim r = RunExample("COM21", "dongle")
        Assert.Contains("dongle connected: OK", r.Output)
        Assert.Contains("parametrize: OK", r.Output)
        Assert.Contains("verify: OK", r.Output)
        Assert.Contains("dongle revision 0, device COMPACTneo, config 1.2.3, format DF_Binary", r.Output)
        ' the parameter image written with the dongle data is committed to the box
        Assert.Contains("box parameter 0x10: 42", r.Output)
        Assert.Equal(0, r.Code)

        ' the same job through clsCommHigh's command handler, the dongle data built from the parameter file
        r = RunExample("COM21", "dongle", "handler")
        Assert.Contains("dongle connected: ok", r.Output)
        Assert.Contains("parametrize: OK", r.Output)
        Assert.Contains("verify: OK", r.Output)
        Assert.Contains("box parameter 0x10: 42", r.Output)

        ' no dongle plugged in: the check stops the job
        r = RunExample("COM21", "dongle", "nodongle")
        Assert.Contains("dongle connected: E_COMM_DONGLE_IS_NOT_CONNECTED_ERR", r.Output)
        Assert.DoesNotContain("parametrize", r.Output)
        Assert.Equal(2, r.Code)
    End Sub

    <Fact>
    Public Sub FirmwareIsFlashedThroughTheBootloader()
        Dim r = RunExample("COM21", "flash", "firmware/app_stm32.hex")
        Assert.Contains("load app_stm32.hex: OK", r.Output)
        Assert.Contains("bootloader version: OK", r.Output)
        Assert.Contains("Bootloader 1.4.0", r.Output)
        Assert.Contains("flash: OK", r.Output)
        ' the box left its bootloader holding the image
        Assert.Contains("device: runs its application, pages programmed 7", r.Output)
        Dim sImage As String = r.Output.Substring(r.Output.IndexOf("image CRC ") + 10, 4)
        Assert.Contains("flash CRC " & sImage, r.Output)
        Assert.Equal(0, r.Code)

        ' the same through clsCommHigh's command handler (initBootloader, getBootloaderVersionInfo, flashFirmwareProduction)
        r = RunExample("COM21", "flash", "firmware/app_stm32.hex", "handler")
        Assert.Contains("Bootloader 1.4.0", r.Output)
        Assert.Contains("flash: OK", r.Output)
        Assert.Contains("device: runs its application, pages programmed 7", r.Output)

        ' a record whose checksum does not fit: the file is refused before the port is opened
        r = RunExample("COM21", "flash", "firmware/app_stm32_corrupt.hex")
        Assert.Contains("load app_stm32_corrupt.hex: Pilot_failed_timeout", r.Output)
        Assert.DoesNotContain("open", r.Output)
        Assert.Equal(2, r.Code)
    End Sub

    <Fact>
    Public Sub LogiclinkLayerParametersAreWrittenVerifiedAndCleared()
        Dim r = RunExample("USB-LL0", "logiclink")
        Assert.Contains("image version: OK", r.Output)
        Assert.Contains("verify: OK", r.Output)
        Assert.Contains("upload: OK, parameter 10 = 01-02, parameter 11 = 2A", r.Output)
        ' the cleared runtime layer holds the parameters no more
        Assert.Contains("clear layers: OK" & vbLf & "upload: ERR_COMM_COMMUNICATION_UPLOAD_SINGLE_PARAMETER", r.Output)
        Assert.Equal(0, r.Code)

        ' a parameter definition of another config version is refused before anything is written
        r = RunExample("USB-LL0", "logiclink", "2.0")
        Assert.Contains("image version: eWrongParameterStructureVersion", r.Output)
        Assert.DoesNotContain("download", r.Output)
    End Sub

    <Fact>
    Public Sub PowerSupplyParametersAreDownloadedAndVerified()
        Dim r = RunExample("COM21", "powersupply")
        Assert.Contains("LOGICpower 1.0.3", r.Output)
        Assert.Contains("upload: OK", r.Output)
        Assert.Contains("download: OK", r.Output)
        Assert.Contains("verify: OK", r.Output)
        Assert.Contains("power supply maximum current: 45", r.Output)
        Assert.Equal(0, r.Code)

        ' an EEPROM layout the power supply does not have: nothing is written
        r = RunExample("COM21", "powersupply", "2.0")
        Assert.Contains("download: E_COMM_POWER_SUPPLY_WRITE_ERR", r.Output)
        Assert.Contains("power supply maximum current: 40", r.Output)
        Assert.Equal(2, r.Code)
    End Sub

End Class
