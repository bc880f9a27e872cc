Imports System.IO

Namespace Utilities

''' <summary>
''' Small application helpers used by the exception reports and the callers of this library.
''' </summary>
Public Class clsTools

    ''' <summary>
    ''' Ends the running application at once (no Windows Forms shutdown).
    ''' </summary>
    Public Shared Sub killApp()
        Process.GetCurrentProcess().Kill()
    End Sub

    Public Shared Sub setWaitCursor(ByVal bWait As Boolean)
        Application.UseWaitCursor = bWait
        Cursor.Current = If(bWait, Cursors.WaitCursor, Cursors.Default)
    End Sub

    ''' <summary>
    ''' Saves a screenshot of the primary screen as &lt;startup path&gt;&lt;strName&gt;_&lt;time&gt;.png and returns
    ''' the file written, or "" when the capture fails.
    ''' </summary>
    Public Shared Function takeAndGetScreenshot(ByVal strName As String) As String
        Try
            Return clsGraphic.takeScreenshotPrivate(clsSysInfo.getStartupPath(True) & strName & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss"))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The colour as HTML text "#RRGGBB".
    ''' </summary>
    Public Shared Function getHTMLColor(ByVal oColor As Color) As String
        Return String.Format("#{0:X2}{1:X2}{2:X2}", oColor.R, oColor.G, oColor.B)
    End Function

    ''' <summary>
    ''' Shortens a text longer than intMaxLength to that length: dblHeadRatio of the kept characters
    ''' come from the start, the rest from the end, joined by strElipsis ("abcdefghij", 6, 0.5, "..":
    ''' "ab..ij").
    ''' </summary>
    Public Shared Function shortenToElipsisString(ByVal strText As String, ByVal intMaxLength As Integer, ByVal dblHeadRatio As Double, ByVal strElipsis As String) As String
        If strText Is Nothing OrElse strText.Length <= intMaxLength Then Return strText
        Dim intKeep As Integer = Math.Max(0, intMaxLength - strElipsis.Length)
        Dim intHead As Integer = CInt(Math.Floor(intKeep * dblHeadRatio))
        Return strText.Substring(0, intHead) & strElipsis & strText.Substring(strText.Length - (intKeep - intHead))
    End Function

    Public Shared Sub waitMS(ByVal intMilliseconds As Integer)
        Threading.Thread.Sleep(intMilliseconds)
    End Sub

    ''' <summary>
    ''' Disables (bStop) or enables again all devices of the Windows class "Ports" (COM/LPT) through
    ''' devcon.exe in the startup folder, so their drivers are re-enumerated. False when devcon.exe is
    ''' not there, cannot be started or reports an error.
    ''' </summary>
    Public Shared Function startDevConAllPorts(ByVal bStop As Boolean) As Boolean
        Return runDevCon(If(bStop, "disable", "enable") & " =Ports")
    End Function

    ''' <summary>
    ''' As startDevConAllPorts for the one device with the PNP device ID strDeviceID.
    ''' </summary>
    Public Shared Function startDevConSingleDevice(ByVal bStop As Boolean, ByVal strDeviceID As String) As Boolean
        If String.IsNullOrEmpty(strDeviceID) Then Return False
        Return runDevCon(If(bStop, "disable", "enable") & " """ & strDeviceID & """")
    End Function

    Private Shared Function runDevCon(ByVal strArguments As String) As Boolean
        Dim strDevCon As String = Path.Combine(System.Windows.Forms.Application.StartupPath, "devcon.exe")
        If Not File.Exists(strDevCon) Then Return False
        Try
            Dim oStart As New ProcessStartInfo(strDevCon, strArguments)
            oStart.UseShellExecute = False
            oStart.CreateNoWindow = True
            Using oProcess As Process = Process.Start(oStart)
                If Not oProcess.WaitForExit(30000) Then Return False
                Return oProcess.ExitCode = 0
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

End Namespace
