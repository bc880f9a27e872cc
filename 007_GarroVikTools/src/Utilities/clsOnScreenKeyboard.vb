' Starts the Windows on-screen keyboard osk.exe from the system folder as a child process, then
' shows, hides or ends its window through the Win32 SetWindowLong and SetWindowPos calls. The
' process object lives in one shared field. show creates it on first use or after it has exited,
' hide only changes visibility, and kill ends the process and clears the field so the next show
' starts a new one.
#Region "References"
Imports System.Runtime.InteropServices
Imports System.Threading.Thread
Imports System.Security
Imports Microsoft.Win32
Imports System.Diagnostics
Imports System.IO
#End Region


Namespace Utilities

    ''' <summary>
    ''' Diese Klasse öffnet eine Bildschirmtastatur unter Windows, ohne dass sich der Dialog in den Vordergrund drängt.
    ''' </summary>
    Public Class clsOnScreenKeyboard

#Region "Declarations"
	''' <summary>
	''' API Deklarationen
	''' </summary>
        Const GWL_STYLE = -16
        Const WS_BORDER = &H800000
        Const WS_CHILD = &H40000000
        Const HWND_BOTTOM = 1
        Const HWND_TOP = 0
        Const SWP_NOSIZE = &H1
        Const SWP_NOMOVE = &H2
        Const SWP_NOZORDER = &H4
        Const SWP_NOREDRAW = &H8
        Const SWP_NOACTIVATE = &H10
        Const SWP_FRAMECHANGED = &H20
        Const SWP_SHOWWINDOW = &H40
        Const SWP_HIDEWINDOW = &H80
        Const SWP_NOCOPYBITS = &H100
        Const SWP_NOOWNERZORDER = &H200
        Const SWP_NOSENDCHANGING = &H400

        ''' <summary>
        ''' Nothing until show starts osk and again after kill; show also resets it when the process
        ''' has exited on its own.
        ''' </summary>
        Private Shared oOskProcess As Process

        Private Declare Function SetWindowPos Lib "user32.dll" (ByVal hWnd As IntPtr, _
            ByVal hWndInsertAfter As Integer, _
            ByVal X As Integer, _
            ByVal Y As Integer, _
            ByVal cx As Integer, _
            ByVal cy As Integer, _
            ByVal flags As Integer) As Boolean
        Private Declare Function SetWindowLong Lib "user32.dll" (ByVal hWnd As IntPtr, _
            ByVal index As Integer, _
            ByVal value As Integer) As Integer

#End Region

#Region "Konstruktor / Destruktor"
#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Eine Bildschirmtastatur anzeigen
        ''' </summary>
        Public Shared Sub show()

            ' A process that was closed outside this class is disposed here, so the block below
            ' starts a fresh one instead of using a dead window handle.
            If oOskProcess IsNot Nothing AndAlso oOskProcess.HasExited Then
                oOskProcess.Dispose()
                oOskProcess = Nothing
            End If

            ' Only the first call, or a call after osk was closed, starts the process. Later calls
            ' just show the existing window again and place it.
            If oOskProcess Is Nothing Then
                oOskProcess = New Process()
                oOskProcess.StartInfo.UseShellExecute = False
                oOskProcess.StartInfo.RedirectStandardOutput = True
                oOskProcess.StartInfo.RedirectStandardError = True
                oOskProcess.StartInfo.CreateNoWindow = True 'don't show console
                oOskProcess.StartInfo.FileName = Environment.GetFolderPath(Environment.SpecialFolder.System) & Path.DirectorySeparatorChar & "osk.exe"
                oOskProcess.StartInfo.Arguments = ""
                oOskProcess.StartInfo.WorkingDirectory = Application.StartupPath
                oOskProcess.Start()
                ' MainWindowHandle is only usable once the window exists, so the style and
                ' position calls wait until osk is idle for input.
                oOskProcess.WaitForInputIdle()

                SetWindowLong(oOskProcess.MainWindowHandle, GWL_STYLE, WS_BORDER Or WS_CHILD)
            End If

            ' Docks the window along the bottom of the working area at full width and 350 pixels
            ' high. With a 1920 x 1040 working area it goes to y = 690 at 1920 x 350. SWP_NOZORDER
            ' makes SetWindowPos ignore HWND_BOTTOM, so the z-order stays unchanged.
            SetWindowPos(oOskProcess.MainWindowHandle, HWND_BOTTOM, 0, My.Computer.Screen.WorkingArea.Height - 350, My.Computer.Screen.WorkingArea.Width, 350, SWP_NOZORDER Or SWP_SHOWWINDOW)

        End Sub

        ''' <summary>
        ''' Eine Bildschirmtastatur verstecken
        ''' </summary>
        Public Shared Sub hide()

            If oOskProcess Is Nothing Then
                Return
            End If

            ' Uses the same geometry as show, so only SWP_HIDEWINDOW differs. Before the first
            ' show there is no process and nothing is done.
            SetWindowPos(oOskProcess.MainWindowHandle, HWND_BOTTOM, 0, My.Computer.Screen.WorkingArea.Height - 350, My.Computer.Screen.WorkingArea.Width, 350, SWP_NOZORDER Or SWP_HIDEWINDOW)

        End Sub

        ''' <summary>
        ''' Die Bildschirmtastatur beenden
        ''' </summary>
        Public Shared Sub kill()

            If oOskProcess Is Nothing Then
                Return
            End If

            ' Kill is called only while osk is still running; the object is disposed and cleared
            ' in either case.
            If Not oOskProcess.HasExited Then
                oOskProcess.Kill()
            End If

            oOskProcess.Dispose()
            oOskProcess = Nothing

        End Sub

#End Region


#Region "Events"
#End Region


#Region "Properties"
#End Region


End Class
End Namespace
