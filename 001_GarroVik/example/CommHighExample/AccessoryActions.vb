' Actions of the example: accessory parameters, the LOGIClink layers (the LOGIClink dongle stand-in,
' stubs/LOGIClink) and the LOGICpower power supply.
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Accessory
Imports GarroVik.Communication.Base.DataTypes

Public Module AccessoryActions

    ''' <summary>logiclink [version]: on the LOGIClink port (USB-LL0) detects and connects the
    ''' LOGIClink, checks that the parameter definition (as an LLP file holds it; its config version
    ''' given, default the device's) fits the device, downloads two runtime parameters, verifies and
    ''' reads them back, clears the runtime layer and reads them again.</summary>
    Public Sub LogiclinkAction()
        If Not DetectAndConnect(EDeviceClasses.LOGIClink) Then Return
        Dim oInfo As clsConnectedControlboxInfo = Cmd.CommHandler.FirstConnectedControlboxInfo
        Console.WriteLine("  " & oInfo.Controlbox.DeviceType.ToString() & " " & oInfo.ComparableFormattedConfigRevision)

        Dim oDefinition As New GarroVik.ObjectData.LOGIClinkLLParameterDefinition() With {
            .DeviceTypeEn = oInfo.Controlbox.DeviceType,
            .InternalProductVariant = CType(oInfo.Controlbox.ControlboxVersionInfo.ProductVariant, GarroVik.Communication.enInternalProductVariant),
            .ConfigVersion = If(ActionArgs.Length > 0, New Version(ActionArgs(0)), New Version(oInfo.ComparableFormattedConfigRevision))}
        If Not Show("image version", Cmd.SetFirst().CheckLOGIClinkImageVersion(oDefinition).OverallResult.Item1) Then Return

        Dim lstParameters As New List(Of KeyValuePair(Of Integer, Byte())) From {
            New KeyValuePair(Of Integer, Byte())(10, New Byte() {1, 2}), New KeyValuePair(Of Integer, Byte())(11, New Byte() {42})}
        Dim oPacket As SPacketInfo = Nothing
        Show("download", Cmd.SetFirst().DownloadLOGIClinkParameter(LOGIClink.EParameterLayers.RUNTIME_PARAMETER, lstParameters, True, False, oPacket).OverallResult.Item1)
        Show("verify", Cmd.SetFirst().VerifyLOGIClinkParameter(LOGIClink.EParameterLayers.RUNTIME_PARAMETER, lstParameters).OverallResult.Item1)
        UploadRuntimeParameters()
        Show("clear layers", Cmd.SetFirst().ClearLayers(LOGIClink.EParameterLayers.RUNTIME_PARAMETER, False, True).OverallResult.Item1)
        UploadRuntimeParameters()
    End Sub

    ''' <summary>Reads the runtime parameters 10 and 11 back and prints them.</summary>
    Private Sub UploadRuntimeParameters()
        Dim lstRead As List(Of KeyValuePair(Of Integer, Byte())) = Nothing
        Dim oPacket As SPacketInfo = Nothing
        Dim eResult = Cmd.SetFirst().UploadLOGIClinkParameter(LOGIClink.EParameterLayers.RUNTIME_PARAMETER, New List(Of Integer) From {10, 11}, lstRead, oPacket).OverallResult.Item1
        Console.WriteLine("upload: " & eResult.ToString() & String.Concat(lstRead.Select(Function(kvp) ", parameter " & kvp.Key & " = " & BitConverter.ToString(kvp.Value))))
    End Sub

    ''' <summary>powersupply [version]: a LOGICpower on the HS bus of a USB2LOGICdrive adapter on the
    ''' port (COMn). Detects and connects it, reads its parameters, changes the maximum current,
    ''' downloads and verifies them with the EEPROM layout version given (default 1.0.0), reads them
    ''' back.</summary>
    Public Sub PowerSupplyAction()
        Dim oSupply As New ControlBoxSim.SimPowerSupply()
        Using oAdapter As New ControlBoxSim.SimUsb2LogicDrive(New ControlBoxSim.SimControlBox() {}, Port) With {.PowerSupply = oSupply}
            If Not DetectAndConnect(EDeviceClasses.PowerSupply) Then Return
            Console.WriteLine("  " & Cmd.CommHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType.ToString() & " " & Cmd.CommHandler.FirstConnectedControlboxInfo.Controlbox.ControlboxVersionInfo.FirmwareVersion.ToString())
            Dim sParameter As String = Nothing
            If Not Show("upload", Cmd.SetFirst().UploadPowerSupplyParameter(sParameter).OverallResult.Item1) Then Return
            Console.WriteLine("  " & sParameter)
            ' the maximum current (parameter 6, the seventh in the layout, two bytes at image offset 12) set to 45
            Dim aParameter As Byte() = GarroVik.Tools.Utilities.clsConvert.convertHexStringToBytes(sParameter)
            aParameter(12) = 45 : aParameter(13) = 0
            sParameter = GarroVik.Tools.Utilities.clsConvert.convertBytesToHexString(aParameter)
            Dim oLayout As Version = If(ActionArgs.Length > 0, New Version(ActionArgs(0)), New Version(1, 0, 0))
            Show("download", Cmd.SetFirst().DownloadPowerSupplyParameter(sParameter, oLayout, True).OverallResult.Item1)
            Show("verify", Cmd.SetFirst().VerifyPowerSupplyParameter(sParameter, oLayout).OverallResult.Item1)
            Console.WriteLine("power supply maximum current: " & BitConverter.ToUInt16(oSupply.Eeprom(6), 0))
            Cmd.SetAll().DisconnectControlboxCloseCOMPort()
        End Using
    End Sub

End Module
