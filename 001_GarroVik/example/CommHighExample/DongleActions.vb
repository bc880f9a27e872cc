' Actions of the example: the parametrization dongle plugged into a UART box (stubs/ControlBoxSim/SimDongle.cs).
Imports ControlBoxSim
Imports GarroVik.CommHigh
Imports GarroVik.ObjectData

Public Module DongleActions

    ''' <summary>dongle [nodongle]: a COMPACTneo box on the UART port with a dongle plugged in (none
    ''' with nodongle). Detects and connects the box, checks that a dongle is connected, parametrizes it
    ''' (dongle data built from the session's box type and firmware, written and read back, then the
    ''' parameter image written and committed), verifies dongle data and image, reads and parses the
    ''' dongle data.</summary>
    Public Sub DongleAction()
        If Box IsNot Nothing Then
            Box.IdData(&H19) = New Byte() {&H15, 0}     ' internal product type: a COMPACTneo (takes a dongle)
            If Not ActionArgs.Contains("nodongle") Then Box.PlugDongle(New SimDongle())
        End If
        If Not Show("detect", Cmd.InitControlboxOpenPort(False, DeviceClasses())) Then Return
        Show("connect", Cmd.SetFirst().ConnectControlbox().OverallResult.Item1)
        ' the program's setting under which boxes are asked for their dongle
        CommBase.LegacyDeviceDetection = True
        If Not Show("dongle connected", Cmd.SetFirst().CheckIsDongleConnected(False).OverallResult.Item1) Then Return

        ' what a program has selected before it parametrizes: the box type with its firmware and
        ' image size (the session's database) and the parameter image (its parameter file; here the
        ' box's image with the parameter at 0x10 changed to 42)
        Dim oFirmware As New clsFirmware() With {.ConfigRevision = "1.2.3"}
        Dim oControlbox As New clsControlbox() With {.DeviceTypeEn = Cmd.CommHandler.FirstConnectedControlboxInfo.Controlbox.DeviceType,
                                                     .EpromImageSize = Box.Eeprom.Length, .FirmwareList = New List(Of clsFirmware) From {oFirmware}}
        Session.ControlboxListAll = New List(Of clsControlbox) From {oControlbox}
        Session.ControlboxList = Session.ControlboxListAll
        Dim aImage As Byte() = CType(Box.Eeprom.Clone(), Byte())
        aImage(&H10) = 42
        Cmd.CommHandler.CommData.EpromImage = aImage

        Show("parametrize", Cmd.SetFirst().ParametrizeDongle(True, True, False, False).OverallResult.Item1)
        Show("verify", Cmd.SetFirst().VerifyDongleParameterFileAndDongleData(False).OverallResult.Item1)
        Dim oData As clsCommunicationBaseHandler.SDongleData = Nothing
        If Show("read", Cmd.SetFirst().ReadDongleDataImage(oData).OverallResult.Item1) Then
            Console.WriteLine("  dongle revision " & oData.DongleVersion & ", device " & oData.DeviceType.ToString() & ", config " & oData.ConfigVersion.ToString() &
                              ", format " & oData.DongleFomat.ToString())
        End If
        Console.WriteLine("box parameter 0x10: " & Box.Eeprom(&H10))
    End Sub

End Module
