Imports System.Diagnostics
Imports System.Reflection

''' <summary>
''' Runs GarroVikDriveTestClient.exe under Mono as its users do and checks the exit code, which is
''' the absolute value of its enCommunicationErrors result. No ConfigTool.exe and no server are
''' present, so the pipe is never opened.
''' </summary>
Public Class DriveTestClientTests

    ''' <summary>
    ''' Folder of the test assembly, where the built client and its dependencies are expected.
    ''' </summary>
    Private Shared ReadOnly strBinDir As String = Path.GetDirectoryName(GetType(DriveTestClientTests).Assembly.Location)

    ''' <summary>
    ''' Standard output is read to the end before waiting, and the child must then exit within 60 s.
    ''' strOutput is optional for tests that check only the exit code.
    ''' </summary>
    Private Shared Function RunClient(strDir As String, strArguments As String, Optional ByRef strOutput As String = Nothing) As Integer
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(strDir, "GarroVikDriveTestClient.exe") & """ " & strArguments)
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        Using p = Process.Start(psi)
            strOutput = p.StandardOutput.ReadToEnd()
            Assert.True(p.WaitForExit(60000))
            Return p.ExitCode
        End Using
    End Function

    <Fact>
    Public Sub HelpPrintsTheSyntaxAndExitsOK()
        Dim strOutput As String = Nothing
        Assert.Equal(0, RunClient(strBinDir, "/help", strOutput))
        Assert.Contains("/drivetestconfig=", strOutput)
    End Sub

    ''' <summary>
    ''' The expected codes are the absolute values of the client's results with no ConfigTool or
    ''' server present; an empty command line gives 1, and an empty port with a config gives 0.
    ''' </summary>
    <Theory>
    <InlineData("", 1)>
    <InlineData("/port= /drivetestconfig=x.ldt", 0)>
    <InlineData("/errorcodes", 9)>
    <InlineData("/startdtserver", 9)>
    <InlineData("/EXITDTSERVER", 55)>
    <InlineData("/stopmeasurement", 1)>
    <InlineData("/port=COM1 /drivetestconfig=x.ldt", 9)>
    Public Sub ExitCodeWithoutConfigToolOrServer(strArguments As String, iExpected As Integer)
        Assert.Equal(iExpected, RunClient(strBinDir, strArguments))
    End Sub

    <Fact>
    Public Sub ErrorCodesPassesOnConfigToolsExitCode()
        Dim strDir = Path.Combine(Path.GetTempPath(), "dtclient_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strDir)
        Try
            For Each strFile In {"GarroVikDriveTestClient.exe", "GarroVikDriveTestClient.exe.config", "GarroVikNamedPipeHandler.dll"}
                File.Copy(Path.Combine(strBinDir, strFile), Path.Combine(strDir, strFile))
            Next
            ' ConfigTool itself is not in this repository: a script exits with the code it would give.
            Dim strConfigTool = Path.Combine(strDir, "ConfigTool.exe")
            ' The script exits 7 only when its first argument is /errorcodes and 3 otherwise, so a
            ' result of 7 shows the client passed /errorcodes on and returned ConfigTool's exit
            ' code.
            File.WriteAllText(strConfigTool, "#!/bin/sh" & vbLf & "[ ""$1"" = /errorcodes ] && exit 7" & vbLf & "exit 3" & vbLf)
            ' The script needs the execute bit to be started as a program.
            Process.Start("chmod", "+x """ & strConfigTool & """").WaitForExit()
            Assert.Equal(7, RunClient(strDir, "/errorcodes"))
        Finally
            ' The recursive delete removes the copies and the script even when the assertion
            ' failed.
            Directory.Delete(strDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub CommandLineSplitsOnlyBeforeSlashes()
        ' The splitter is private and static, so it is found by reflection on the loaded client
        ' assembly.
        Dim oSplit = Assembly.LoadFrom(Path.Combine(strBinDir, "GarroVikDriveTestClient.exe")).
            GetType("GarroVik.DriveTestClient.StartModule").
            GetMethod("SplitCMDLineParameter", BindingFlags.NonPublic Or BindingFlags.Static)
        ' Spaces inside quoted values and the semicolon stay in their field; the line is split
        ' only where a new slash parameter starts.
        Assert.Equal({"/port=COM1", "/drivetestconfig=""c:\a b.ldt""", "/actuatorsernum=""a;b"""},
                     CType(oSplit.Invoke(Nothing, {"/port=COM1 /drivetestconfig=""c:\a b.ldt"" /actuatorsernum=""a;b""", ""}), String()))
        ' An empty line gives one empty field, not an empty array.
        Assert.Equal({""}, CType(oSplit.Invoke(Nothing, {"", ""}), String()))
    End Sub

End Class
