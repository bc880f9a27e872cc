' Actions of the example: the production data a tool writes into the box (IU characteristic,
' internal product info, HW calibration data and its shunt calibration).
Imports GarroVik.CommHigh

Public Module ProductionDataActions

    ''' <summary>calibration: detect and connect; write and read back the IU characteristic and the
    ''' internal product info; merge new HW calibration data with the box's ("4*52#": 4 bytes new, 52
    ''' kept); calibrate the shunts of outputs 1 and 2 (factor = ROUND(current*1000;0), evaluated by the
    ''' formula engine, written into the calibration data); read it all again through the command
    ''' handler generation (clsCommHigh); then the mistake: an IU characteristic of 2 bytes.</summary>
    Public Sub CalibrationAction()
        If Not DetectAndConnect(DeviceClasses()) Then Return
        Dim lstRead As List(Of (clsConnectedControlboxInfo, String)) = Nothing

        Show("write IU characteristic", Cmd.SetFirst().WriteIUCharacteristic("0102030405060708090A0B0C0D0E0F10").OverallResult.Item1)
        If Show("read IU characteristic", Cmd.SetFirst().ReadIUCharacteristic(lstRead).OverallResult.Item1) Then Console.WriteLine("  " & lstRead.Single().Item2)
        Show("write internal product info", Cmd.SetFirst().WriteInternalProductInfo("0021000300000021").OverallResult.Item1)
        If Show("read internal product info", Cmd.SetFirst().ReadInternalProductInfo(lstRead, False).OverallResult.Item1) Then Console.WriteLine("  " & lstRead.Single().Item2)

        If Show("read HW calibration data", Cmd.SetFirst().ReadHWCalibrationData(lstRead).OverallResult.Item1) Then Console.WriteLine("  " & lstRead.Single().Item2)
        Show("merge HW calibration data (4*52#)", Cmd.SetFirst().MergeWriteHWCalibrationData(New String("A"c, 112), "4*52#").OverallResult.Item1)
        Dim aAddresses = {New CommData.SRelaisAndMosfetAddresses("1F0;1F2;1F4;200"), New CommData.SRelaisAndMosfetAddresses("1F0;1F2;1F4;202")}
        Show("shunt calibration of outputs 1, 2", Cmd.SetFirst().doShuntCalibration({"1", "2"}, aAddresses, "ROUND(?*1000;0)", New CommData.SShuntCalibrationData(-10, 0, 3, 0, False)).OverallResult.Item1)
        Cmd.SetAll().DisconnectControlboxCloseCOMPort()

        ' the same box through the command handler generation
        Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
        oHandler.setCOMPort(Port)
        Try
            If Not Show("detect (CMD handler)", oHandler.initControlboxOpenPort()) Then Return
            oHandler.connectControlbox(False)
            Dim strData As String = ""
            If Show("readHWCalibData", oHandler.readHWCalibData(strData)) Then Console.WriteLine("  " & strData)
            If Show("readIUCharacteristic", oHandler.readIUCharacteristic(strData)) Then Console.WriteLine("  " & strData)
            ' the mistake: 2 bytes where the box takes 16
            Console.WriteLine("writeIUCharacteristic(""0102""): " & oHandler.writeIUCharacteristic("0102").ToString())
        Finally
            oHandler.disconnectControlbox(True)
        End Try
    End Sub

End Module
