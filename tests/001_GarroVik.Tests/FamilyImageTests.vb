Imports GarroVik.ObjectData
Imports GarroVik.EpromImage
Imports GarroVik.Communication.Base.DataTypes

''' <summary>
''' EEPROM images of the LOGICdrive and LOGICdrive 2.0 families through clsEpromImageHandler:
''' built from a parameter-set collection, parsed back, and refused when read as another family; the
''' parameter offsets their group layout (clsGroupHelper) gives.
''' </summary>
Public Class FamilyImageTests

    ''' <summary>Creates the parameter sets the parser asks for (the ConfigTool's controller does this).</summary>
    Private Class PSCreator
        Implements IPSCreator
        ''' <summary>
        ''' Each call gives a new set bound to the collection being parsed; Assert.Single in
        ''' BuiltImageParsesBack expects exactly one such set for an image built from NewCollection.
        ''' </summary>
        Public Function createParameterSet(oPSC As clsParameterSetCollection, Optional intHandset As Integer = 0, Optional oChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NewEntry) As clsParameterSet Implements IPSCreator.createParameterSet
            Return New clsParameterSet(Nothing, oPSC)
        End Function
        ''' <summary>
        ''' Left empty, so a parse fills only the parameter details a test has attached itself, as
        ''' LogicDrive2LocalImageParsesItsValue does.
        ''' </summary>
        Public Sub buildPSDetailsOfPCFWMapping(oFW As clsFirmware, oPS As clsParameterSet, bRegisterRulesObserver As Boolean) Implements IPSCreator.buildPSDetailsOfPCFWMapping
        End Sub
        ''' <summary>
        ''' Throwing members are not expected on the build or parse paths here; reaching one fails
        ''' the test with NotSupportedException.
        ''' </summary>
        Public Function createNewCleanPSC(oFW As clsFirmware, Optional bCalculateParameters As Boolean = True) As Boolean Implements IPSCreator.createNewCleanPSC
            Throw New NotSupportedException()
        End Function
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
        ''' An empty list means no dynamic limit was corrected.
        ''' </summary>
        Public Function checkAndSetDynamicLimits(oFW As clsFirmware, oPS As clsParameterSet, Optional bSetCorrectedValue As Boolean = True, Optional lstAutoCorrectedPSD As List(Of clsParameterSetDetail) = Nothing) As List(Of clsFirmwareParameterGeneric) Implements IPSCreator.checkAndSetDynamicLimits
            Return New List(Of clsFirmwareParameterGeneric)
        End Function
    End Class

    ''' <summary>A firmware of one (empty) parameter group with a collection of one set, branding 3, build 7.</summary>
    Private Shared Function NewCollection() As clsParameterSetCollection
        ' Every call builds a new firmware, so tests share no firmware state; ConfigRevision 1.2.3
        ' is the revision that LogicDrive2ImageOfAnotherConfigRevisionIsRefused changes to 1.2.4
        ' on the parsing side.
        Dim oFW As New clsFirmware With {.EpromImageSize = 512, .ConfigRevision = "1.2.3", .Controlbox = New clsControlbox()}
        oFW.FWParameterGroupList = New List(Of clsFWParametergroup) From {New clsFWParametergroup With {.ID = 1, .Order = 1, .FWParameterList = New List(Of clsFWParamCommon)}}
        Dim oPSC As New clsParameterSetCollection() With {.Branding = 3, .BuildNr = 7}
        ' Adding the collection through the firmware is what lets a test reach the firmware from
        ' the collection (oPSC.Firmware) and the collection from the firmware
        ' (ActiveParameterSetCollection in ImageOfAnotherFamilyIsRefused).
        oFW.addParameterSetCollection(oPSC)
        oPSC.addParameterSet(New clsParameterSet())
        Return oPSC
    End Function

    ''' <summary>
    ''' Each image comes from its own fresh collection, and a failed build fails the calling test
    ''' right here.
    ''' </summary>
    Private Shared Function BuildImage(enFamily As EFirmwareFamily) As Byte()
        Dim btImage As Byte() = Nothing
        Assert.True(clsEpromImageHandler.getInstance().buildEEPROMImage(New PSCreator(), enFamily, NewCollection(), btImage))
        Return btImage
    End Function

    ''' <summary>
    ''' For both LOGICdrive families, the image built from NewCollection must parse back with its
    ''' branding, build number and single set.
    ''' </summary>
    <Theory>
    <InlineData(EFirmwareFamily.LOGICdriveFamily)>
    <InlineData(EFirmwareFamily.LOGICdrive2_0Family)>
    Public Sub BuiltImageParsesBack(enFamily As EFirmwareFamily)
        Dim btImage = BuildImage(enFamily)
        Dim oPSC = NewCollection()
        ' The target's branding and build number are reset to 0, so reading 3 and 7 afterwards
        ' proves they were taken from the image and not from NewCollection's defaults.
        oPSC.Branding = 0
        oPSC.BuildNr = 0
        Assert.Equal(enCommunicationErrors.OK, clsEpromImageHandler.getInstance().parseEpromImage(New PSCreator(), enFamily, btImage, oPSC))
        Assert.Equal(3, oPSC.Branding)
        Assert.Equal(7, oPSC.BuildNr)
        Assert.Single(oPSC.ParameterSetList)
    End Sub

    ''' <summary>
    ''' Each row builds the image as one family and parses it as another. A LOGICdrive image read as
    ''' LOGICdrive 2.0 fails its magic-number check, while the other two rows fail the device-type
    ''' check, so the error the parser reports depends on the pair of families.
    ''' </summary>
    <Theory>
    <InlineData(EFirmwareFamily.LOGICdriveFamily, EFirmwareFamily.LOGICdrive2_0Family, enCommunicationErrors.eMagicNumberInvalid)>
    <InlineData(EFirmwareFamily.LOGICdrive2_0Family, EFirmwareFamily.LOGICdriveFamily, enCommunicationErrors.DeviceTypeDoesNotFitData)>
    <InlineData(EFirmwareFamily.BasicSFamily, EFirmwareFamily.LOGICdriveFamily, enCommunicationErrors.DeviceTypeDoesNotFitData)>
    Public Sub ImageOfAnotherFamilyIsRefused(enBuilt As EFirmwareFamily, enParsedAs As EFirmwareFamily, enExpected As enCommunicationErrors)
        Dim oFW = NewCollection().Firmware
        ' NewCollection sets no magic number, so this test gives the firmware one before building.
        oFW.Magicnumber = &H1234
        Dim btImage As Byte() = Nothing
        ' The build uses the collection that hangs off the same firmware, so it sees the magic
        ' number set just above.
        Assert.True(clsEpromImageHandler.getInstance().buildEEPROMImage(New PSCreator(), enBuilt, oFW.ActiveParameterSetCollection, btImage))
        ' The parse target is a separate NewCollection, whose firmware has no magic number set.
        Assert.Equal(enExpected, clsEpromImageHandler.getInstance().parseEpromImage(New PSCreator(), enParsedAs, btImage, NewCollection()))
    End Sub

    ''' <summary>
    ''' Flipping byte 8 breaks the MFT CRC in both families, and each family reports it with its own
    ''' enum member. Byte 100 in a LOGICdrive 2.0 image lies outside the MFT check and is caught
    ''' only by the overall CRC.
    ''' </summary>
    <Theory>
    <InlineData(EFirmwareFamily.LOGICdriveFamily, 8, enCommunicationErrors.MftCrcNotCorrect)>
    <InlineData(EFirmwareFamily.LOGICdrive2_0Family, 8, enCommunicationErrors.eMftCRCInvalid)>
    <InlineData(EFirmwareFamily.LOGICdrive2_0Family, 100, enCommunicationErrors.eOverAllCRCInvalid)>
    Public Sub DamagedImageFailsItsCrc(enFamily As EFirmwareFamily, iByte As Integer, enExpected As enCommunicationErrors)
        Dim btImage = BuildImage(enFamily)
        ' Xor 1 changes one bit, e.g. 0x00 becomes 0x01, which is enough to change the CRC.
        btImage(iByte) = CByte(btImage(iByte) Xor 1)
        Assert.Equal(enExpected, clsEpromImageHandler.getInstance().parseEpromImage(New PSCreator(), enFamily, btImage, NewCollection()))
    End Sub

    ''' <summary>
    ''' An image built with config revision 1.2.3 is parsed against a firmware that says 1.2.4; a
    ''' change in the last part alone is enough to be refused.
    ''' </summary>
    <Fact>
    Public Sub LogicDrive2ImageOfAnotherConfigRevisionIsRefused()
        Dim btImage = BuildImage(EFirmwareFamily.LOGICdrive2_0Family)
        Dim oPSC = NewCollection()
        oPSC.Firmware.ConfigRevision = "1.2.4"
        Assert.Equal(enCommunicationErrors.eConfigVersionMismatch, clsEpromImageHandler.getInstance().parseEpromImage(New PSCreator(), EFirmwareFamily.LOGICdrive2_0Family, btImage, oPSC))
    End Sub

    ''' <summary>
    ''' For both data types, a top-level numeric array of 3 elements with Bitcount 4 inside a 16-bit
    ''' container gets one offset per element.
    ''' </summary>
    <Theory>
    <InlineData(enParameterDataType.BITFIELDCOMPOUND)>
    <InlineData(enParameterDataType.PCC)>
    Public Sub TopLevelArrayKeepsAnOffsetPerElement(enType As enParameterDataType)
        Dim oParam As New clsFWParamCommon With {.ID = 5, .Order = 1, .ParameterTypeEn = enType, .Bitcount = 4, .Container_Size = 16, .ArrayEn = enParameterarray.NUMERIC, .ArraySizeNumeric = 3}
        Dim oGroup As New clsFWParametergroup With {.ID = 1, .Order = 1, .FWParameterList = New List(Of clsFWParamCommon) From {oParam}}
        ' FwParamHelper is looked up by the parameter's ID (5); the group, firmware and hardware
        ' info are otherwise empty.
        Dim oHelper = New clsGroupHelper(oGroup, New clsFirmware(), New HardwareInfo()).FwParamHelper(5)
        ' The offsets step by Bitcount and not by Container_Size: element i starts at i × 4,
        ' giving 0, 4 and 8, where a 16-bit step would give 0, 16 and 32.
        Assert.Equal({0, 4, 8}, {oHelper.getOffset(0, 0, 0), oHelper.getOffset(1, 0, 0), oHelper.getOffset(2, 0, 0)})
    End Sub

    ''' <summary>
    ''' The local-group image of LOGICdrive 2.0 is one byte here, and its value must land in the
    ''' parameter detail of the matching ID.
    ''' </summary>
    <Fact>
    Public Sub LogicDrive2LocalImageParsesItsValue()
        Dim oPSC = NewCollection()
        Dim oParam As New clsFWParamCommon With {.ID = 5, .Order = 1, .ParameterTypeEn = enParameterDataType.BITFIELD, .Bitcount = 1, .ArrayEn = enParameterarray.NONE}
        ' The group list is replaced by a single local group holding one 1-bit BITFIELD parameter
        ' with ID 5.
        oPSC.Firmware.FWParameterGroupList = New List(Of clsFWParametergroup) From {New clsFWParametergroup With {.ID = 2, .Order = 2, .IsLocalGroup = True, .FWParameterList = New List(Of clsFWParamCommon) From {oParam}}}
        ' The detail and its generic are built by hand, because buildPSDetailsOfPCFWMapping in
        ' PSCreator does nothing; without them the parse would have nowhere to store the value.
        Dim oDetail As New clsParameterSetDetail With {.FK_F_ParameterID = 5, .ArrayIndex = 1, .ArrayIndex_X = 1, .ArrayIndex_Y = 1}
        Dim oGeneric As New clsFirmwareParameterGeneric(1, 1, 1) With {.FWParameterCommonID = 5}
        oGeneric.addParameterSetDetail3D(oDetail)
        oPSC.ParameterSetList(0).add_FW_FWParameterGenericHT(oGeneric)
        ' parseLCLImage takes the firmware instead of a collection and reaches the set through it;
        ' the single image byte 1 is the value expected in FirmwareValue.
        Assert.Equal(enCommunicationErrors.OK, clsEpromImageHandler.getInstance().parseLCLImage(New PSCreator(), EFirmwareFamily.LOGICdrive2_0Family, oPSC.Firmware, New Byte() {1}))
        Assert.Equal(1, oDetail.FirmwareValue)
    End Sub

    ''' <summary>
    ''' A LOGICdrive metadata record that fills the space up to its end, with no separator after it,
    ''' must keep its last character when parsed.
    ''' </summary>
    <Fact>
    Public Sub LogicDriveImageKeepsTheLastMetadataByte()
        Dim oPSC = NewCollection()
        ' The two-character value leaves room for a third character in the separator's place once
        ' the image is patched below.
        oPSC.Firmware.MetadataFWInterlock.MetadataList = New List(Of clsMetadataElement) From {New clsMetadataElement With {.MetadataType = 7, .Value = "ab"}}
        Dim btImage As Byte() = Nothing
        ' The build writes the record as "7:ab" followed by a separator; if "7:ab" starts at byte
        ' k, the patch below overwrites byte k + 4 (the separator) with 'c'.
        Assert.True(clsEpromImageHandler.getInstance().buildEEPROMImage(New PSCreator(), EFirmwareFamily.LOGICdriveFamily, oPSC, btImage))
        ' The last record ends at the payload without a closing separator: "7:abc".
        btImage(Text.Encoding.ASCII.GetString(btImage).IndexOf("7:ab" & ChrW(&H1D)) + 4) = CByte(AscW("c"c))
        ' Patching changed the image, so the CRC16 over all bytes but the last two is recalculated
        ' and written into those last two bytes; otherwise the parse would stop at the CRC check
        ' before reaching the metadata.
        clsControlboxImage.getLastTwoBytesFromInt(GarroVik.Tools.Utilities.clsCRC.calcCrc16(btImage, 0, btImage.Length - 2)).CopyTo(btImage, btImage.Length - 2)
        Dim oParsed = NewCollection()
        ' The templates a session loads for the records of this scope.
        Dim lstTemplates = GarroVik.clsSessionData.MetadataTemplateList
        ' The session-wide template list is replaced by one FWInterlock template of scope
        ' PARAMETERSET and type PARAMFILE, which the parse of this record relies on.
        GarroVik.clsSessionData.MetadataTemplateList = New List(Of clsMetadataTemplate) From {New clsMetadataTemplate With {.ParameterStructureEn = enParameterStructureType.FWInterlock, .MetadataScopeEn = enMetadataScope.PARAMETERSET, .MetadataTypeEn = enMetadataType.PARAMFILE}}
        ' Finally puts the saved list back even when the parse or its assert fails, so later tests
        ' see the session's templates unchanged.
        Try
            Assert.Equal(enCommunicationErrors.OK, clsEpromImageHandler.getInstance().parseEpromImage(New PSCreator(), EFirmwareFamily.LOGICdriveFamily, btImage, oParsed))
        Finally
            GarroVik.clsSessionData.MetadataTemplateList = lstTemplates
        End Try
        ' Single() also fails unless exactly one metadata record was parsed.
        Assert.Equal("abc", oParsed.Firmware.MetadataFWInterlock.MetadataList.Single().Value)
    End Sub

End Class
