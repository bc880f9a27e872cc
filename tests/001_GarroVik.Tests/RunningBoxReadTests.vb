Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Reads of a running UART box through the example program (CommHighExample, the simulated box
''' behind the port, in its own process as the pty needs): its bootloader version and diagnosis data.
''' </summary>
Public Class RunningBoxReadTests

    Private Shared Function RunExample(ParamArray args As String()) As (Code As Integer, Output As String)
        Dim sFolder As String = Path.GetDirectoryName(GetType(RunningBoxReadTests).Assembly.Location)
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
    Public Sub BootloaderVersionOfARunningBoxIsReadByBothGenerations()
        ' the box holds no ID 0x02, so both reads fall back to its 4-byte bootloader version (ID 0x06: 1.4.0)
        Dim r = RunExample("COM21", "blversion")
        Assert.Contains("bootloader version: OK" & vbLf & "  1.4.0", r.Output)
        Assert.Contains("handler bootloader version: ok" & vbLf & "  1.4.0", r.Output)
        Assert.Equal(0, r.Code)
    End Sub

    <Fact>
    Public Sub DiagnosisDataOfAUartBoxIsGeneratedAndSaved()
        ' clsCommHigh's command handler: images, ID items and the fault log (read with the box's firmware version) into an LDD file
        Dim r = RunExample("COM21", "diagnosis")
        Assert.Contains("diagnosis data: OK" & vbLf & "  image 512 bytes", r.Output)
        Assert.Contains("diagnosis.ldd: OK", r.Output)
        Assert.Contains("clear fault memory: OK", r.Output)
        Assert.Equal(0, r.Code)
    End Sub

    <Fact>
    Public Sub IdItemsAreReadUnderTheBoxNumbersByBothGenerations()
        ' firmware version, displayed name (written and read back), production data, EEPROM defect flag, diagnosis data
        Dim r = RunExample("COM21", "idreads")
        Assert.Contains("handler firmware version: ok" & vbLf & "  2.5.1793", r.Output)
        Assert.Contains("handler displayed name: ok" & vbLf & "  SIM-DMS", r.Output)
        Assert.Contains("handler write and verify displayed name: ok" & vbLf & "handler displayed name: ok" & vbLf & "  SIM-RENAMED", r.Output)
        Dim sHex As String = r.Output.Split({"handler production data: "}, StringSplitOptions.None)(1).Split(ChrW(10))(0)
        Assert.Equal(32, sHex.Length)
        Assert.Contains("handler EEPROM defect check: OK" & vbLf & "handler ID data summary: OK", r.Output)
        Assert.Contains("EEPROM defect check: OK", r.Output)
        Assert.Contains("production data: OK" & vbLf & "  " & sHex, r.Output)
        Assert.Contains("diagnosis data: OK" & vbLf & "  image 512 bytes", r.Output)
        Assert.Equal(0, r.Code)

        ' a box whose data flash cannot be erased: both generations refuse it
        r = RunExample("COM21", "idreads", "eeprombug")
        Assert.Contains("handler EEPROM defect check: No_TransferDataAllowed_EEPROMProcessorBugDataFlashNotErasable", r.Output)
        Assert.Contains(vbLf & "EEPROM defect check: WriteDataError", r.Output)
        Assert.DoesNotContain("diagnosis data", r.Output)
        Assert.Equal(2, r.Code)
    End Sub

End Class
