Imports System.Diagnostics

Public Class AppRestarterTests

    ''' <summary>
    ''' Runs the restarter under Mono with its path quoted, waits up to 30 s, then returns the exit
    ''' code.
    ''' </summary>
    Private Shared Function RunRestarter(arguments As String) As Integer
        Dim exe = Path.Combine(Path.GetDirectoryName(GetType(AppRestarterTests).Assembly.Location), "GarrovikAppRestarter.exe")
        Dim psi As New ProcessStartInfo("mono", """" & exe & """ " & arguments)
        psi.UseShellExecute = False
        Using p = Process.Start(psi)
            p.WaitForExit(30000)
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub StartsThePathWithItsArguments()
        Dim marker = Path.Combine(Path.GetTempPath(), "restarter_" & Guid.NewGuid().ToString("N"))
        ' The argument is one pipe-separated string: the first field is the program to start and
        ' the second its argument. Here touch creates the marker file.
        Assert.Equal(0, RunRestarter("/usr/bin/touch|" & marker & "|false"))
        ' The file is polled for up to 10 s, since the restarter's exit alone does not show that
        ' touch has already run.
        Dim deadline = DateTime.Now.AddSeconds(10)
        While Not File.Exists(marker) AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.True(File.Exists(marker))
        File.Delete(marker)
    End Sub

    <Fact>
    Public Sub EmptyPathExitsWithCancel()
        ' An empty path gives exit code 1.
        Assert.Equal(1, RunRestarter(""))
    End Sub

End Class
