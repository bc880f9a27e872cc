Imports GarroVik
Imports GarroVik.CommHigh
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' Parameter image files through CommHigh's CommData (the session's zip file handler below it):
''' raw binary, LPF, LDA, LFP, LPC and LLP files saved and loaded back into CommData's images.
''' </summary>
Public Class ParameterFileTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own CommData and session,
    ''' and the second test's images start from what it sets rather than from the first test's
    ''' loads.
    ''' </summary>
    Private ReadOnly oData As New CommData(New clsSessionData())

    Private Shared Function TempFile(ext As String) As String
        ' A GUID in "N" format (32 hex digits, no dashes) keeps the names of repeated and parallel
        ' runs apart; nothing creates the file here, so a path that is never saved to stands for a
        ' missing file.
        Return IO.Path.Combine(IO.Path.GetTempPath(), "garrovik001_" & Guid.NewGuid().ToString("N") & ext)
    End Function

    <Fact>
    Public Sub ParameterFilesLoadBackIntoCommData()
        ' raw binary
        Dim strBin = TempFile(".bin")
        Assert.Equal(enCommunicationErrors.OK, oData.SaveBinaryImage(strBin, New Byte() {9, 8, 7}).Item1)
        Assert.Equal(enCommunicationErrors.OK, oData.ReadBinaryImage(strBin).Item1)
        ' ReadBinaryImage puts the file's bytes into EpromImage, which is where the round trip is
        ' checked.
        Assert.Equal(New Byte() {9, 8, 7}, oData.EpromImage)
        ' LPF (as the ConfigTool's export container writes it)
        Dim oContainer As New clsLPFContainerFileForExport With {.ParameterData = "<parameterData/>", .EpromImage = New Byte() {1, 2, 3, 250}, .Short_FW_Revision = "2.1", .ConfigRevision = "2.1.0", .BuildNumber = 17, .ControlBoxDeviceType = 5}
        Dim strLPF = TempFile(".lpf")
        ' The LPF is a zip with one entry, parameterData.xml, holding the container's XML;
        ' createZip reports success as True.
        Assert.True(clsFileTypes.createZip(New List(Of clsFileTypes.SZipFileData) From {New clsFileTypes.SZipFileData("parameterData.xml", Text.Encoding.UTF8.GetBytes(oContainer.toXml()))}, strLPF, 9))
        Assert.Equal(enCommunicationErrors.OK, oData.LoadEEPROMImageLPFFile(strLPF).Item1)
        ' Only the container's EpromImage is checked; the value 250 shows that a byte above 127
        ' comes back unchanged.
        Assert.Equal(New Byte() {1, 2, 3, 250}, oData.EpromImage)
        ' LDA adaptive parameters, laid out as the definition's toXML writes them (its parameters
        ' come from a LOGICdrive parameter set with its controls)
        Dim strLDA = TempFile(".lda")
        Dim oAdaptive As New clsLOGICdriveAFParameterDefinition With {.ID = 1, .ConfigVersion = "1.0.0"}
        Dim oParam As New clsLOGICdriveAFParameter With {.ID = 3, .FK_DefinitionID = 1, .Name = "Stroke", .Value = "650"}
        ' The definition's closing tag is added only after the parameter XML and the CDATA-wrapped
        ' base64 image, so both sit inside the definition element, and the outer ldldafparam
        ' element closes last.
        Dim strXml = clsXmlHelper.getOpenXmlTag("ldldafparam") & clsXmlHelper.getXmlStringFromObject(oAdaptive, Nothing, Nothing, Nothing, False, False) & oParam.toXML() &
            "<parameterImage >" & clsXmlHelper.getCDataEncoded(Convert.ToBase64String(New Byte() {4, 5})) & "</parameterImage>" &
            clsXmlHelper.getClosingTagFromObject(GetType(clsLOGICdriveAFParameterDefinition)) & clsXmlHelper.getClosingTag("ldldafparam")
        Assert.Equal(enCommunicationErrors.OK, clsFileTypes.saveStringToZipFile(strXml, strLDA, "adaptiveParameterData.xml"))
        Dim oAdaptiveBack As clsLOGICdriveAFParameterDefinition = Nothing
        ' The parsed definition comes back through the ByRef argument, which starts as Nothing.
        Assert.Equal(enCommunicationErrors.OK, oData.LoadAndParseLDAAdaptiveParameterFile(strLDA, oAdaptiveBack).Item1)
        Assert.Equal("650", CType(oAdaptiveBack.ParameterList.Single(), clsLOGICdriveAFParameter).Value)
        Assert.Equal(New Byte() {4, 5}, oAdaptiveBack.ParameterImage)
        ' LFP factory parameters: the factory image
        Dim strLFP = TempFile(".lfp")
        ' The factory definition carries its own image; loading the LFP below puts it into
        ' FactoryImage, not EpromImage.
        Dim oFactory As New clsLOGICdrive2FactoryParameterSetDefinition With {.ID = 1, .ConfigRevision = "2.1.0", .EpromImage = New Byte() {6, 7, 8}}
        oFactory.ParameterList.Add(New clsLOGICdrive2FactoryParameter With {.ID = 7016, .FK_DefinitionID = 1, .Name = "Current", .Value = "17.5"})
        Assert.Equal(enCommunicationErrors.OK, oData.SaveLDFFactoryParameterFile(strLFP, oFactory).Item1)
        Assert.Equal(enCommunicationErrors.OK, oData.LoadEEPROMImageLFPFile(strLFP).Item1)
        Assert.Equal(New Byte() {6, 7, 8}, oData.FactoryImage)
        ' LPC power supply parameters
        Dim strLPC = TempFile(".lpc")
        Assert.Equal(enCommunicationErrors.OK, oData.SaveLPCParameterFile(strLPC, "Version=1.2" & Environment.NewLine & "Data=0A0B").Item1)
        Dim strParam As String = Nothing, strVersion As String = Nothing
        ' The LPC file is text of Key=Value lines; the load hands back the Data and Version values
        ' through the two ByRef strings.
        Assert.Equal(enCommunicationErrors.OK, oData.LoadLPCParameterFile(strLPC, strParam, strVersion).Item1)
        Assert.Equal("0A0B", strParam)
        Assert.Equal("1.2", strVersion)
        ' LLP LOGIClink parameters: the production parameters and their layer
        Dim strLLP = TempFile(".llp")
        Dim enLayer = Communication.Accessory.LOGIClink.EParameterLayers.RUNTIME_PARAMETER
        Dim oLL As New LOGIClinkLLParameterDefinition(New List(Of LogicLinkParameter) From {New LogicLinkParameter With {.UUID = 11, .ParameterName = "MaxSpeed", .Value = "40"}}, New List(Of LogicLinkGroups), New Version(1, 2), enLayer)
        Assert.Equal(enCommunicationErrors.OK, oData.SaveLLPLOGIClinkParameterFile(strLLP, oLL))
        ' Loaded with the BASIC file check; the layer and production parameters land in CommData's
        ' LL_ properties.
        Assert.Equal(enCommunicationErrors.OK, oData.LoadLLPImageFile(strLLP, clsXmlZipFileHandler.enFileCheck.BASIC, False, False))
        Assert.Equal(enLayer, oData.LL_SelectedLayer)
        Assert.NotNull(oData.LL_Productionparameter)
    End Sub

    <Fact>
    Public Sub FilesOfAnotherKindLeaveTheImagesAsTheyWere()
        ' One-byte marker images, so the last two asserts show that none of the failed loads below
        ' replaced them.
        oData.EpromImage = New Byte() {1}
        oData.FactoryImage = New Byte() {2}
        ' a missing raw image
        Dim oRes = oData.ReadBinaryImage(TempFile(".bin"))
        ' A missing file gives wrong_image_file, and the detail result is marked as an error.
        Assert.Equal(enCommunicationErrors.wrong_image_file, oRes.Item1)
        Assert.True(oRes.Item2.IsError)
        ' an LPC file is no parameter file and holds no factory image
        Dim strLPC = TempFile(".lpc")
        oData.SaveLPCParameterFile(strLPC, "Version=1.2" & Environment.NewLine & "Data=0A0B")
        oRes = oData.LoadEEPROMImageLPFFile(strLPC)
        ' The overall code is IMAGEFILE_READ_ERROR while the detail carries wrong_image_file, so
        ' both levels are checked.
        Assert.Equal(enCommunicationErrors.IMAGEFILE_READ_ERROR, oRes.Item1)
        Assert.Equal(ECommunicationError.wrong_image_file, oRes.Item2.ErrorCode)
        ' For the LFP load only a non-OK result is required.
        Assert.NotEqual(enCommunicationErrors.OK, oData.LoadEEPROMImageLFPFile(strLPC).Item1)
        Assert.Equal(New Byte() {1}, oData.EpromImage)
        Assert.Equal(New Byte() {2}, oData.FactoryImage)
    End Sub

End Class
