' Runs the Windows on-screen keyboard (osk.exe) as one shared process and docks its window as a
' full-width strip at the bottom of the working area. show starts the process only when none is
' alive, restyles the window and then places and shows it. hide applies the same placement with a
' hide flag. kill ends the process and clears the field, so the next show starts afresh.
Imports System.Runtime.InteropServices

Namespace Utilities
Public Class clsOnScreenKeyboard

    Private Const GWL_STYLE = -16
    Private Const WS_BORDER = &H800000
    Private Const WS_CHILD = &H40000000

    Private Const HWND_BOTTOM = 1
    Private Const HWND_TOP = &H0

    Private Const SWP_NOSIZE As Integer = &H1
    Private Const SWP_NOMOVE As Integer = &H2
    Private Const SWP_NOZORDER As Integer = &H4
    Private Const SWP_NOREDRAW As Integer = &H8
    Private Const SWP_NOACTIVATE As Integer = &H10
    Private Const SWP_FRAMECHANGED As Integer = &H20
    Private Const SWP_SHOWWINDOW As Integer = &H40
    Private Const SWP_HIDEWINDOW As Integer = &H80
    Private Const SWP_NOCOPYBITS As Integer = &H100
    Private Const SWP_NOOWNERZORDER As Integer = &H200
    Private Const SWP_NOSENDCHANGING As Integer = &H400

    Private Shared oOskProcess As Process

    Public Shared Sub show()

        ' A keyboard the user closed is disposed and cleared here, so the block below starts a new
        ' process instead of positioning a dead handle.
        If oOskProcess IsNot Nothing AndAlso oOskProcess.HasExited Then
            oOskProcess.Dispose()
            oOskProcess = Nothing
        End If

        ' Only the first call, or a call after osk was closed, starts the process; later calls
        ' just show it again and reposition it.
        If oOskProcess Is Nothing Then

            oOskProcess = New Process
            oOskProcess.StartInfo.UseShellExecute = False
            oOskProcess.StartInfo.RedirectStandardOutput = True
            oOskProcess.StartInfo.RedirectStandardError = True
            oOskProcess.StartInfo.CreateNoWindow = True
            oOskProcess.StartInfo.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & System.IO.Path.DirectorySeparatorChar & "osk.exe"
            oOskProcess.StartInfo.Arguments = ""
            oOskProcess.StartInfo.WorkingDirectory = Application.StartupPath
            oOskProcess.Start()
            ' Waiting until osk is idle for input lets it create its main window before
            ' MainWindowHandle is read.
            oOskProcess.WaitForInputIdle()

            ' Writing GWL_STYLE replaces the whole style, leaving only the child and border bits.
            clsOnScreenKeyboard.SetWindowLong(oOskProcess.MainWindowHandle, GWL_STYLE, WS_CHILD Or WS_BORDER)

        End If

        ' 68 = SWP_SHOWWINDOW (64) Or SWP_NOZORDER (4), so the insert-after value 1 is ignored;
        ' with a working area 1080 pixels high, the 350-pixel strip starts at y = 730.
        SetWindowPos(oOskProcess.MainWindowHandle, 1, 0, My.Computer.Screen.WorkingArea.Height - 350, My.Computer.Screen.WorkingArea.Width, 350, 68)
    End Sub

    Public Shared Sub hide()

        ' 132 = SWP_HIDEWINDOW (128) Or SWP_NOZORDER (4). Without a prior show(), oOskProcess is
        ' Nothing and there is no window to hide.
        If oOskProcess Is Nothing Then Return
        SetWindowPos(oOskProcess.MainWindowHandle, 1, 0, My.Computer.Screen.WorkingArea.Height - 350, My.Computer.Screen.WorkingArea.Width, 350, 132)
    End Sub

    Public Shared Sub kill()

        If Not oOskProcess Is Nothing Then
            If oOskProcess.HasExited = False Then
                oOskProcess.Kill()
            End If

            oOskProcess.Dispose()
            oOskProcess = Nothing
        End If

    End Sub

    <DllImport("user32.dll")> Private Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal flags As Integer) As Boolean
    End Function

    <DllImport("user32.dll")> Private Shared Function SetWindowLong(ByVal hWnd As IntPtr, ByVal index As Integer, ByVal value As Integer) As Integer

    End Function
End Class
End Namespace
