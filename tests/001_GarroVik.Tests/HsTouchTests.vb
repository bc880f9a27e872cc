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

    ''' <summary>A handset of the HSB0 family's B02 kind (none is simulated; its structure version is 0.0.0.0).</summary>
    Private Class B02Handset : Inherits GarroVik.Communication.Base.CB.ControlBox
        Public Sub New()
            MyBase.New(GarroVik.Communication.Base.DataTypes.EDeviceClasses.None, GarroVik.Communication.Base.DataTypes.EDevice.IXDALIN_HS_B02, "B02")
        End Sub
    End Class

    <Fact>
    Public Sub HandsetParametersOfAnotherStructureVersionAreNotWrittenToAB02Handset()
        Dim oHandler As GarroVik.CommHigh.clsCommunicationCMDHandler = New GarroVik.CommHigh.clsCommHigh(New GarroVik.clsSessionData()).CommunicationCMDHandler
        Dim oInfo As New GarroVik.CommHigh.clsConnectedControlboxInfo(New B02Handset(), New GarroVik.clsSessionData())
        Dim oParameter As New GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.STouchParameter(GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.EnDeviceFamily.TOUCH_UI, "1.7.0", "CA02")
        Assert.Equal(GarroVik.enCommunicationErrors.ERR_DIFFERENT_REVISION,
                     oHandler.downloadHSTouchParameterAllConnectedControlboxList(oParameter, Nothing, New List(Of GarroVik.CommHigh.clsConnectedControlboxInfo) From {oInfo}))
    End Sub

End Class
