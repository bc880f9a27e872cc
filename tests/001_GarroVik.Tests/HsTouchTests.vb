Imports System.Diagnostics
Imports System.IO

''' <summary>
''' CommHigh's HS-Touch handset parameters through the example program (CommHighExample), which puts the
''' simulated handset on the HS bus of a USB2LOGICdrive adapter on the port; the example runs in its own
''' process (the pseudo-terminal needs the modem-line stand-in preloaded).
''' </summary>
Public Class HsTouchTests

    Private Shared Function RunExample(ParamArray args As String()) As (Code As Integer, Output As String)
        Dim sFolder As String = Path.GetDirectoryName(GetType(HsTouchTests).Assembly.Location)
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
    Public Sub HandsetParametersAreWrittenFromAFileAndVerified()
        Dim r = RunExample("COM22", "hstouch")
        Assert.Contains("HSTOUCH 1.7.2", r.Output)
        Assert.Contains("family TOUCH, structure 1.7.0, data CA0200011414786402", r.Output)
        Assert.Contains("load hstouch.lpt: OK" & vbLf & "download: OK" & vbLf & "verify: OK" & vbLf & "handset ARROW_UP: [30,20]", r.Output)
        ' the command handler reads what CommCMD wrote, writes back the parameters first read and verifies them
        Assert.Contains("data CA0200011E14786402", r.Output)
        Assert.Contains("handler verify: OK" & vbLf & "handset ARROW_UP: [20,20]", r.Output)
        Assert.Equal(0, r.Code)

        ' the saved file against a handset that holds other parameters: both generations report the difference
        r = RunExample("COM22", "hstouch", "hstouch.lpt")
        Assert.Contains("verify: eCommParameterMismatch", r.Output)
        Assert.Contains("handler verify: ERR_FILE_INCONSISTENCY", r.Output)
        Assert.DoesNotContain("download", r.Output)
        Assert.Equal(2, r.Code)

        ' no handset on the adapter's bus
        r = RunExample("COM22", "hstouch", "--nobox")
        Assert.Contains("detect: failed", r.Output)
        Assert.Equal(2, r.Code)
    End Sub

End Class
