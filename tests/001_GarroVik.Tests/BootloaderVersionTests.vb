Imports System.Diagnostics
Imports System.IO

''' <summary>
''' The bootloader version a running box reports in its ID data, read through the example program
''' (CommHighExample, the simulated UART box behind the port, in its own process as the pty needs).
''' </summary>
Public Class BootloaderVersionTests

    Private Shared Function RunExample(ParamArray args As String()) As (Code As Integer, Output As String)
        Dim sFolder As String = Path.GetDirectoryName(GetType(BootloaderVersionTests).Assembly.Location)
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

End Class
