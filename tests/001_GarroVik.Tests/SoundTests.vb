Imports System.Diagnostics

''' <summary>
''' The audible result signal: the example program (its own process, as a program start sets the
''' result sounds) sets the volume and plays the sounds; under Mono winmm.dll is mapped to the
''' stand-in mixer (stubs/WinMM), which reports the volume word it gets.
''' </summary>
Public Class SoundTests

    <Fact>
    Public Sub VolumeReachesTheWaveMixerForBothChannels()
        Dim oStart As New ProcessStartInfo("mono", "CommHighExample.exe COM9 sound 50 --nobox") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True,
            .WorkingDirectory = IO.Path.GetDirectoryName(GetType(SoundTests).Assembly.Location)}
        Dim strOut As String
        Using oProcess As Process = Process.Start(oStart)
            Dim oErr = oProcess.StandardError.ReadToEndAsync()
            strOut = oProcess.StandardOutput.ReadToEnd()
            Assert.True(oProcess.WaitForExit(60000))
            Assert.True(oProcess.ExitCode = 0, strOut & oErr.Result)
        End Using
        Dim lstVolumes = strOut.Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) l.StartsWith("winmm:")).ToList()
        ' 50 % of the program's setting, then 100 % with each variant
        Assert.Equal("winmm: wave output volume left 32768, right 32768", lstVolumes.First())
        Assert.Equal(4, lstVolumes.Count)
        Assert.All(lstVolumes.Skip(1), Sub(l) Assert.Equal("winmm: wave output volume left 65535, right 65535", l))
    End Sub

End Class
