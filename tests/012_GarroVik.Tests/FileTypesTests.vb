Imports GarroVik
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.DriveTest

''' <summary>Each zipped file type the file handler writes is read back; missing and foreign files are refused.</summary>
Public Class FileTypesTests

    Private ReadOnly oHandler As New clsXmlZipFileHandler(New clsSessionData())

    Private Shared Function TempFile(ext As String) As String
        ' A random GUID in the name gives each call a path that does not exist yet, in the temp
        ' folder.
        Return Path.Combine(Path.GetTempPath(), "garrovik012_" & Guid.NewGuid().ToString("N") & ext)
    End Function

    <Fact>
    Public Sub TextFileTypesRoundTrip()
        Dim strIU = TempFile(".lct"), strHW = TempFile(".lcd"), strLPC = TempFile(".lpc")
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveIUCharacteristicTable(strIU, "I1=100;U1=24"))
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveHWCalibDataTable(strHW, "Offset=12"))
        ' The LPC text has a Version line and a Data line. The loader is expected to return them
        ' separately, as "0A0B" and "1.2".
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveLPCParameterFile(strLPC, "Version=1.2" & Environment.NewLine & "Data=0A0B"))
        Dim strIUBack As String = Nothing, strHWBack As String = Nothing, strData As String = Nothing, strVersion As String = Nothing
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadIUCharacteristicFile(strIU, strIUBack))
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadHWCalibDataFile(strHW, strHWBack))
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadLPCParameterFile(strLPC, strData, strVersion))
        Assert.Equal("I1=100;U1=24", strIUBack)
        Assert.Equal("Offset=12", strHWBack)
        Assert.Equal("0A0B", strData)
        Assert.Equal("1.2", strVersion)
    End Sub

    <Fact>
    Public Sub MissingAndForeignFilesAreRefused()
        Dim strText As String = Nothing
        ' A fresh temp path that was never written gives FILE_NOT_FOUND_ERROR.
        Assert.Equal(enCommunicationErrors.FILE_NOT_FOUND_ERROR, oHandler.loadIUCharacteristicFile(TempFile(".lct"), strText))
        ' A HW calibration file holds no IU characteristic.
        Dim strHW = TempFile(".lcd")
        oHandler.saveHWCalibDataTable(strHW, "Offset=12")
        ' Opening a HW calibration file as an IU characteristic file gives the type-specific
        ' IUCHARACTERISTICFILE_READ_ERROR, not OK.
        Assert.Equal(enCommunicationErrors.IUCHARACTERISTICFILE_READ_ERROR, oHandler.loadIUCharacteristicFile(strHW, strText))
        ' Licence files are encrypted with a key the code does not hold.
        Assert.NotEqual(enCommunicationErrors.OK, clsFileTypes.loadZipFileToString(clsFileTypes.EnumEncr.AES256, strText, strHW, "license.xml"))
    End Sub

    <Fact>
    Public Sub FactoryParameterFileRoundTrip()
        Dim oDef As New clsLOGICdrive2FactoryParameterSetDefinition
        oDef.ID = 1
        oDef.ConfigRevision = "2.1.0"
        oDef.EpromImage = New Byte() {1, 2, 3, 250}
        ' The value is kept as the string "17.5", and the test expects the same string back.
        oDef.ParameterList.Add(New clsLOGICdrive2FactoryParameter With {.ID = 7016, .FK_DefinitionID = 1, .Name = "Current", .Value = "17.5", .Unit = "A", .Min = 1, .Max = 100})
        Dim strPath = TempFile(".lfp")
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveLFPFactoryParameterFile(strPath, oDef))

        Dim oBack As clsLOGICdrive2FactoryParameterSetDefinition = Nothing
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadLFPFactoryParameterFile(strPath, oBack))
        ' ConfigRevisionVersion is the parsed form of the "2.1.0" set before saving.
        Assert.Equal(New Version(2, 1, 0), oBack.ConfigRevisionVersion)
        Assert.Equal(New Byte() {1, 2, 3, 250}, oBack.EpromImage)
        Assert.Equal("Current", oBack.ParameterList.Single().Name)
        Assert.Equal("17.5", oBack.ParameterList.Single().Value)
        Dim btImage As Byte() = Nothing
        ' A second loader pulls only the EEPROM image out of the same LFP file; its four bytes
        ' come back.
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadEEPROMFactoryImageLFPFile(strPath, btImage))
        Assert.Equal(4, btImage.Length)
    End Sub

    <Fact>
    Public Sub DriveTestSequenceFileKeepsMeasurementsAndRanges()
        Dim oSequence As New clsDriveTestTestSequence
        ' The sequence is saved in file format version 2, the format whose measurement class is
        ' clsDriveTestMeasurementBaseV2.
        oSequence.FileFormatVersionEnum = clsDriveTestTestSequence.enFileFormatVersion.Version_2
        Dim oMeasurement As New clsDriveTestMeasurementBaseV2
        oMeasurement.ID = 3
        oMeasurement.DriveTestParameterName = "Current"
        ' Of the range's arguments, the 1000 comes back as Time and the 2 as MaxRange.
        oMeasurement.RangeCollection.Add(New clsDriveTestRange(3, 5, clsDriveTestRange.enRangeType.OPTIMALRANGE, clsDriveTestMeasurement.enAutoMoveCurrentDirection.UP, 1000, 1, 2))
        oSequence.CommonParameter = New List(Of clsDriveTestMeasurementBaseV2) From {oMeasurement}
        Dim strPath = TempFile(".ldt")
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveLDTDriveTestTestSequenceFile(strPath, oSequence))

        Dim oBack As clsDriveTestTestSequence = Nothing
        ' The LDT loader takes the output object first and the path second, the reverse order of
        ' the savers.
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadLDTDriveTestTestSequenceFile(oBack, strPath))
        Dim oBackMeasurement = oBack.CommonParameter.Single()
        Assert.Equal("Current", oBackMeasurement.DriveTestParameterName)
        Dim oRange = oBackMeasurement.RangeCollection.Single()
        Assert.Equal(1000.0, oRange.Time)
        Assert.Equal(2.0, oRange.MaxRange)
    End Sub

End Class
