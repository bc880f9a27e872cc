' Action of the example: the parameters of an HS-Touch handset (stubs/ControlBoxSim/SimHsTouch.cs) on the
' HS bus of a USB2LOGICdrive adapter on the port (COMn), in the place of the example's box.
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.SQLDBXMLStore.clsXmlZipFileHandler
Imports GarroVik.Tools.Utilities

Public Module HsTouchActions

    ''' <summary>hstouch [file]: detects and connects the handset, reads its parameters, saves them with
    ''' ARROW_UP's left edge moved from 20 to 30 as a parameter file (hstouch.lpt: parameter.txt in a zip),
    ''' loads that file, downloads it with verify and verifies it (CommCMD); then clsCommHigh's command
    ''' handler reads the handset, writes back the parameters first read and verifies them. With a file:
    ''' only verifies that file against the handset, through both.</summary>
    Public Sub HsTouchAction()
        Dim oHandset As ControlBoxSim.SimHsTouch = If(Box Is Nothing, Nothing, New ControlBoxSim.SimHsTouch())
        Using oAdapter As New ControlBoxSim.SimUsb2LogicDrive(New ControlBoxSim.SimControlBox() {}, Port) With {.Handset = oHandset}
            If Not DetectAndConnect(EDeviceClasses.DORTERIOHandsetDevices) Then Return
            Dim oInfo As clsConnectedControlboxInfo = Cmd.CommHandler.FirstConnectedControlboxInfo
            Console.WriteLine("  " & oInfo.Controlbox.DeviceType.ToString() & " " & oInfo.Controlbox.ControlboxVersionInfo.FirmwareVersion.ToString())
            Dim oRead As STouchParameter = Nothing
            If Not Show("upload", Cmd.SetFirst().UploadHSTouchParameter(oRead).OverallResult.Item1) Then Return
            Console.WriteLine("  family " & oRead.DeviceFamily.ToString() & ", structure " & oRead.ParameterStructureVersion & ", data " & oRead.Parameter)

            Dim sFile As String = If(ActionArgs.Length > 0, ActionArgs(0), "hstouch.lpt")
            If ActionArgs.Length = 0 Then
                ' byte 4: ARROW_UP's X1; byte 19: the XOR of the main block
                Dim aData As Byte() = clsConvert.convertHexStringToBytes(oRead.Parameter)
                aData(19) = aData(19) Xor aData(4) Xor CByte(30)
                aData(4) = 30
                Show("save " & sFile, Cmd.CommHandler.CommData.SaveLPTParameterFile(sFile, New STouchParameter(oRead.DeviceFamily, oRead.ParameterStructureVersion, clsConvert.convertBytesToHexString(aData))).Item1)
            End If
            Dim oFile As STouchParameter = Nothing
            If Not Show("load " & sFile, Cmd.CommHandler.CommData.LoadLPTParameterFile(sFile, oFile).Item1) Then Return
            If ActionArgs.Length = 0 Then Show("download", Cmd.SetFirst().DownloadHSTouchParameter(oFile, True).OverallResult.Item1)
            Show("verify", Cmd.SetFirst().VerifyHSTouchParameter(oFile).OverallResult.Item1)
            PrintArrowUp(oHandset)
            Cmd.SetAll().DisconnectControlboxCloseCOMPort()

            ' the same through clsCommHigh's command handler
            Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
            oHandler.COMPort = Port
            ' its connect opens the port and searches the bus for the device class named
            If Not Show("handler connect", oHandler.connectControlbox(EDeviceClasses.DORTERIOHandsetDevices, False)) Then Return
            If ActionArgs.Length = 0 Then
                Dim oNow As STouchParameter = Nothing
                Show("handler upload", oHandler.uploadHSTouchParameter(oNow))
                Console.WriteLine("  data " & oNow.Parameter)
                Show("handler download", oHandler.downloadHSTouchParameter(oRead))
                Show("handler verify", oHandler.verifyHSTouchParameter(oRead))
            Else
                Show("handler verify", oHandler.verifyHSTouchParameter(oFile))
            End If
            PrintArrowUp(oHandset)
        End Using
    End Sub

    Private Sub PrintArrowUp(oHandset As ControlBoxSim.SimHsTouch)
        Console.WriteLine("handset ARROW_UP: [" & oHandset.Memory(4) & "," & oHandset.Memory(5) & "] .. [" & oHandset.Memory(6) & "," & oHandset.Memory(7) & "]")
    End Sub

End Module
