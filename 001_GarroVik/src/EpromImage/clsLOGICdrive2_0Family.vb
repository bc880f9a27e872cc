' Reads and writes a parameter EEPROM image for one firmware family. parse splits an existing byte
' image into header values, checked CRCs, metadata and per-group payload blocks, then loads them
' into a parameter set collection. build turns a collection back into a fixed-size image. Both
' paths first reset and refill three shared lookups through initFwGroupHelper: groups by order,
' group helpers by group ID and parameter helpers by parameter ID. Payload objects kept in
' slPayload by group order then hold each group's bytes, and getParameterValue reads single values
' out of them by bit offset. Global images carry a header ending at byte 28 and two CRCs, local
' (LCL) images are treated as bare payload, and factory images throw NotImplementedException.
Imports System.Runtime.InteropServices
Imports GarroVik.Communication.LIN.ParameterImage
Imports GarroVik.Communication.Base.CB
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.Utilities.clsCRC16
Imports GarroVik.Tools.Utilities.clsConvert
Imports System.ComponentModel
Imports GarroVik.ObjectData
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.CommHigh

Namespace EpromImage
    Public Class clsLOGICdrive2_0Family
        Inherits clsControlboxImage

#Region "Member variables"
        'Format in MFT
        Friend oImageType As HardwareInfo.EFWParameterGroupType = HardwareInfo.EFWParameterGroupType.global
        ''' <summary>
        ''' Header values copied from a parsed image by transferMFTElements; build sets the pointer
        ''' and version fields itself before the header is serialized.
        ''' </summary>
        Private iImageVersion As Integer = 0
        Private oAlignmentModel As HardwareInfo.EAlignmentModel = HardwareInfo.EAlignmentModel.UNKNOWN
        Private iAlignmentLimit As Integer = 0
        Private oConfigVersion As Version = New Version(0, 0, 0, 0)
        Private bConfigVersionApplicable As Boolean = False
        ''' <summary>
        ''' Byte offsets into the image: in built images metadata starts at 28, the payload ends
        ''' just before the two trailing CRC bytes, and free space runs from the metadata end to the
        ''' payload start.
        ''' </summary>
        Private iPointerToMetadataStart As Integer = 0
        Private iPointerToPayloadDataStart As Integer = 0
        Private iPointerToFreeSpaceDataStart As Integer = 0
        'Payload of the eprom image, Sortlist with the parametergroup order number as key
        Private slPayload As New SortedList(Of Integer, clsPayload)
        ''' <summary>
        ''' Local-group payloads, kept apart from slPayload; getPayloadElements serializes only
        ''' slPayload, so nothing stored here reaches a built image.
        ''' </summary>
        Private slPayloadLCL As New SortedList(Of Integer, clsPayload)
        'Helper on FWParametergroup level, dictionary with parametergroup id as key
        Private dicGroupHelper As New Dictionary(Of Integer, clsGroupHelper)
        'Helper on FWParameter level, dictionary with parameter id as key
        Private dicFwParamHelper As New Dictionary(Of Integer, clsFwParamHelper)
        'Support for Firmware.FWParametergroupList, sortedlist for optimized search 
        Private slFwParametergroup As New SortedList(Of Integer, clsFWParametergroup)
        ''' <summary>
        ''' Set from the parsed header, or in build from the firmware's config revision;
        ''' getEEPROMImageElements writes it into the header.
        ''' </summary>
        Public ReadOnly Property ConfigVersion As Version
            Get
                Return Me.oConfigVersion
            End Get
        End Property
#End Region

#Region "Constructor"
        'Constructor only for accessing the content of an exisiting eprom image
        Public Sub New(ByVal oController As IPSCreator, ByVal oFW As clsFirmware)
            ' Assigns through the Firmware property, whereas the building constructor below sets
            ' the fields directly and takes its HardwareInfo from the caller.
            Me.oController = oController
            Me.Firmware = oFW
        End Sub

        'Constructor only for building an new eprom image as byte array with content of one parametersetcollection
        Public Sub New(ByVal oController As IPSCreator, ByVal oFW As clsFirmware, ByVal oHWInfo As HardwareInfo)
            Me.oController = oController
            Me.oFirmware = oFW
            Me.oHardwareInfo = oHWInfo
        End Sub

#End Region

#Region "init hardwareInfo"
        Protected Overrides Sub initHardwareInfo(ByVal oFW As clsFirmware)
            ' When this method supplies the HardwareInfo, its MagicNumber is what parse compares
            ' the first two image bytes against; the alignment model stays UNKNOWN here, and only
            ' a parsed header fills oAlignmentModel.
            Me.oHardwareInfo = New HardwareInfo() With
                         {
                     .DeviceType = oFW.Controlbox.DeviceTypeEn,
                     .MagicNumber = HardwareInfo.EMagicNumber.eFeatureSet,
                     .UseAlignment = oFW.Alignment,
                     .AlignmentModel = HardwareInfo.EAlignmentModel.UNKNOWN,
                     .AlignmentLimit = oFW.AlignmentLimit,
                     .Endian = oFW.EndianEn,
                     .MaxEpromImageSize = oFW.EpromImageSize,
                     .UseFixedEpromImageSize = True,
                     .PointerLength = 2
                 }
        End Sub
        Protected Function getProductInfo(ByVal oControlbox As clsControlbox) As Communication.Base.DataTypes.SProduct
            Return getProductInfo(oControlbox.DeviceTypeEn)
        End Function
        Protected Function getProductInfo(ByVal deviceType As Communication.Base.DataTypes.EDevice) As Communication.Base.DataTypes.SProduct
            Dim sProduct As Communication.Base.DataTypes.SProduct
            Dim dicProducts As Dictionary(Of Communication.Base.DataTypes.EDevice, Communication.Base.DataTypes.SProduct) = Communication.Base.CB.ControlBoxXCP.GetSupportedProducts()

            ' A device missing from the supported-product table gets a default SProduct rather
            ' than an exception, so callers cannot tell the two cases apart by an error.
            If dicProducts.ContainsKey(deviceType) Then
                sProduct = dicProducts(deviceType)
            Else
                sProduct = New Communication.Base.DataTypes.SProduct()
            End If
            Return sProduct
        End Function
#End Region

#Region "Init firmware parametergroups"
        'Helper for fast detailled access to parametergroup information
        Private Sub initFwGroupHelper(ByVal lstFWParameterGroups As List(Of clsFWParametergroup))
            Dim oGroupHelper As clsGroupHelper = Nothing
            Dim iCurrentGroupStartAddress As Integer = 0

            ' Groups get consecutive start addresses in list order: lengths 4, 6 and 8 give starts
            ' 0, 4 and 10. A repeated Order makes SortedList.Add throw ArgumentException. A
            ' repeated ID throws eOrderOfParametergroupsNotUnique. A parameter ID present in two
            ' groups makes dicFwParamHelper.Add throw. Nothing is cleared here, so a second call
            ' on filled collections throws; build and parse reset them first.
            For Each oPG As clsFWParametergroup In lstFWParameterGroups
                'Add Parametergroup from list to sorted list
                Me.slFwParametergroup.Add(oPG.Order, oPG)

                'Create new grouphelper for the parametergroup
                oGroupHelper = New clsGroupHelper(oPG, Me.Firmware, Me.HardwareInfo, iCurrentGroupStartAddress)
                iCurrentGroupStartAddress += oGroupHelper.GroupLength

                'Add groupHelper to groupHelperDictionary
                If Not Me.dicGroupHelper.ContainsKey(oPG.ID) Then
                    Me.dicGroupHelper.Add(oPG.ID, oGroupHelper)
                Else
                    Throw New exGeneralException("Order of parametergroups is not unique", enCommunicationErrors.eOrderOfParametergroupsNotUnique)
                End If

                'Add FWParameter helper to the dictionary ordered by parameter ID for fast access
                For Each p As Integer In oGroupHelper.FwParamHelper.Keys
                    ' Copying the group's leading padding onto each parameter helper lets
                    ' getParameterValue shift the bit offset without looking up the group again.
                    oGroupHelper.FwParamHelper(p).GroupStartPaddingByte = oGroupHelper.StartPaddingByte
                    Me.dicFwParamHelper.Add(p, oGroupHelper.FwParamHelper(p))
                Next
            Next
        End Sub
#End Region

#Region "Methods accessing an existing Parameterimage"
        'Parse the eprom image to find out where to find the Parametergroups
        Public Overrides Function parse(ByVal oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, _
                                        ByVal bImageData As Byte(), _
                                        ByVal oParameterSetCollection As clsParameterSetCollection) _
                                        As enCommunicationErrors
            Dim eCommErr As enCommunicationErrors = enCommunicationErrors.OK
            Me.EEPROMImage = bImageData
            Me.oParamSc = oParameterSetCollection
            Me.slFwParametergroup = New SortedList(Of Integer, clsFWParametergroup)
            Me.dicGroupHelper = New Dictionary(Of Integer, clsGroupHelper)
            Me.dicFwParamHelper = New Dictionary(Of Integer, clsFwParamHelper)

            Select Case oImageType
                Case HardwareInfo.EFWParameterGroupType.global
                    Try
                        'Check if image has correct signature
                        Me.iMagicNumber = clsConvert.convertByteArray2UInt16(Me.EEPROMImage, 0, 2, False)
                        If Me.MagicNumber = Me.HardwareInfo.MagicNumber Then
                            'Parse the global header parameterimage
                            Dim parsedElements As SEEPROMImageParsedElements = MFTHeaderDMS.ParseMFTElements(Me.EEPROMImage)
                            'Check if image and firmware use same configversion
                            If Me.oFirmware.ConfigRevisionVersion.CompareTo(parsedElements.ConfigVersion) = 0 Then
                                'Transfer parsed informations to member variables
                                transferMFTElements(parsedElements)

                                'Check CRCs
                                Me.initMftCRC()
                                Me.checkMftCRC()
                                Me.checkOverallCRC()

                                'Get informations about parametergroups
                                Me.iNumberOfParamGroups = Me.Firmware.FWParameterGroupListGlobal(True).Count
                                ' Group helpers must exist before initPayloadData, which walks
                                ' slFwParametergroup and dicGroupHelper to place each block;
                                ' global blocks then start at the header's payload pointer.
                                initFwGroupHelper(Me.Firmware.FWParameterGroupListGlobal(True))

                                'Read metadata for the parameterset
                                Me.initParameterSetCollectionMetaData()

                                'init global payload data informations for the parametergroups
                                Me.slPayload = New SortedList(Of Integer, clsPayload)
                                initPayloadData(oImageType, Me.iPointerToPayloadDataStart)

                                'set data in parameterset
                                Me.initParameterSet()
                            Else
                                Return enCommunicationErrors.eConfigVersionMismatch
                            End If
                        Else
                            Return enCommunicationErrors.eMagicNumberInvalid
                        End If
                    Catch exCG As exGeneralException
                        ' Errors raised as exGeneralException, such as CRC mismatches, are kept
                        ' and returned at the end. Any other exception, for example an
                        ' out-of-range copy in initPayloadObject, returns eParsingError at once.
                        eCommErr = exCG.getCommunicationError
                    Catch ex As Exception
                        Return enCommunicationErrors.eParsingError
                    End Try

                Case HardwareInfo.EFWParameterGroupType.factory
                    ' This throw sits outside every Try, so unlike other failures it reaches the
                    ' caller instead of becoming an error code; the same holds for the
                    ' unknown-type throw below.
                    Throw New NotImplementedException("FACTORY image build")

                Case HardwareInfo.EFWParameterGroupType.LCL
                    Try
                        ' The local path checks no magic number, header or CRC, and the whole
                        ' array is treated as payload from offset 0. slPayload is not reset here,
                        ' so its existing entries stay and initPayloadData merges local blocks
                        ' into them by order.
                        Me.iNumberOfParamGroups = Me.Firmware.FWParameterGroupListLCL().Count
                        initFwGroupHelper(Me.Firmware.FWParameterGroupListLCL())
                        ' One local payload object per group, made from the first parameter set.
                        Me.slPayloadLCL = New SortedList(Of Integer, clsPayload)
                        For Each oFwPg As clsFWParametergroup In Me.Firmware.FWParameterGroupListLCL()
                            ' ParameterSetList(0) must exist; an empty list raises an exception
                            ' that the generic handler below turns into a fixed numeric error
                            ' code.
                            Me.slPayloadLCL.Add(oFwPg.Order, New clsPayload(Me.Firmware, Me.ParameterSetCollection.ParameterSetList(0), oFwPg, Me.HardwareInfo))
                        Next
                        'init global payload data informations for the parametergroups
                        initPayloadData(oImageType, 0)

                        ' Unlike the global path, which clears the list and adds a new set, this
                        ' reuses the collection's first existing set and calls reinit with True.
                        Me.ParameterSetCollection.ParameterSetList(0).reinit(True, Me, Me.Firmware)

                    Catch exCG As exGeneralException
                        eCommErr = exCG.getCommunicationError
                    Catch ex As Exception
                        Return CType(-171, enCommunicationErrors)
                    End Try
                Case Else
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "parse")
            End Select

            Return eCommErr
        End Function

        ''' <summary>
        ''' Must run before the CRC, metadata and payload steps of parse, which all read the
        ''' pointers copied here.
        ''' </summary>
        Private Sub transferMFTElements(ByVal oElements As SEEPROMImageParsedElements)
            Me.iPointerToMftCRC = oElements.PointerToMftCRC
            Me.iPointerToOverAllCRC = oElements.PointerToOverAllCRC
            Me.iOverallCrc = oElements.OverallCrc
            Me.iEpromImageSize = oElements.EpromImageSize
            Me.iImageVersion = oElements.ImageVersion
            Me.oImageType = oElements.ImageType
            Me.oAlignmentModel = oElements.AlignmentModel
            Me.iAlignmentLimit = oElements.AlignmentLimit
            Me.oConfigVersion = oElements.ConfigVersion
            Me.bConfigVersionApplicable = oElements.ConfigVersionApplicable
            Me.iConfigBuild = oElements.ConfigBuild
            Me.iPassword = oElements.Password
            Me.iCustomerIDBranding = oElements.Branding
            Me.iPointerToPayloadDataStart = oElements.PointerToPayloadDataStart
            Me.iPointerToMetadataStart = oElements.PointerToMetadataStart
        End Sub

        Private Sub initMftCRC()
            ' Reads the two stored MFT CRC bytes. If the pointer plus two bytes falls outside the
            ' image, -1 is stored instead and checkMftCRC compares it like any read value.
            If clsConvert.checkByteLimits(Me.EEPROMImage, Me.iPointerToMftCRC, 2) Then
                Me.MFTCRC = clsConvert.convertByteArray2Int32(Me.EEPROMImage, Me.iPointerToMftCRC, 2, False)
            Else
                Me.MFTCRC = -1
            End If
        End Sub

        ''' <summary>
        ''' Replaces the collection's sets with a single set in PS group 0 with stick mask 0, built
        ''' from the firmware mapping; parse calls this only after initPayloadData has filled
        ''' slPayload.
        ''' </summary>
        Private Sub initParameterSet()
            Dim oPS As clsParameterSet = Nothing
            Dim iFk_F_PSGroupID As Integer = 0 ' 0 ==> Group for default parameters
            Dim iPSGroupNumber As Integer = 0 ' 0 ==> Group for default parameters
            Dim iUserStickMask As Integer = 0
            Me.ParameterSetCollection.Branding = Me.Branding
            Me.ParameterSetCollection.BuildNr = Me.ConfigBuild
            Me.ParameterSetCollection.clearParameterSetList()
            oPS = Me.oController.createParameterSet(Me.ParameterSetCollection, iFk_F_PSGroupID, IChangeLogInterface.enChangeLog.NotChanged) 'template = >no logging
            'set the parameterset group number and the user stick mask number from the hardwareInfo
            oPS.PSGroupNumber = iPSGroupNumber
            oPS.UserStickMask = iUserStickMask
            Me.ParameterSetCollection.addParameterSet(oPS)
            Me.oController.buildPSDetailsOfPCFWMapping(Me.Firmware, oPS, True) 'required to init all parameters

            ' Reinit runs with False and this image as argument. Afterwards the collection's
            ' metadata list is replaced by lstMetaDataForPSC, which keeps its earlier value if no
            ' metadata area was found.
            oPS.reinit(False, Me, Me.Firmware)

            'set metadata content
            Me.ParameterSetCollection.Metadata.MetadataList = Me.lstMetaDataForPSC 'get metadata list
        End Sub

        ''' <summary>
        ''' Fills slPayload with one block per group in ascending group order, then sizes each block
        ''' and copies its bytes out of EEPROMImage.
        ''' </summary>
        Private Sub initPayloadData(ByVal oImageType As HardwareInfo.EFWParameterGroupType, ByVal iPayloadStartAddress As Integer)
            Dim oPayload As clsPayload = Nothing
            Dim iTempOffset As Integer = 0

            ' The set created here only supplies an ID for merging local data elements; the global
            ' branch never uses it.
            Dim parameterset As clsParameterSet = Me.oController.createParameterSet(Me.ParameterSetCollection, 0, IChangeLogInterface.enChangeLog.NotChanged)
            Select Case oImageType
                Case HardwareInfo.EFWParameterGroupType.global
                    For Each fwParamgroup As clsFWParametergroup In Me.slFwParametergroup.Values
                        'Read data from groupool
                        oPayload = New clsPayload()
                        ' Global blocks sit back to back from the given start: with the start at
                        ' 900 and group lengths 40 and 60, the starts are 900 and 940. Adding a
                        ' repeated order throws.
                        oPayload.StartAddress = iPayloadStartAddress + iTempOffset
                        Me.slPayload.Add(fwParamgroup.Order, oPayload)
                        Dim grouphelper As clsGroupHelper = Me.dicGroupHelper(fwParamgroup.ID)
                        iTempOffset += grouphelper.GroupLength
                        oPayload.GroupNumber = fwParamgroup.Order
                    Next
                Case HardwareInfo.EFWParameterGroupType.LCL
                    For Each fwParamgroup As clsFWParametergroup In Me.slFwParametergroup.Values
                        ' Local images have no header, so starts accumulate from 0 by payload
                        ' length. Every local group order must already be in slPayloadLCL, which
                        ' the local parse fills; a missing order throws KeyNotFoundException.
                        oPayload = Me.slPayloadLCL(fwParamgroup.Order)
                        oPayload.StartAddress = iTempOffset
                        'payload object must be added to the other list for further access
                        If Me.slPayload.ContainsKey(fwParamgroup.Order) Then
                            ' If slPayload already holds this order, only the data element for the
                            ' new set's ID is merged into the existing payload, whose own start
                            ' address stays as it was.
                            Me.slPayload(fwParamgroup.Order).addDataElement(parameterset.ID, oPayload.getDataElement(parameterset.ID))
                        Else
                            Me.slPayload.Add(fwParamgroup.Order, oPayload)
                        End If
                        ' Advances by the payload's Length, whereas the global branch advances by
                        ' the helper's GroupLength.
                        iTempOffset += oPayload.Length
                    Next
                Case Else
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsLOGICdriveFamily", "initPayloadData")
            End Select

            'set payload start addresses
            Dim grouphelperx As clsGroupHelper = Nothing
            Dim payloadlength As Integer = 0
            Dim payloadx As clsPayload = Nothing
            Dim interation As Integer = 0
            ' Sizing runs for every group in both branches, so each order in slFwParametergroup
            ' needs an entry in slPayload, or a KeyNotFoundException follows.
            For Each fwParamgroup As clsFWParametergroup In Me.slFwParametergroup.Values
                grouphelperx = Me.dicGroupHelper(fwParamgroup.ID)
                payloadx = Me.slPayload(fwParamgroup.Order)
                payloadlength = grouphelperx.GroupLengthBitCount
                ' A partial byte counts as a whole byte: 64 bits give 8 bytes, 12 bits give 2.
                payloadx.BlockSize = (payloadlength + 7) \ 8
                ' MaxAlignment comes from the group helper, and the copy below reads BlockSize
                ' bytes, not GroupLength.
                payloadx.MaxAlignment = grouphelperx.MaxAlignment
                initPayloadObject(payloadx)
                interation = interation + 1
            Next
        End Sub

        Private Sub initPayloadObject(ByVal oPayloadObject As clsPayload)
            ' Copies BlockSize bytes starting at StartAddress; a block running past the image end
            ' makes Array.Copy throw ArgumentException. The block is stored under key 0, while
            ' getParameterValue looks blocks up by its iParameterSet argument.
            Dim data(0 To oPayloadObject.BlockSize - 1) As Byte
            System.Array.Copy(Me.EEPROMImage, oPayloadObject.StartAddress, data, 0, oPayloadObject.BlockSize)
            oPayloadObject.addGroupData(0, data)
        End Sub

        Private Sub checkOverallCRC()
            ' The CRC starts at the first byte after the two MFT CRC bytes and is bounded by the
            ' overall CRC pointer. With IgnoreCRCErrors set it is still computed but never
            ' compared.
            Dim lngCRC As Long = Tools.Utilities.clsCRC.calcCrc16(Me.EEPROMImage, iPointerToMftCRC + 2, iPointerToOverAllCRC)
            If Not Me.IgnoreCRCErrors Then
                If lngCRC <> Me.OverallCRC Then
                    Throw New exGeneralException("Error: Overall CRC of the global parameter image is not correct", enCommunicationErrors.eOverAllCRCInvalid)
                End If
            End If
        End Sub

        Private Sub checkMftCRC()
            ' Covers the header from byte 0, bounded by the MFT CRC pointer, and is compared with
            ' the value read by initMftCRC.
            Dim lngCRC As Long = Tools.Utilities.clsCRC.calcCrc16(Me.EEPROMImage, 0, Me.iPointerToMftCRC)
            If Not Me.IgnoreCRCErrors Then
                If lngCRC <> Me.MFTCRC Then
                    Throw New exGeneralException("Error: Mft CRC of the global parameter image is not correct", enCommunicationErrors.eMftCRCInvalid)
                End If
            End If
        End Sub

        Private Sub initParameterSetCollectionMetaData()
            Dim lngMetaDataFirstByte As Integer = Me.iPointerToMetadataStart
            Dim lngMetaDataLastByte As Integer = Me.iPointerToPayloadDataStart - 1
            ' Metadata spans from its pointer to the byte before the payload start: metadata at 28
            ' and payload at 200 ask for bytes 28 to 199. It is read only if that range is
            ' non-empty and starts at or after 28, the header end used by build. Otherwise
            ' FreeBytes and lstMetaDataForPSC keep their previous values.
            If lngMetaDataLastByte >= lngMetaDataFirstByte And lngMetaDataFirstByte >= 28 Then 'metadata available
                Dim lngMetaDataLength As Integer = 0
                Dim bMetaData As Byte() = clsControlboxImage.getByteBlockFromByteArray(Me.EEPROMImage, lngMetaDataFirstByte, lngMetaDataLastByte + 1)
                Me.lstMetaDataForPSC = clsControlboxImage.parseMetdata(ObjectData.enParameterStructureType.MultiPS, ObjectData.enMetadataScope.PARAMETERSETCOLLECTION, bMetaData)
                lngMetaDataLength = bMetaData.Length
                ' Free space begins where the returned metadata block ends, and FreeBytes is the
                ' gap from there up to the payload start.
                Me.iPointerToFreeSpaceDataStart = Me.iPointerToMetadataStart + lngMetaDataLength
                Me.FreeBytes = Me.iPointerToPayloadDataStart - Me.iPointerToFreeSpaceDataStart
            End If
        End Sub
        'Get one parameterValue from the eprom image, criticals: no check if parameterset or group is disabled, could lead to variant behaviour
        Public Overrides Function getParameterValue(ByVal oFW As clsFirmware, ByVal iParameterSet As Integer, ByVal iFK_F_ParameterID As Integer, _
                          ByVal iArrayIndex As Integer, ByVal iArrayIndexX As Integer, ByVal iArrayIndexY As Integer) As Long
            ' Throws KeyNotFoundException for a parameter ID with no helper, or for a group order
            ' with no payload block.
            Dim oFwParamHelper As clsFwParamHelper = Me.dicFwParamHelper(iFK_F_ParameterID)
            Dim bPayload As Byte() = Me.slPayload(oFwParamHelper.FwParametergroup.Order).getGroupData(iParameterSet)
            ' The offset is in bits, so the group's leading padding bytes are added times eight: 2
            ' padding bytes and a helper offset of 5 give bit 21.
            Dim iOffSet As Integer = oFwParamHelper.getOffset(iArrayIndex, iArrayIndexX, iArrayIndexY)
            If oFwParamHelper.GroupStartPaddingByte > 0 Then
                iOffSet += oFwParamHelper.GroupStartPaddingByte * 8
            End If
            Return clsFirmwareParameterGeneric.getExtractedFirmwareValue64(bPayload, iOffSet, oFwParamHelper.FwParameterCommon)
        End Function
#End Region

#Region "Methods creating a new Parameterimage"
        'Create new parameterimage from given parametersets
        Public Overloads Overrides Function build(ByVal oImageType As HardwareInfo.EFWParameterGroupType, _
                                                  ByVal oPSC As clsParameterSetCollection, ByVal lstParameterSet As List(Of clsParameterSet), _
                                                  ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean
            Dim bReturn As Boolean = False
            Try
                ' Any exception in this Try, including the factory NotImplementedException, is
                ' caught below and reported as False, with intFreeSpace set to 0 and btImage left
                ' unchanged.
                Me.oImageType = oImageType
                Me.oParamSc = oPSC
                ' A zeroed buffer of the full image size; the image returned at the end is
                ' assembled separately from payloadList.
                bEpromImage = New Byte(0 To HardwareInfo.MaxEpromImageSize - 1) {}
                'Helper for fast detailled access to parametergroup information
                Me.slFwParametergroup = New SortedList(Of Integer, clsFWParametergroup)
                Me.dicGroupHelper = New Dictionary(Of Integer, clsGroupHelper)
                Me.dicFwParamHelper = New Dictionary(Of Integer, clsFwParamHelper)


                Select Case oImageType
                    Case HardwareInfo.EFWParameterGroupType.global
                        initFwGroupHelper(Me.Firmware.FWParameterGroupListGlobal(True))

                        ' Header fields for getEEPROMImageElements. The local branch sets none of
                        ' them, so there iEpromImageSize keeps whatever value the object already
                        ' holds.
                        Me.iMagicNumber = HardwareInfo.MagicNumber
                        Me.iEpromImageSize = HardwareInfo.MaxEpromImageSize
                        Me.iPassword = 0 'parameter not used yet
                        Me.iCustomerIDBranding = Me.ParameterSetCollection.Branding
                        Me.oConfigVersion = Me.Firmware.ConfigRevisionVersion
                        Me.iConfigBuild = Me.ParameterSetCollection.BuildNr
                        Me.iNumberOfParamGroups = Me.Firmware.FWParameterGroupListGlobal(True).Count
                    Case HardwareInfo.EFWParameterGroupType.factory
                        Throw New NotImplementedException("FACTORY image build")
                    Case HardwareInfo.EFWParameterGroupType.LCL
                        initFwGroupHelper(Me.Firmware.FWParameterGroupListLCL)
                        Me.iNumberOfParamGroups = Me.Firmware.FWParameterGroupListLCL().Count
                    Case Else
                        Throw New exGeneralException("Wrong type of FWParametergroup", "clsLOGICdrive2_0Family", "constructor")
                End Select
                Dim payloadList As New List(Of Byte())
                Dim newBytearray As New List(Of Byte())
                ' Payload bytes come from slPayload only, in ascending group order; groups marked
                ' local land in slPayloadLCL and are not written.
                Dim bParamData As Byte() = buildParameterPayloadData()
                Dim bMetadata As Byte() = buildMetadata()
                Dim iOverallCRCPayloadStart As Integer
                Dim iMDStart As Integer

                ' The header occupies bytes 0 to 27 with its CRC at 26 and 27, and metadata starts
                ' at 28, the same lower bound that parse checks.
                iMDStart = 28
                ' IIf always takes its first argument here, so the overall CRC sits in the last
                ' two bytes of the image. Being a function, IIf still evaluates the aligned
                ' alternative.
                Me.iPointerToOverAllCRC = IIf((True), Me.iEpromImageSize - 2, clsConvert.getAlignedOffsetForByte((iMDStart + bParamData.Length + bMetadata.Length) - 2, HardwareInfo.AlignmentLimit))
                Me.iPointerToMftCRC = iMDStart - 2
                Me.iPointerToMetadataStart = iMDStart
                ' Worked layout for a 1024-byte image with 100 payload bytes: iPlstart is 922. If
                ' the reverse-aligned start comes out as 920, the payload fills 920 to 1019, two
                ' filler bytes follow, and the CRC takes 1022 and 1023.
                Dim iPlstart As Integer = Me.iEpromImageSize - bParamData.Length - 2
                iOverallCRCPayloadStart = clsConvert.getReverseAlignedOffsetForByte((Me.iEpromImageSize - bParamData.Length) - 2, HardwareInfo.AlignmentLimit)
                Me.iPointerToPayloadDataStart = IIf((True), clsConvert.getReverseAlignedOffsetForByte(Me.iEpromImageSize - bParamData.Length - 2, HardwareInfo.AlignmentLimit), clsConvert.getAlignedOffsetForByte(iMDStart + bMetadata.Length, HardwareInfo.AlignmentLimit))
                Dim iCRC As Integer = 0
                ' The header is built only after every pointer is set, because
                ' getEEPROMImageElements copies them; the MFT CRC comes back through the ByRef
                ' iCRC.
                Dim bMFT As Byte() = MFTHeaderDMS.BuildMFT(Me.HardwareInfo, Me.getEEPROMImageElements(), iCRC)
                Me.MFTCRC = iCRC
                payloadList.Add(bMFT)
                payloadList.Add(bMetadata)
                Me.iPointerToFreeSpaceDataStart = Me.iPointerToMetadataStart + bMetadata.Length
                ' A zero-filled gap between the metadata end and the payload start; when this is
                ' zero or negative, nothing is inserted.
                intFreeSpace = Me.iPointerToPayloadDataStart - Me.iPointerToFreeSpaceDataStart
                If intFreeSpace > 0 Then
                    Dim bFreespace As Byte() = New Byte(0 To intFreeSpace - 1) {}
                    payloadList.Add(bFreespace)
                End If
                payloadList.Add(bParamData)
                ' Filler that keeps the overall CRC in the last two bytes once the payload has
                ' moved to its aligned start.
                Dim bits As Byte() = New Byte(0 To iPlstart - iOverallCRCPayloadStart - 1) {}
                payloadList.Add(bits)

                'loop to get the byte arrays from the list
                newBytearray = (From o In payloadList Select CType(o.Clone, Byte())).ToList()

                'remove mft header that a CRC calulation over the entire image can be done
                newBytearray.RemoveAt(0)
                'calculate CRC over entire image
                Me.OverallCRC = ControlBoxXCP.CalculateCRC16CCITT1021(newBytearray)


                ' The overall CRC covers every part except the MFT header: metadata, free space,
                ' payload and filler. Only the first two bytes of BitConverter's machine-order
                ' output are appended.
                Dim overallbyte As Byte() = BitConverter.GetBytes(OverallCRC)
                payloadList.Add(New Byte() {overallbyte(0), overallbyte(1)})
                'get all Parameters in the Eprom
                Me.EEPROMImage = clsConvert.convertListOfByteArraysToByteArray(payloadList)
                ' The size check applies only when MaxEpromImageSize is positive.
                If HardwareInfo.MaxEpromImageSize > 0 AndAlso Me.EEPROMImage.Length > HardwareInfo.MaxEpromImageSize Then
                    Throw New exEpromSizeException("There is not enough space in the eprom for parametersetcollection", "clsLOGICdriveFamily2_0", "build")
                End If

                btImage = Me.EEPROMImage
                Me.FreeBytes = intFreeSpace
                bReturn = True
            Catch ex As Exception
                intFreeSpace = 0
                bReturn = False
            End Try
            Return bReturn
        End Function

        ''' <summary>
        ''' Packs the header values for MFTHeaderDMS.BuildMFT. Neither CRC value is included, and
        ''' the pointers must already be set.
        ''' </summary>
        Private Function getEEPROMImageElements() As SEEPROMImageBuildElements
            Dim oElement As New SEEPROMImageBuildElements
            'config data
            oElement.ImageType = oImageType
            oElement.PointerToOverAllCRC = Me.iPointerToOverAllCRC
            oElement.ConfigVersion = Me.ConfigVersion
            oElement.ConfigBuild = Me.ConfigBuild
            oElement.Password = Me.Password
            oElement.Branding = Me.Branding
            oElement.PointerToPayloadDataStart = Me.iPointerToPayloadDataStart
            oElement.PointerToMetadataStart = Me.iPointerToMetadataStart

            Return oElement
        End Function

        Private Function buildParameterPayloadData() As Byte()
            Me.initPayLoad()
            Return Me.getPayloadElements()
        End Function

        ''' <summary>
        ''' Concatenates payload blocks in ascending group order, the same order the global parse
        ''' uses to assign start addresses.
        ''' </summary>
        Private Function getPayloadElements() As Byte()
            Dim btList As New List(Of Byte())
            For Each pair As KeyValuePair(Of Integer, clsPayload) In Me.slPayload
                Dim byteArray As Byte() = pair.Value.getPayloadObjectAsByteArray

                btList.Add(byteArray)
            Next

            Return convertListOfByteArraysToByteArray(btList)
        End Function

        Private Function buildMetadata() As Byte()
            'list metadata to byte array
            Return clsMetadataElement.getByteArrayFromMetadataArrayList(Me.ParameterSetCollection.Metadata.MetadataList)
        End Function

        ''' <summary>
        ''' Walks every firmware in FWParameterGroupListsGlobal(False) and uses the first set of
        ''' that firmware's first collection as the data source; an empty list there throws.
        ''' </summary>
        Private Sub initPayLoad()
            Dim payload As clsPayload = Nothing
            Me.slPayload = New SortedList(Of Integer, clsPayload)
            Me.slPayloadLCL = New SortedList(Of Integer, clsPayload)
            Dim oParameterSet As clsParameterSet = Nothing
            For Each kvp As KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)) In Me.Firmware.FWParameterGroupListsGlobal(False)
                oParameterSet = kvp.Key.ParameterSetCollectionList(0).ParameterSetList(0)
                For Each oFwPg As clsFWParametergroup In kvp.Value
                    'validate if parametergroup is in the restricted list
                    If Not oFwPg.IsLocalGroup Then
                        payload = New clsPayload(Me.Firmware, oParameterSet, oFwPg, Me.HardwareInfo)
                        ' Groups sharing an order across firmwares merge into one payload: the
                        ' later set's data element is added under its parameter set ID.
                        If Me.slPayload.ContainsKey(oFwPg.Order) Then
                            Me.slPayload(oFwPg.Order).addDataElement(oParameterSet.ID, payload.getDataElement(oParameterSet.ID))
                        Else
                            Me.slPayload.Add(oFwPg.Order, payload)
                        End If
                        ' dicGroupHelper must already hold the group ID, so initFwGroupHelper has
                        ' to run first. On a merge, the padding and group number go to the new
                        ' object, and the stored payload keeps the values it got when first added.
                        Dim groupHelper = Me.dicGroupHelper(oFwPg.ID)
                        payload.PreGroupPaddingBytes = groupHelper.StartPaddingByte
                        payload.GroupNumber = oFwPg.Order
                    Else
                        ' Local groups are collected apart in slPayloadLCL and get no pre-group
                        ' padding.
                        payload = New clsPayload(Me.Firmware, oParameterSet, oFwPg, Me.HardwareInfo)
                        If Me.slPayloadLCL.ContainsKey(oFwPg.Order) Then
                            Me.slPayloadLCL(oFwPg.Order).addDataElement(oParameterSet.ID, payload.getDataElement(oParameterSet.ID))
                        Else
                            Me.slPayloadLCL.Add(oFwPg.Order, payload)
                        End If
                        payload.GroupNumber = oFwPg.Order
                    End If

                Next
            Next
        End Sub
#End Region


    End Class
End Namespace
