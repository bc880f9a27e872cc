' Actions of the example: parameter image files through CommData (012's zip file handler below it).
Imports GarroVik.CommHigh
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore

Public Module FileActions

    ''' <summary>files [folder]: saves a raw binary image, an LFP factory file, an LPC power supply file
    ''' and an LLP LOGIClink file through CommData and loads each back; then loads the LPC file as a
    ''' parameter file (LPF), which it is not.</summary>
    Public Sub FilesAction()
        Dim strFolder As String = If(ActionArgs.Length > 0, ActionArgs(0), IO.Path.GetTempPath())
        Dim oData As CommData = Cmd.CommHandler.CommData
        Dim strBin As String = IO.Path.Combine(strFolder, "image.bin")
        Show("save raw image", oData.SaveBinaryImage(strBin, New Byte() {9, 8, 7}).Item1)
        If Show("read raw image", oData.ReadBinaryImage(strBin).Item1) Then Console.WriteLine("  " & BitConverter.ToString(oData.EpromImage))

        Dim strLFP As String = IO.Path.Combine(strFolder, "factory.lfp")
        Dim oFactory As New clsLOGICdrive2FactoryParameterSetDefinition With {.ID = 1, .ConfigRevision = "2.1.0", .EpromImage = New Byte() {6, 7, 8}}
        oFactory.ParameterList.Add(New clsLOGICdrive2FactoryParameter With {.ID = 7016, .FK_DefinitionID = 1, .Name = "Current", .Value = "17.5"})
        Show("save LFP", oData.SaveLDFFactoryParameterFile(strLFP, oFactory).Item1)
        If Show("load LFP factory image", oData.LoadEEPROMImageLFPFile(strLFP).Item1) Then Console.WriteLine("  " & BitConverter.ToString(oData.FactoryImage))

        Dim strLPC As String = IO.Path.Combine(strFolder, "supply.lpc")
        Show("save LPC", oData.SaveLPCParameterFile(strLPC, "Version=1.2" & Environment.NewLine & "Data=0A0B").Item1)
        Dim strParam As String = Nothing, strVersion As String = Nothing
        If Show("load LPC", oData.LoadLPCParameterFile(strLPC, strParam, strVersion).Item1) Then Console.WriteLine("  version " & strVersion & ", data " & strParam)

        Dim strLLP As String = IO.Path.Combine(strFolder, "logiclink.llp")
        Dim oLL As New LOGIClinkLLParameterDefinition(New List(Of LogicLinkParameter) From {New LogicLinkParameter With {.UUID = 11, .ParameterName = "MaxSpeed"}}, New List(Of LogicLinkGroups), New Version(1, 2), GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER)
        Show("save LLP", oData.SaveLLPLOGIClinkParameterFile(strLLP, oLL))
        If Show("load LLP", oData.LoadLLPImageFile(strLLP, clsXmlZipFileHandler.enFileCheck.BASIC, False, False)) Then Console.WriteLine("  layer " & oData.LL_SelectedLayer.ToString())

        ' the mistake: an LPC file given where a parameter file is asked for
        Dim oRes = oData.LoadEEPROMImageLPFFile(strLPC)
        Console.WriteLine("load LPC file as LPF: " & oRes.Item1.ToString() & " (" & oRes.Item2.ErrorCode.ToString() & "), image kept: " & BitConverter.ToString(oData.EpromImage))
    End Sub

End Module
