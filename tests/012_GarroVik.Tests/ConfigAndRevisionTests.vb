Imports GarroVik
Imports GarroVik.ObjectData
Imports GarroVik.SQLDBXMLStore

''' <summary>The LCF config container, the LPF parameter file, comparing and converting parameter sets across firmware revisions.</summary>
Public Class ConfigAndRevisionTests

    ''' <summary>
    ''' xUnit builds a new instance of the test class for every test, so each test gets its own
    ''' handler and its own empty session.
    ''' </summary>
    Private ReadOnly oHandler As New clsXmlZipFileHandler(New clsSessionData())

    <Fact>
    Public Sub DefinitionsTakeVersionsAndTypesBeforeTheirOtherParts()
        ' The test expects the two-part value "1.4" to be read back as "1.4.0", so the setter
        ' fills in the missing third part.
        Dim oDef As New clsLOGICdriveAFParameterDefinition With {.ConfigVersion = "1.4"}
        Assert.Equal("1.4.0", oDef.ConfigVersion)
        ' Setting the datatype through the enum also sets the character form: COMPLEX reads back
        ' as 'C'.
        Dim oElement As New clsFlatTableElement With {.DatatypeEn = enFWParameterType.COMPLEX}
        Assert.Equal("C"c, oElement.DatatypeChar)
    End Sub

    <Fact>
    Public Sub FirmwareRemovesOnlyTheGivenParameterSetCollection()
        Dim oSession As New clsSessionData()
        Dim oFW As New clsFirmware With {.ID = 1, .SessionData = oSession}
        Dim oKeep As New clsParameterSetCollection(oSession)
        Dim oGone As New clsParameterSetCollection(oSession)
        oFW.addParameterSetCollection(oKeep)
        oFW.addParameterSetCollection(oGone)
        ' Only the collection passed in is removed. Two collections built on the same session stay
        ' separate entries, so exactly one remains.
        oFW.removeParameterSetCollection(oGone)
        Assert.Same(oKeep, oFW.ParameterSetCollectionList.Single())
    End Sub

    <Fact>
    Public Sub ConfigContainerRoundTrip()
        ' The random six-character suffix gives each run its own revision string. CTMinRev is
        ' given as three parts here and checked later in its four-part Version form.
        Dim oConfig As New clsConfig With {.ID = 3, .ConfigRevision = "2.1." & Guid.NewGuid().ToString("N").Substring(0, 6), .SourceDB = "Test", .Description = "Config", .CTMinRev = "1.0.0"}
        ' ParameterConfig and ParameterHelp hold raw bytes that must come back byte for byte after
        ' the zip round trip.
        oConfig.ConfigData = New clsConfigData With {.ParameterConfig = New Byte() {1, 2, 3}, .ParameterHelp = New Byte() {9, 8}}
        ' saveZippedConfigFile takes no path, so the file goes to a location the handler picks
        ' itself.
        Assert.Equal(enCommunicationErrors.OK, oHandler.saveZippedConfigFile(oConfig))
        ' The test rebuilds that location from the startup path and the config's FileName, so that
        ' it can load the file and delete it afterwards.
        Dim strPath = GarroVik.Tools.Utilities.clsSysInfo.getStartupPath(True) & oConfig.FileName
        Try
            Dim oBack As clsConfig = Nothing
            Assert.Equal(enCommunicationErrors.OK, oHandler.loadZippedConfigFile(oBack, strPath))
            Assert.Equal(oConfig.ConfigRevision, oBack.ConfigRevision)
            Assert.Equal("Config", oBack.Description)
            ' The three-part "1.0.0" comes back as the four-part Version 1.0.0.0.
            Assert.Equal(New Version(1, 0, 0, 0), oBack.CTMinRevision)
            Assert.Equal(New Byte() {1, 2, 3}, oBack.ConfigData.ParameterConfig)
            Assert.Equal(New Byte() {9, 8}, oBack.ConfigData.ParameterHelp)
        Finally
            ' Runs in Finally so the saved file is removed even when an assertion above fails.
            File.Delete(strPath)
        End Try
    End Sub

    ''' <summary>One firmware revision holding one parameter set; each value maps PC common ID to its decimal value.</summary>
    Private Shared Function MakeFirmware(oSession As clsSessionData, iID As Integer, strRevision As String, dicValues As Dictionary(Of clsPCParamCommon, Decimal)) As clsFirmware
        ' Each firmware gets its own ID and config revision; the comparer and converter tests tell
        ' revisions apart by these.
        Dim oFW As New clsFirmware With {.ID = iID, .SessionData = oSession, .ConfigRevision = strRevision}
        Dim oPSC As New clsParameterSetCollection(oSession)
        ' FK_FirmwareID ties the set to this firmware. The name "PS" & iID gives, for example,
        ' "PS1" for firmware 1, which the converter test expects to see copied across.
        Dim oPS As New clsParameterSet(oSession, oPSC) With {.FK_FirmwareID = iID, .Name = "PS" & iID}
        For Each kv In dicValues
            ' The common parameter is registered in the session before it is used, both as the
            ' firmware's PC generic and as the set's firmware generic.
            oSession.addPCParameterCommonHT(kv.Key)
            Dim oPCG As New clsPCParameterGeneric With {.SessionData = oSession}
            oPCG.setPCParamCommon(kv.Key)
            oFW.addPCParameterGenericHT(oPCG)
            ' The firmware generic finds its common parameter only through PCParameterCommonID,
            ' which is the key the comparer and converter tests look values up by.
            Dim oGeneric As New clsFirmwareParameterGeneric(1, 1, 1) With {.PCParameterCommonID = kv.Key.ID}
            ' Every value is stored as one detail at ArrayIndex 1. The tests later read it back
            ' with getParametersetDetail(1).
            oGeneric.addParameterSetDetail3D(New clsParameterSetDetail With {.ArrayIndex = 1, .PCValueDec = kv.Value})
            oPS.add_PC_FWParameterGenericHT(oGeneric)
        Next
        ' The set is added to its collection before the collection is attached to the firmware, so
        ' ParameterSetCollectionList(0).ParameterSetList(0) reaches it.
        oPSC.addParameterSet(oPS)
        oFW.addParameterSetCollection(oPSC)
        Return oFW
    End Function

    <Fact>
    Public Sub ComparerReportsChangedAndAddedParametersAcrossRevisions()
        Dim oSession As New clsSessionData()
        ' Three common parameters with IDs 10, 11 and 12, all bound to the same session as the
        ' firmwares built below.
        Dim oSpeed As New clsPCParamCommon(10, "Speed") With {.SessionData = oSession}, oRamp As New clsPCParamCommon(11, "Ramp") With {.SessionData = oSession}, oLimit As New clsPCParamCommon(12, "Limit") With {.SessionData = oSession}
        Dim oGroup As New clsPCParameterGroup With {.Groupname = "Drive"}
        oGroup.PCParameterList = New List(Of clsPCParamCommon) From {oSpeed, oRamp, oLimit}
        Dim oCB As New clsControlbox With {.ID = 1}
        ' The comparer reports its differences per PC parameter group of this control box, so all
        ' three parameters sit in the single group "Drive".
        oCB.setPCParameterGroupList(New List(Of clsPCParameterGroup) From {oGroup})
        ' Source holds Speed 5 and Ramp 2. Target holds Speed 7, Ramp 2 and the new Limit 30. That
        ' makes Speed changed, Ramp unchanged and Limit added.
        Dim oSource = MakeFirmware(oSession, 1, "1.0.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 5}, {oRamp, 2}})
        Dim oTarget = MakeFirmware(oSession, 2, "1.1.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 7}, {oRamp, 2}, {oLimit, 30}})

        Dim oComparer As New Comparer.clsFWRevisionComparer(oSession, oCB, oSource, oTarget)
        ' doCompare returns False when it finds differences and True when it finds none, as the
        ' self-comparison below shows.
        Assert.False(oComparer.doCompare())
        ' Differences are kept per group and then in a dictionary keyed by the common parameter
        ' object itself.
        Dim dicDiffs = oComparer.ComparerCollection.ComparerPCGroupsList.Single().PCParameterCommonDiffsList
        Assert.Equal(Comparer.clsFWRevisionComparerAbstract.enComparerResult.Changed, dicDiffs(oSpeed).CompareResult)
        Assert.Equal(Comparer.clsFWRevisionComparerAbstract.enComparerResult.Added, dicDiffs(oLimit).CompareResult)
        ' A parameter whose value is the same in both revisions (Ramp, 2 and 2) gets no entry at
        ' all.
        Assert.False(dicDiffs.ContainsKey(oRamp))
        ' The same revision compared with itself has no differences.
        Assert.True(New Comparer.clsFWRevisionComparer(oSession, oCB, oTarget, oTarget).doCompare())
    End Sub

    <Fact>
    Public Sub ListComparerKeepsOnlyTheRevisionsThatDiffer()
        Dim oSession As New clsSessionData()
        Dim oSpeed As New clsPCParamCommon(10, "Speed") With {.SessionData = oSession}
        Dim oGroup As New clsPCParameterGroup With {.Groupname = "Drive"}
        oGroup.PCParameterList = New List(Of clsPCParamCommon) From {oSpeed}
        Dim oCB As New clsControlbox With {.ID = 1}
        oCB.setPCParameterGroupList(New List(Of clsPCParameterGroup) From {oGroup})
        ' Source Speed is 5. The three targets hold 5, 7 and 7, so the first matches the source
        ' and the last matches the one before it.
        Dim oSource = MakeFirmware(oSession, 1, "1.0.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 5}})
        Dim oSame = MakeFirmware(oSession, 2, "1.1.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 5}})
        Dim oFaster = MakeFirmware(oSession, 3, "1.2.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 7}})
        Dim oFasterToo = MakeFirmware(oSession, 4, "1.3.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 7}})

        Dim oComparer As New Comparer.clsFWRevisionListComparer(oSession, oCB, oSource, New List(Of clsFirmware) From {oSame, oFaster, oFasterToo})
        Assert.False(oComparer.doCompare())
        ' Only the 7 of firmware 3 survives. Firmware 2 repeats the source value, and firmware 4
        ' repeats firmware 3, so both are dropped. The Tgt element list is nested, so there is one
        ' outer and one inner entry.
        Assert.Same(oFaster, oComparer.ComparerCollection.ComparerCollectionElementList_Tgt.Single().Single().Firmware)
        ' The overload that takes a single target firmware is compared with a source of equal
        ' value, so no differences are found.
        Assert.True(New Comparer.clsFWRevisionListComparer(oSession, oCB, oSource, oSame).doCompare())
    End Sub

    <Fact>
    Public Sub ListComparerReportsTheSourceAgainstEachKeptRevision()
        Dim oSession As New clsSessionData()
        Dim oSpeed As New clsPCParamCommon(10, "Speed") With {.SessionData = oSession}
        Dim oGroup As New clsPCParameterGroup With {.Groupname = "Drive"}
        oGroup.PCParameterList = New List(Of clsPCParamCommon) From {oSpeed}
        Dim oCB As New clsControlbox With {.ID = 1}
        oCB.setPCParameterGroupList(New List(Of clsPCParameterGroup) From {oGroup})
        ' Speed climbs 5, 7, 9 from the source through the two targets, so both targets differ
        ' from the source and from each other.
        Dim oSource = MakeFirmware(oSession, 1, "1.0.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 5}})
        Dim oFaster = MakeFirmware(oSession, 2, "1.1.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 7}})
        Dim oFastest = MakeFirmware(oSession, 3, "1.2.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 9}})

        Dim oComparer As New Comparer.clsFWRevisionListComparer(oSession, oCB, oSource, New List(Of clsFirmware) From {oFaster, oFastest})
        Assert.False(oComparer.doCompare())
        Dim oDiff = oComparer.ComparerCollection.ComparerPCGroupsList.Single().PCParameterCommonDiffsList(oSpeed)
        ' The source list holds one entry per kept target, so the source value 5 appears twice,
        ' lined up with each target.
        Assert.Equal(New Decimal() {5, 5}, oDiff.FWParamGenericPC_Src_List.Select(Function(p) p.getParametersetDetail(1).PCValueDec).ToArray())
        ' The target list is in the order the revisions were given, 7 then 9.
        Assert.Equal(New Decimal() {7, 9}, oDiff.FWParamGenericPC_Tgt_List.Select(Function(p) p.getParametersetDetail(1).PCValueDec).ToArray())
    End Sub

    ''' <summary>The parameter-set creator the calling program hands to the converter; no dynamic limits here.</summary>
    Private Class clsTestPSCreator
        Implements IPSCreator
        ''' <summary>
        ''' Members the converter is not expected to call throw NotSupportedException, so an
        ''' unexpected call fails the test instead of passing silently.
        ''' </summary>
        Public Function createNewCleanPSC(oFW As clsFirmware, Optional bCalculateParameters As Boolean = True) As Boolean Implements IPSCreator.createNewCleanPSC
            Throw New NotSupportedException()
        End Function
        Public Function createParameterSet(oPSC As clsParameterSetCollection, Optional intHandset As Integer = 0, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSet Implements IPSCreator.createParameterSet
            Throw New NotSupportedException()
        End Function
        ''' <summary>
        ''' The Subs for mapping, rule observers and dependency reading do nothing here, so the
        ''' converter may call them without effect.
        ''' </summary>
        Public Sub buildPSDetailsOfPCFWMapping(oFW As clsFirmware, oPS As clsParameterSet, bRegisterRulesObserver As Boolean) Implements IPSCreator.buildPSDetailsOfPCFWMapping
        End Sub
        Public Function createParameterSetCollection(oFW As clsFirmware, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False) As clsParameterSetCollection Implements IPSCreator.createParameterSetCollection
            Throw New NotSupportedException()
        End Function
        Public Function createParameterSetCollection(oFW As clsFirmware, oCustomer As clsCustomer, Optional bFWInterlockLimit2CurrentFWLayer As Boolean = False, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSetCollection Implements IPSCreator.createParameterSetCollection
            Throw New NotSupportedException()
        End Function
        Public Function calculateAllParameters(oFW As clsFirmware, oDirection As GUICommunication.enNotifyDirection, Optional oPSC As clsParameterSetCollection = Nothing, Optional bSetValue2ZeroOnError As Boolean = False, Optional bIgnoreExecuteUpdateRules As Boolean = False) As List(Of clsParameterSetDetail) Implements IPSCreator.calculateAllParameters
            Throw New NotSupportedException()
        End Function
        Public Function checkAllLimits(oFW As clsFirmware, Optional oPSC As clsParameterSetCollection = Nothing, Optional bCheckLCLParameter As Boolean = False, Optional bSetCorrectedValue As Boolean = False, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsParameterSetDetail) Implements IPSCreator.checkAllLimits
            Throw New NotSupportedException()
        End Function
        Public Sub registerRuleObserverParseRulesLimitation(oFW As clsFirmware, oPS As clsParameterSet) Implements IPSCreator.registerRuleObserverParseRulesLimitation
        End Sub
        Public Sub readCBDependencies(oCB As clsControlbox) Implements IPSCreator.readCBDependencies
        End Sub
        Public Sub readFWDependencies(oFirmware As clsFirmware) Implements IPSCreator.readFWDependencies
        End Sub
        ''' <summary>
        ''' Returning an empty list reports that no dynamic limit corrected any value. The clamp
        ''' checked later must therefore come from the static MaxValue.
        ''' </summary>
        Public Function checkAndSetDynamicLimits(oFW As clsFirmware, oPS As clsParameterSet, Optional bSetCorrectedValue As Boolean = True, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsFirmwareParameterGeneric) Implements IPSCreator.checkAndSetDynamicLimits
            Return New List(Of clsFirmwareParameterGeneric)
        End Function
    End Class

    <Fact>
    Public Sub ConverterCarriesValuesIntoTheTargetRevisionWithinItsLimits()
        Dim oSession As New clsSessionData()
        ' IDs 10 to 13 are the keys that get_PC_FWParameterGenericHT is later called with.
        Dim oSpeed As New clsPCParamCommon(10, "Speed") With {.SessionData = oSession}, oRamp As New clsPCParamCommon(11, "Ramp") With {.SessionData = oSession}
        Dim oLimit As New clsPCParamCommon(12, "Limit") With {.SessionData = oSession}, oBoost As New clsPCParamCommon(13, "Boost") With {.SessionData = oSession}
        ' Source holds Speed 5, Ramp 2 and Boost 9. Target holds Speed 0, Limit 30 and Boost 0. So
        ' Speed and Boost are carried over, Ramp disappears and Limit is new.
        Dim oSource = MakeFirmware(oSession, 1, "1.0.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 5}, {oRamp, 2}, {oBoost, 9}})
        Dim oTarget = MakeFirmware(oSession, 2, "1.1.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{oSpeed, 0}, {oLimit, 30}, {oBoost, 0}})
        ' Capping Boost at 6 in the target means the source's 9 cannot be carried over unchanged.
        oTarget.getPCParameterGenericFromPCCommonHT(oBoost).MaxValue = 6
        Dim oCB As New clsControlbox With {.ID = 1}
        oCB.addFirmware(oSource)
        oCB.addFirmware(oTarget)
        ' Both firmwares are added to one control box, and the box is made the session's selected
        ' box before converting. setControlbox returns True when a box with that ID is in
        ' ControlboxList.
        oCB.setAllFirmwareListInterlock()
        oSession.ControlboxList = New List(Of clsControlbox) From {oCB}
        Assert.True(oSession.setControlbox(1))

        ' convert returns True on success and writes into the target's existing parameter set.
        Assert.True(New Converter.clsFWRevisionConverter(oSession, oSource).convert(New clsTestPSCreator(), oTarget))
        Dim oSourcePS = oSource.ParameterSetCollectionList(0).ParameterSetList(0), oTargetPS = oTarget.ParameterSetCollectionList(0).ParameterSetList(0)
        ' Speed takes the source's 5 in place of the target's 0.
        Assert.Equal(5D, oTargetPS.get_PC_FWParameterGenericHT(10).getParametersetDetail(1).PCValueDec)
        ' Boost's 9 exceeds the target MaxValue of 6, so the value written is 6.
        Assert.Equal(6D, oTargetPS.get_PC_FWParameterGenericHT(13).getParametersetDetail(1).PCValueDec)
        ' Limit exists only in the target, so it keeps the target's own 30.
        Assert.Equal(30D, oTargetPS.get_PC_FWParameterGenericHT(12).getParametersetDetail(1).PCValueDec)
        ' The set name comes from the source set ("PS1"), not the target's "PS2".
        Assert.Equal("PS1", oTargetPS.Name)
        ' Parameter 12 (Limit) is listed as added on the target set, and parameter 11 (Ramp) as
        ' removed on the source set. No other parameter is recorded in either list.
        Assert.Equal(12, oTargetPS.PC_FWParameterGenericsAdd.Single().PCParameterCommonID)
        Assert.Equal(11, oSourcePS.PC_FWParameterGenericsRemove.Single().PCParameterCommonID)
    End Sub

    <Fact>
    Public Sub ParameterFileRoundTrip()
        Dim oSession As New clsSessionData()
        ' Firmware ID 7 is what the loader is later expected to report as FirmwareID, read from
        ' the parameter XML.
        Dim oFW = MakeFirmware(oSession, 7, "2.1.0", New Dictionary(Of clsPCParamCommon, Decimal) From {{New clsPCParamCommon(10, "Speed") With {.SessionData = oSession}, 5}})
        ' The container's parameter data is the XML form of the firmware's first collection.
        ' Beside it sit the EEPROM image, revisions and build number 17.
        Dim oContainer As New clsLPFContainerFileForExport With {.ParameterData = oHandler.getXmlFromParameterSetCollection(oFW, oFW.ParameterSetCollectionList(0)),
            .EpromImage = New Byte() {1, 2, 3, 250}, .Short_FW_Revision = "2.1", .ConfigRevision = "2.1.0", .BuildNumber = 17, .ControlBoxDeviceType = 5}
        Dim strPath = Path.Combine(Path.GetTempPath(), "garrovik012_" & Guid.NewGuid().ToString("N") & ".lpf")
        ' The LPF is written by hand as a zip with a single "parameterData.xml" entry holding the
        ' container's XML.
        Assert.True(clsFileTypes.createZip(New List(Of clsFileTypes.SZipFileData) From {New clsFileTypes.SZipFileData("parameterData.xml", Text.Encoding.UTF8.GetBytes(oContainer.toXml()))}, strPath, 9))

        Dim btImage As Byte() = Nothing
        ' One call returns the EEPROM image and also fills the handler's ParameterFile with the
        ' firmware ID, config revision and build number.
        Assert.Equal(enCommunicationErrors.OK, oHandler.loadEEPROMImageLPFFile(strPath, False, False, btImage))
        Assert.Equal(New Byte() {1, 2, 3, 250}, btImage)
        Assert.Equal(7, oHandler.ParameterFile.FirmwareID)
        Assert.Equal("2.1.0", oHandler.ParameterFile.ConfigRevision)
        Assert.Equal(17, oHandler.ParameterFile.BuildNr)
        ' A zip without parameter data is no parameter file.
        Dim strOther = Path.Combine(Path.GetTempPath(), "garrovik012_" & Guid.NewGuid().ToString("N") & ".lpf")
        ' A HW calibration file is also a zip, but it is written by a different saver and holds
        ' different content.
        oHandler.saveHWCalibDataTable(strOther, "Offset=12")
        ' Loading it as an LPF gives IMAGEFILE_READ_ERROR rather than an exception.
        Assert.Equal(enCommunicationErrors.IMAGEFILE_READ_ERROR, oHandler.loadEEPROMImageLPFFile(strOther, False, False, btImage))
    End Sub

End Class
