' Actions of the example: reads of a running box's ID data (bootloader version, firmware version,
' displayed name, production data, EEPROM defect flag) and its diagnosis data, in both generations.
Imports GarroVik.CommHigh

Public Module RunningBoxReadActions

    ''' <summary>
    ''' blversion: detect and connect the box, read its bootloader version through CommCMD
    ''' (ReadBootloaderVersion), then through clsCommHigh's command handler (readBLVersion).
    ''' </summary>
    Public Sub BootloaderVersionAction()
        If Not DetectAndConnect(DeviceClasses()) Then Return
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

    ''' <summary>
    ''' idreads [eeprombug]: clsCommHigh's command handler reads the firmware version, the displayed
    ''' name (then writes, verifies and reads it again), the production data, the EEPROM defect flag and the ID data summary;
    ''' then CommCMD the EEPROM defect flag, the production data and the diagnosis data.
    ''' eeprombug: the box reports the data flash defect (ID 0x4B = 1), which both generations refuse (the job stops).
    ''' </summary>
    Public Sub IdReadsAction()
        Box?.Tick()
        If Box IsNot Nothing Then Box.IdData(&H4B) = New Byte() {CByte(If(ActionArgs.Contains("eeprombug"), 1, 0))}
        Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
        oHandler.COMPort = Port
        Try
            If Not (Show("handler detect", oHandler.initControlboxOpenPort()) AndAlso Show("handler connect", oHandler.connectControlbox(False))) Then Return
            Dim oVersion As Version = Nothing
            If Show("handler firmware version", oHandler.readIDFWVersion(oVersion)) Then Console.WriteLine("  " & oVersion.ToString())
            Dim strName As String = ""
            If Show("handler displayed name", oHandler.readControlboxName(strName)) Then Console.WriteLine("  " & strName)
            Show("handler write and verify displayed name", oHandler.writeAndVerifyDisplayedControlboxName("SIM-RENAMED"))
            If Show("handler displayed name", oHandler.readControlboxName(strName)) Then Console.WriteLine("  " & strName)
            Dim strSerial As String = "", strHex As String = ""
            oHandler.readIDProductionDataParsed(strSerial, strHex)
            Console.WriteLine("handler production data: " & strHex)
            Show("handler EEPROM defect check", oHandler.readHasControlboxEEPROMProcessorBugDataFlashNotErasable())
            ' not activated here: the summary of a box other than an Ethernet one then holds no entry, only its network serial is read
            Dim dictSummary As Dictionary(Of clsConnectedControlboxInfo, clsCommunicationCMDHandler.SControlboxIDDataSummary) = Nothing
            Show("handler ID data summary", oHandler.uploadControlboxIDDataSummary(Session, False, dictSummary))
        Finally
            oHandler.disconnectControlbox(True)
        End Try

        If Not DetectAndConnect(DeviceClasses()) Then Return
        If Not Show("EEPROM defect check", Cmd.SetFirst().ReadHasControlboxEEPROMProcessorBugDataFlashNotErasable().OverallResult.Item1) Then Return
        Dim lstProduction As List(Of (clsConnectedControlboxInfo, (String, String, String))) = Nothing
        If Show("production data", Cmd.SetFirst().ReadProductionDataParsed(lstProduction).OverallResult.Item1) Then Console.WriteLine("  " & lstProduction.Single().Item2.Item3)
        Dim lstDiagnosis As List(Of (clsConnectedControlboxInfo, GarroVik.ObjectData.clsDiagnosisDataFile)) = Nothing
        If Show("diagnosis data", Cmd.SetFirst().UploadAndGenerateDiagnosisData(lstDiagnosis).OverallResult.Item1) Then
            Dim oDiagnosis As GarroVik.ObjectData.clsDiagnosisDataFile = lstDiagnosis.Single().Item2
            Console.WriteLine("  image " & oDiagnosis.BinaryImage.Length & " bytes, ID items " & oDiagnosis.DiagnosisCBInfoDataList.Count & ", production data " & oDiagnosis.ProductionData)
        End If
    End Sub

End Module
