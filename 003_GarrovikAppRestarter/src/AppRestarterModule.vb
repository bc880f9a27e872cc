Imports System.IO
Imports Microsoft.Win32

Module AppRestarterModule

    ' variables are stored as members of this module

    ' for passing command line arguments
    Private strCommandLine As String
    ' path to application being launched
    Friend strExePath As String
    ' do we attempt to elevate via runas?
    Private bAdminRequired As Boolean = False

    Sub Main()
        Try
            ' split the argument string between exePath, arguments and adminRequired
            Dim args As String()
            ' Expected form is path|arguments|true, e.g. C:\a.exe|-x 1|true. No part can itself
            ' contain a pipe, and parts after the third are ignored.
            args = Split(Command(), "|")
            strExePath = args(0)
            If args.Length > 1 Then
                strCommandLine = args(1)
                If args.Length > 2 Then
                    ' Only the text true, in any case, asks for elevation.
                    bAdminRequired = args(2).ToLower = "true"
                End If
            Else
                strCommandLine = ""
            End If

            ' if app path not provided, exit with errorlevel 1 (cancel)
            If strExePath = "" Then
                Environment.Exit(1)
            End If

            Dim pi As New System.Diagnostics.ProcessStartInfo(strExePath)
            pi.Arguments = strCommandLine
            ' The runas verb only takes effect through the shell, so this must stay True.
            pi.UseShellExecute = True
            If Not (isAdmin()) And bAdminRequired Then
                pi.Verb = "runas"
            End If

            ' Does not wait for the launched program; this helper ends right after.
            System.Diagnostics.Process.Start(pi)
        Catch ex As System.ComponentModel.Win32Exception
            ' Also raised when the user declines the elevation prompt.
            MsgBox("Could not start process: " & vbCrLf & strExePath & vbCrLf & "File not found or insufficient user rights!")
            Environment.Exit(1)
        Catch ex As System.Exception
            MsgBox("General error occured while starting process: " & vbCrLf & strExePath & vbCrLf & "(" & ex.Message & ")")
            Environment.Exit(1)
        End Try
    End Sub

    ' is this Windows Vista or higher (Vista = 6)
    Friend Function isVistaOrHigher() As Boolean
        Return (Environment.OSVersion.Version.Major >= 6)
    End Function

    ' return T/F if current user has admin rights
    Friend Function isAdmin() As Boolean
        Dim identity As System.Security.Principal.WindowsIdentity
        identity = System.Security.Principal.WindowsIdentity.GetCurrent()
        Dim principal As System.Security.Principal.WindowsPrincipal
        principal = New System.Security.Principal.WindowsPrincipal(identity)
        Return (principal.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator))
    End Function

End Module
