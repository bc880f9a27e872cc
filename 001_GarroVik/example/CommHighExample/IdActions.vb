' Actions of the example: the box's ID data, version, displayed name and production data.
Imports GarroVik.CommHigh

Public Module IdActions

    ''' <summary>id: connect, then the ID sweep (all IDs the box answers), firmware version and displayed name.</summary>
    Public Sub IdAction()
        If Not Show("detect", Cmd.InitControlboxOpenPort(False, DeviceClasses())) Then Return
        Dim strInfo As String = ""
        Show("ID data", Cmd.UploadFirstControlboxInfo(strInfo).OverallResult.Item1)
        Console.WriteLine(strInfo)
        Dim lstVersion As List(Of (clsConnectedControlboxInfo, Version)) = Nothing
        If Show("firmware version", Cmd.SetFirst().ReadIDFWVersion(lstVersion).OverallResult.Item1) Then Console.WriteLine("  " & lstVersion.Single().Item2.ToString())
        Dim lstName As List(Of (clsConnectedControlboxInfo, String)) = Nothing
        If Show("displayed name", Cmd.SetFirst().ReadDisplayedControlboxName(lstName).OverallResult.Item1) Then Console.WriteLine("  " & lstName.Single().Item2)
    End Sub

End Module
