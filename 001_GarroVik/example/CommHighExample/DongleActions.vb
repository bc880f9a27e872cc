' Actions of the example: the parametrization dongle plugged into a UART box (stubs/ControlBoxSim/SimDongle.cs).
Imports ControlBoxSim
Imports GarroVik.CommHigh
Imports GarroVik.ObjectData

Public Module DongleActions

    ''' <summary>dongle [handler] [nodongle]: a COMPACTneo box on the UART port with a dongle plugged in
    ''' (none with nodongle). Detects and connects the box, checks that a dongle is connected, parametrizes
    ''' it (dongle data built from the session's box type and firmware, written and read back, then the
    ''' parameter image written and committed), verifies dongle data and image, reads and parses the
    ''' dongle data. With handler the same job runs through clsCommHigh's command handler, which builds
    ''' the dongle data from the parameter file the program loaded.</summary>
    Public Sub DongleAction()
        If Box IsNot Nothing Then
            Box.IdData(&H19) = New Byte() {&H15, 0}     ' internal product type: a COMPACTneo (takes a dongle)
            If Not ActionArgs.Contains("nodongle") Then Box.PlugDongle(New SimDongle())
        End If
        If ActionArgs.Contains("handler") Then
            HandlerDongleAction()
            Return
        End If
        If Not DetectAndConnect(DeviceClasses()) Then Return
        ' the program's setting under which boxes are asked for their dongle
        CommBase.LegacyDeviceDetection = True
        If Not Show("dongle connected", Cmd.SetFirst().CheckIsDongleConnected(False).OverallResult.Item1) Then Return

        Cmd.CommHandler.CommData.EpromImage = SelectBoxAndImage(Cmd.CommHandler.FirstConnectedControlboxInfo)
        Show("parametrize", Cmd.SetFirst().ParametrizeDongle(True, True, False, False).OverallResult.Item1)
        Show("verify", Cmd.SetFirst().VerifyDongleParameterFileAndDongleData(False).OverallResult.Item1)
        Dim oData As clsCommunicationBaseHandler.SDongleData = Nothing
        If Show("read", Cmd.SetFirst().ReadDongleDataImage(oData).OverallResult.Item1) Then
            Console.WriteLine("  dongle revision " & oData.DongleVersion & ", device " & oData.DeviceType.ToString() & ", config " & oData.ConfigVersion.ToString() &
                              ", format " & oData.DongleFomat.ToString())
        End If
        Console.WriteLine("box parameter 0x10: " & Box.Eeprom(&H10))
    End Sub

    Private Sub HandlerDongleAction()
        Dim oHandler As clsCommunicationCMDHandler = ConnectedHandler()
        If oHandler Is Nothing Then Return
        CommBase.LegacyDeviceDetection = True
        If Not Show("dongle connected", oHandler.checkIsDongleConnected(False)) Then Return

        Dim aImage As Byte() = SelectBoxAndImage(oHandler.FirstConnectedControlboxInfo)
        ' the parameter file the program loaded (LPF): box type, config revision, build, name, branding, image
        Session.XMLZipFileHandler.ParameterFile = New GarroVik.SQLDBXMLStore.clsXmlZipFileHandler.clsParameterFile() With {
            .ControlboxTypeEn = oHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType, .ConfigRevision = "1.2.3", .BuildNr = 7,
            .DisplayedControlboxName = "DESK-1", .BrandingID = &HFF, .EEPROMImage = aImage, .FilePath = New GarroVik.Tools.Utilities.SFilePath("desk-1.lpf")}
        oHandler.EpromImage = aImage
        Show("parametrize", oHandler.parametrizeDongle(True, True, False))
        Show("verify", oHandler.verifyDongleParameterFileAndDongleData())
        Console.WriteLine("box parameter 0x10: " & Box.Eeprom(&H10))
    End Sub

    ''' <summary>What a program has selected before it parametrizes: the box type with its firmware and
    ''' image size (the session's database); returns the parameter image (its parameter file; here the
    ''' box's image with the parameter at 0x10 changed to 42).</summary>
    Private Function SelectBoxAndImage(oInfo As clsConnectedControlboxInfo) As Byte()
        Dim oFirmware As New clsFirmware() With {.ConfigRevision = "1.2.3"}
        Dim oControlbox As New clsControlbox() With {.DeviceTypeEn = oInfo.Controlbox.DeviceType,
                                                     .EpromImageSize = Box.Eeprom.Length, .FirmwareList = New List(Of clsFirmware) From {oFirmware}}
        Session.ControlboxListAll = New List(Of clsControlbox) From {oControlbox}
        Session.ControlboxList = Session.ControlboxListAll
        Dim aImage As Byte() = CType(Box.Eeprom.Clone(), Byte())
        aImage(&H10) = 42
        Return aImage
    End Function

End Module
