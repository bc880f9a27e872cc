' Actions of the example: parameter images (global, adaptive, factory) up and down, verified and
' committed, single parameters, S0 reset and restart, through clsCommHigh's command handler (the
' generation whose handler holds these tasks in the plain build).
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.CB.DataTypes

Public Module BoxImageActions

    ''' <summary>The command handler of clsCommHigh on the port, with the box detected and connected.</summary>
    Public Function ConnectedHandler() As clsCommunicationCMDHandler
        Dim oHandler As clsCommunicationCMDHandler = New clsCommHigh(Session).CommunicationCMDHandler
        oHandler.COMPort = Port
        If Show("detect", oHandler.initControlboxOpenPort()) AndAlso Show("connect", oHandler.connectControlbox(False)) Then Return oHandler
        Return Nothing
    End Function

    Private Function Hex(aData As Byte(), iCount As Integer) As String
        Return If(aData Is Nothing, "(none)", String.Join(" ", aData.Take(iCount).Select(Function(b) b.ToString("X2"))))
    End Function

    ''' <summary>
    ''' global [value]: uploads the global image, changes its first parameter byte (0x10) to value
    ''' (default 42), downloads, verifies and commits it, uploads it again.
    ''' </summary>
    Public Sub GlobalImageAction()
        Dim oHandler As clsCommunicationCMDHandler = ConnectedHandler()
        If oHandler Is Nothing Then Return
        If Not Show("upload", oHandler.uploadImage()) Then Return
        Console.WriteLine("  " & oHandler.EpromImage.Length & " bytes: " & Hex(oHandler.EpromImage, 18))
        oHandler.EpromImage(&H10) = CByte(If(ActionArgs.Length > 0, Integer.Parse(ActionArgs(0)), 42))
        Show("download and commit", oHandler.downloadImage(True, True, False))
        Show("verify", oHandler.verifyImage())
        Show("upload", oHandler.uploadImage())
        Console.WriteLine("  " & Hex(oHandler.EpromImage, 18) & If(Box IsNot Nothing, "; box: " & Hex(Box.Eeprom, 18), ""))
        If Box IsNot Nothing AndAlso Box.IdData.ContainsKey(&H1C) Then Console.WriteLine("  parametrized by " & Text.Encoding.ASCII.GetString(Box.IdData(&H1C)).TrimEnd(ChrW(0)) & ", " & Text.Encoding.ASCII.GetString(Box.IdData(&H1D)).TrimEnd(ChrW(0)))
    End Sub

    ''' <summary>
    ''' adaptive|factory [value]: the adaptive or factory image uploaded (into the handler's EpromImage), its byte 0x11 changed to
    ''' value (default 99), downloaded and committed, verified, uploaded again.
    ''' </summary>
    Public Sub AreaImageAction(bFactory As Boolean)
        Dim oHandler As clsCommunicationCMDHandler = ConnectedHandler()
        If oHandler Is Nothing Then Return
        Dim iSize As Integer = 512
        If Not Show("upload", If(bFactory, oHandler.uploadFactoryImage(iSize), oHandler.uploadAdaptiveImage(iSize))) Then Return
        Dim aImage As Byte() = CType(oHandler.EpromImage.Clone(), Byte())
        Console.WriteLine("  " & aImage.Length & " bytes: " & Hex(aImage, 18))
        aImage(&H11) = CByte(If(ActionArgs.Length > 0, Integer.Parse(ActionArgs(0)), 99))
        Show("download and commit", If(bFactory, oHandler.downloadFactoryImage(aImage), oHandler.downloadAdaptiveImage(aImage)))
        Show("verify", If(bFactory, oHandler.verifyFactoryImage(aImage), oHandler.verifyAdaptiveImage(aImage)))
        Show("upload", If(bFactory, oHandler.uploadFactoryImage(iSize), oHandler.uploadAdaptiveImage(iSize)))
        Console.WriteLine("  " & Hex(oHandler.EpromImage, 18) & If(Box IsNot Nothing, "; box: " & Hex(Box.Eeprom, 18), ""))
    End Sub

    ''' <summary>single [id] [value]: a single global parameter (four bytes at its address) read, written with commit, verified.</summary>
    Public Sub SingleParameterAction()
        Dim oHandler As clsCommunicationCMDHandler = ConnectedHandler()
        If oHandler Is Nothing Then Return
        Dim iID As Integer = If(ActionArgs.Length > 0, Integer.Parse(ActionArgs(0)), &H20)
        Dim lstRead As New List(Of KeyValuePair(Of Integer, Byte()))
        If Show("upload", oHandler.uploadSingleParameter(Nothing, New List(Of Integer) From {iID}, EParameterTypes.PARAMETER_GLOBAL, lstRead)) Then Console.WriteLine("  " & iID & " = " & Hex(lstRead.Single().Value, 8))
        ' a parameter value is four bytes (the read answers four)
        Dim lstWrite As New List(Of KeyValuePair(Of Integer, Byte())) From {New KeyValuePair(Of Integer, Byte())(iID, BitConverter.GetBytes(If(ActionArgs.Length > 1, Integer.Parse(ActionArgs(1)), 77)))}
        Show("download and commit", oHandler.downloadSingleParameter(lstWrite, True, EParameterTypes.PARAMETER_GLOBAL, False))
        Show("verify", oHandler.verifySingleParameter(lstWrite))
        If Box IsNot Nothing Then Console.WriteLine("  box at " & iID & ": " & Hex(Box.Eeprom.Skip(iID).ToArray(), 4))
    End Sub

    ''' <summary>s0: S0 reset of the connected boxes, then a restart of the first.</summary>
    Public Sub S0RestartAction()
        Dim oHandler As clsCommunicationCMDHandler = ConnectedHandler()
        If oHandler Is Nothing Then Return
        Show("S0 reset", oHandler.sendS0ResetCMDAllConnectedControlboxList())
        Show("restart", oHandler.sendRestartDeviceCMD())
        If Box IsNot Nothing Then Console.WriteLine("  box resets: " & Box.Resets & ", S0: " & Box.S0Resets)
    End Sub

End Module
