' Actions of the example: the bootloader version a running box reports in its ID data.
Imports GarroVik.CommHigh

Public Module BootloaderVersionActions

    ''' <summary>
    ''' blversion: detect and connect the box, read its bootloader version through CommCMD
    ''' (ReadBootloaderVersion), then through clsCommHigh's command handler (readBLVersion).
    ''' </summary>
    Public Sub BootloaderVersionAction()
        If Not Show("detect", Cmd.InitControlboxOpenPort(False, DeviceClasses())) Then Return
        Show("connect", Cmd.SetFirst().ConnectControlbox().OverallResult.Item1)
        Dim lstVersion As List(Of (clsConnectedControlboxInfo, Version)) = Nothing
        If Show("bootloader version", Cmd.SetFirst().ReadBootloaderVersion(lstVersion).OverallResult.Item1) Then Console.WriteLine("  " & lstVersion.Single().Item2.ToString())
        Cmd.SetAll().DisconnectControlboxCloseCOMPort()

        Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
        oHandler.COMPort = Port
        Try
            If Not (Show("handler detect", oHandler.initControlboxOpenPort()) AndAlso Show("handler connect", oHandler.connectControlbox(False))) Then Return
            Dim oVersion As Version = Nothing
            If Show("handler bootloader version", oHandler.readBLVersion(oVersion)) Then Console.WriteLine("  " & oVersion.ToString())
        Finally
            oHandler.disconnectControlbox(True)
        End Try
    End Sub

End Module
