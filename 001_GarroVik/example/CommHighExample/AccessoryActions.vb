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
        If Not Show("detect", Cmd.InitControlboxOpenPort(False, EDeviceClasses.LOGIClink)) Then Return
        Show("connect", Cmd.SetFirst().ConnectControlbox().OverallResult.Item1)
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

End Module
