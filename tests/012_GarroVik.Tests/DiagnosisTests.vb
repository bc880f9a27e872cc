Imports GarroVik
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore
Imports GarroVik.CBCommunicationDataElement

''' <summary>A diagnosis file (LDD) keeps the box info and fault log, and its fault entries decode.</summary>
Public Class DiagnosisTests

    <Fact>
    Public Sub DiagnosisFileRoundTripsAndItsFaultEntriesDecode()
        Dim oSession As New clsSessionData()
        ' A control box with ID 4 is registered so that the diagnosis file's FK_ControlboxID of 4
        ' refers to a box in the session.
        oSession.ControlboxList = New List(Of clsControlbox) From {New clsControlbox With {.ID = 4, .DeviceTypeEn = Communication.Base.DataTypes.EDevice.LOGIClink, .FirmwarePlatformEn = enFirmwarePlatform.LogicDriveFamily}}
        Dim oDiag As New clsDiagnosisDataFile(oSession) With {.ID = 1, .FK_ControlboxID = 4, .ControlboxDeviceType = Communication.Base.DataTypes.EDevice.LOGIClink, .FWRevision = "3.1.0"}
        ' The info record is tagged with the LoggedFaultsSinceClear ID. Its bytes {5, 0} are
        ' expected to decode to 5, which puts the low byte first.
        oDiag.DiagnosisCBInfoDataList = New List(Of clsDiagnosisCBInfoData) From {
            New clsDiagnosisCBInfoData With {.ID = 1, .FK_DiagnosisDataID = 1, .CBInfoID = CInt(Communication.enCBIDData.Device_LoggedFaultsSinceClear), .RawData = New Byte() {5, 0}}}
        ' One fault entry numbered 2, whose three raw bytes must survive the save and load
        ' unchanged.
        oDiag.DiagnosisFaultsDataList = New List(Of clsDiagnosisFaultsData) From {
            New clsDiagnosisFaultsData With {.ID = 1, .FK_DiagnosisDataID = 1, .FaultEntryNum = 2, .FaultEntryLength = 3, .DiagVersionString = "1.0", .RawData = New Byte() {7, 0, 1}}}
        Dim strPath = Path.Combine(Path.GetTempPath(), "garrovik012_" & Guid.NewGuid().ToString("N") & ".ldd")
        Dim oHandler As New clsXmlZipFileHandler(oSession)
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveLDDDiagnosisFile(strPath, oDiag))

        Dim oBack As clsDiagnosisDataFile = Nothing
        ' The loader returns its status and hands the rebuilt file back through the ByRef
        ' argument.
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadLDDDiagnosisFile(strPath, oBack))
        Assert.Equal("3.1.0", oBack.FWRevision)
        Dim oFault = oBack.DiagnosisFaultsDataList.Single()
        Assert.Equal(New Byte() {7, 0, 1}, oFault.RawData)

        ' FaultsList builds decoded entries from the fault records; here it is called with
        ' Nothing.
        Dim oEntry = DirectCast(oBack.FaultsList(Nothing).Single(), IFaultElement)
        Assert.Equal(2, oEntry.FaultEntryNum)
        ' The decoded entry carries the logged-faults count taken from the separate info record,
        ' not from its own bytes.
        Assert.Equal(5, oEntry.LoggedFaultsSinceClear)
        Assert.Equal(New Byte() {7, 0, 1}, oEntry.RawData)
        Assert.IsAssignableFrom(Of ICSVExport)(oEntry)
    End Sub

    <Fact>
    Public Sub RepeatedPlaceholdersDecodeEachTheirOwnBytes()
        ' The format holds two placeholders starting at offsets 0 and 2. Each one consumes its own
        ' two bytes.
        Dim oElement As New clsCBIDDataElement(Communication.Base.DataTypes.ECBIDData.ControlboxArticlePartNumber, 4, False, True, Nothing, Nothing, "ID: {0+0R2}[[??*10]]-{2+0R2}[[??*10]]")
        oElement.RawData = New Byte() {65, 66, 67, 68}
        ' For bytes 65, 66, 67 and 68, the expected output shows each byte multiplied by ten and
        ' printed in turn: 650 and 660, then 670 and 680.
        Assert.Equal("ID: 650660-670680", oElement.FormattedValue)
    End Sub

    <Fact>
    Public Sub FaultSystemTimesSortByTheirValue()
        ' Two textual forms are mixed: "N days hh:mm:ss" and the negative "-0dhh:mm:ss". The
        ' comparer must order them by the time they stand for.
        Dim arTimes As String() = {"1 days 03:00:00", "-0d00:00:10", "1 days 02:00:00", "-0d00:00:30"}
        Array.Sort(arTimes, New clsSystemTimeComparer())
        ' The negative times come first, with -30 s before -10 s, and then 1 day 2 h before 1 day
        ' 3 h.
        Assert.Equal(New String() {"-0d00:00:30", "-0d00:00:10", "1 days 02:00:00", "1 days 03:00:00"}, arTimes)
    End Sub

    <Fact>
    Public Sub RawBytesAndTheCustomerReportReadTheSameEveryTime()
        Dim oInfo As New clsDiagnosisCBInfoData With {.RawData = New Byte() {1, 255}}
        ' NonParsedValue lists each byte in decimal, separated by spaces. It is read twice to
        ' check that a second read returns the same text.
        Assert.Equal("1 255", oInfo.NonParsedValue)
        Assert.Equal("1 255", oInfo.NonParsedValue)
        Dim oFault As New clsDiagnosisFaultsData With {.RawData = New Byte() {7, 0}}
        Assert.Equal("7 0", oFault.NonParsedValue)
        Assert.Equal("7 0", oFault.NonParsedValue)
        ' A two-part firmware revision is shown with three parts.
        Dim oDiag As New clsDiagnosisDataFile(New clsSessionData()) With {.FWRevision = "3.1"}
        ' ToString(False) produces the customer report, in which the firmware line is padded with
        ' two tabs.
        Assert.Contains("Firmware: " & vbTab & vbTab & "3.1.0", oDiag.ToString(False))
    End Sub

    <Fact>
    Public Sub DiagnosisFileKeepsItsExtendedConfigRevisions()
        Dim oSession As New clsSessionData()
        Dim oDiag As New clsDiagnosisDataFile(oSession) With {.ID = 1, .FWRevision = "3.1.0"}
        oDiag.ExtendedParameterConfigRevList = New List(Of clsDiagnosisExtendedParameterConfigRev) From {
            New clsDiagnosisExtendedParameterConfigRev With {.ID = 1, .FK_DiagnosisDataID = 1, .ConfigRevision = "1.2.3", .BuildNr = 4}}
        Dim strPath = Path.Combine(Path.GetTempPath(), "garrovik012_" & Guid.NewGuid().ToString("N") & ".ldd")
        Dim oHandler As New clsXmlZipFileHandler(oSession)
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveLDDDiagnosisFile(strPath, oDiag))
        Dim oBack As clsDiagnosisDataFile = Nothing
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadLDDDiagnosisFile(strPath, oBack))
        Assert.Equal("1.2.3", oBack.ExtendedParameterConfigRevList.Single().ConfigRevision)
    End Sub

    <Fact>
    Public Sub LDReportListsEachExtendedConfigRevisionWithItsOwnValues()
        Dim oSession As New clsSessionData()
        oSession.ControlboxList = New List(Of clsControlbox) From {New clsControlbox With {.ID = 4, .DeviceTypeEn = Communication.Base.DataTypes.EDevice.LOGIClink, .FirmwarePlatformEn = enFirmwarePlatform.LogicDriveFamily}}
        ' The file's own ConfigRevision "9.9.9" differs from the extended one, so the report must
        ' take its values from each extended entry.
        Dim oDiag As New clsDiagnosisDataFile(oSession) With {.ID = 1, .FK_ControlboxID = 4, .ControlboxDeviceType = Communication.Base.DataTypes.EDevice.LOGIClink, .FWRevision = "3.1.0", .ConfigRevision = "9.9.9"}
        oDiag.ExtendedParameterConfigRevList = New List(Of clsDiagnosisExtendedParameterConfigRev) From {
            New clsDiagnosisExtendedParameterConfigRev With {.ConfigRevision = "1.2.3", .BuildNr = 4}}
        ' ToString(True) is the full report, which is expected to contain a ConfigRevision line
        ' and a BuildNr line for the extended entry.
        Dim strReport As String = oDiag.ToString(True)
        Assert.Contains("ConfigRevision: " & vbTab & vbTab & "1.2.3", strReport)
        Assert.Contains("BuildNr: " & vbTab & vbTab & "4", strReport)
    End Sub

    ''' <summary>
    ''' Adds no entries of its own, so every length lookup falls through to clsCBIDDataAbstract.
    ''' </summary>
    Private Class CBIDDataWithoutEntries
        Inherits clsCBIDDataAbstract
    End Class

    <Fact>
    Public Sub DynamicIDDataLengthIsItsMinimumLength()
        Dim oParser As New CBIDDataWithoutEntries()
        Dim bDynamic As Boolean
        ' For NETWORK_NODE_ID, getLength returns 24 and sets the ByRef flag to mark the length as
        ' dynamic.
        Assert.Equal(24, oParser.getLength(Communication.Base.DataTypes.ECBIDData.NETWORK_NODE_ID, Communication.Base.DataTypes.EDevice.Unknown, bDynamic))
        Assert.True(bDynamic)
        ' The byte array built for the same ID uses that same length of 24.
        Assert.Equal(24, oParser.createByteArrayForControlboxID(Communication.Base.DataTypes.ECBIDData.NETWORK_NODE_ID, Communication.Base.DataTypes.EDevice.Unknown).Length)
    End Sub

End Class
