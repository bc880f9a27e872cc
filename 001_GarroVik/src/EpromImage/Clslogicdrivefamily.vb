' Reads and writes the EEPROM image of the logic device family. The image holds a header table
' (MFT) with pointers, version and length entries and its own CRC. After it come metadata, the
' parameter payload of every firmware in the interlock chain, raw extended blocks, optional free
' space and a closing overall CRC. Parsing checks the magic number and both CRCs, registers group
' helpers per firmware, cuts the payload into per-group blocks and rebuilds one parameter set per
' firmware; getParameterValue extracts values from those blocks. Building registers the same
' helpers, serialises metadata, payload and stored blocks, then writes the MFT twice, because the
' CRC pointer is only known once every block is sized. The per-firmware dictionaries and pointer
' fields are shared state filled step by step, so the call order inside parse and build matters.
Imports GarroVik.CommHigh
Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.Communication.LDData.CommandObjects.Base
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.Utilities.clsConvert
Imports OD = GarroVik.ObjectData

Namespace EpromImage
    Partial Public Class clsLOGICdriveFamily
        Inherits GarroVik.EpromImage.clsControlboxImage

        'Sub class for LogicDrive, LogicStart, LogicTrace and LogicView
        ' The eprom system should support one parameterset with more than one parameterset collection for each firmware

#Region "Constructor"
        ''' <summary>
        ''' Sets only the controller; Firmware and HardwareInfo, which parse and build both read,
        ''' are not assigned here.
        ''' </summary>
        Public Sub New(oController As IPSCreator)
            MyBase.new()
            Me.oController = oController
        End Sub

        ''' <summary>
        ''' Derives HardwareInfo through initHardwareInfo, so device type, alignment, endianness and
        ''' maximum image size come from this firmware.
        ''' </summary>
        Public Sub New(oController As IPSCreator, oFW As OD.clsFirmware)
            MyBase.new()
            Me.oController = oController
            oFirmware = oFW
            initHardwareInfo(Firmware)
        End Sub

        ''' <summary>
        ''' Takes a ready HardwareInfo and skips initHardwareInfo, so the magic number that parse
        ''' checks is whatever this object carries.
        ''' </summary>
        Public Sub New(oController As IPSCreator, oFW As OD.clsFirmware, oHWInfo As HardwareInfo)
            MyBase.New()
            Me.oController = oController
            oFirmware = oFW
            oHardwareInfo = oHWInfo
        End Sub
#End Region

        ''' <summary>
        ''' The magic number is fixed to LOGICDRIVE1, which parse compares with the image's first
        ''' two bytes. The pointer length matches the 4-byte pointers written into the MFT. Fixed
        ''' image size is off, so buildFreeSpace adds no filler.
        ''' </summary>
        Protected Overrides Sub initHardwareInfo(oFW As OD.clsFirmware)
            oHardwareInfo = New GarroVik.Communication.Base.DataTypes.HardwareInfo With {
                .DeviceType = oFW.Controlbox.DeviceTypeEn,
                .MagicNumber = HardwareInfo.EMagicNumber.LOGICDRIVE1,
                .UseAlignment = oFW.Alignment,
                .AlignmentModel = HardwareInfo.EAlignmentModel.unknown,
                .AlignmentLimit = oFW.AlignmentLimit,
                .Endian = oFW.EndianEn,
                .MaxEpromImageSize = oFW.EpromImageSize,
                .UseFixedEpromImageSize = C_USE_FIXED_EEPROM_IMAGE_SIZE,
                .PointerLength = C_POINTER_BYTES
            }
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Config version of the base firmware. Parse reads it from MFT bytes 10 to 12; build takes
        ''' it from FWInterlockBase. It stays 0.0.0 until either runs.
        ''' </summary>
        Private oConfigRevisionVersionBase As Version = New Version(0, 0, 0)
        Public Property ConfigRevisionVersionBase() As Version
            Get
                Return oConfigRevisionVersionBase
            End Get
            Private Set(ByVal Value As Version)
                oConfigRevisionVersionBase = Value
            End Set
        End Property

        ''' <summary>
        ''' Byte length of the base firmware's payload, MFT bytes 18 and 19. On parse it locates the
        ''' extended blocks (payload start plus this length); on build buildMFT stores the first
        ''' firmware's summed group length here.
        ''' </summary>
        Private uLengthOfPayloadDataBase As UInt16
        Public Property LengthOfPayloadDataBase() As UInt16
            Get
                Return uLengthOfPayloadDataBase
            End Get
            Private Set(ByVal Value As UInt16)
                uLengthOfPayloadDataBase = Value
            End Set
        End Property

        ''' <summary>
        ''' Number of 6-byte MFT table entries starting at offset 22. On build it is the count of
        ''' non-base firmwares plus stored extended blocks.
        ''' </summary>
        Private iCountExtDtaEntries As Integer = 0
        Public Property CountExtDtaEntries() As Integer
            Get
                Return iCountExtDtaEntries
            End Get
            Private Set(ByVal Value As Integer)
                iCountExtDtaEntries = Value
            End Set
        End Property

        ''' <summary>
        ''' False both for a list never created and for an empty one.
        ''' </summary>
        Public ReadOnly Property HasExtendedParameterBlockList() As Boolean
            Get
                Return ExtendedParameterBlockList IsNot Nothing AndAlso ExtendedParameterBlockList.Count <> 0
            End Get
        End Property

        ''' <summary>
        ''' After parse it holds one entry per MFT table entry, parsable or not. After build it
        ''' holds one block per firmware payload from getPayloadElements, followed by the
        ''' collection's stored extended blocks.
        ''' </summary>
        Private lstExtendedParameterBlock As List(Of clsExtendedParameterBlock)
        Public Property ExtendedParameterBlockList As List(Of clsExtendedParameterBlock)
            Get
                Return lstExtendedParameterBlock
            End Get
            Private Set(value As List(Of clsExtendedParameterBlock))
                lstExtendedParameterBlock = value
            End Set
        End Property

#End Region

#Region "Methods"

        ''' <summary>
        ''' Reads a bare payload of the current firmware only: no magic number, MFT or CRC checks,
        ''' and groups are sliced from offset 0. This is the layout of the RawData that
        ''' getPayloadElements stores per firmware. Passing True limits both the group helpers and
        ''' the parameter sets to the current firmware.
        ''' </summary>
        Public Function parseExtendedParameterBlock(bImageData As Byte(), oParameterSetCollection As OD.clsParameterSetCollection) As enCommunicationErrors
            ' 0 means success. An exGeneralException supplies its own error code; any other
            ' exception maps to GUIThreadError.
            Dim oError As enCommunicationErrors = 0

            Try
                EEPROMImage = bImageData
                iNumberOfParamGroups = Firmware.FWParameterGroupListGlobal(True).Count

                initFwGroupHelper(True)
                initPayloadData(HardwareInfo.EFWParameterGroupType.Global, 0)

                initParameterSets(True)

            Catch ex As exGeneralException
                oError = ex.getCommunicationError

            Catch ex As Exception
                oError = enCommunicationErrors.GUIThreadError
            End Try

            Return oError
        End Function

        ''' <summary>
        ''' Implementation for the parsing of an image
        ''' </summary>
        ''' <param name="oImageType">Local or global imagetype</param>
        ''' <param name="bImageData">The complete image data</param>
        ''' <param name="oParameterSetCollection">The parameterset collection that need to be filled</param>
        Public Overrides Function parse(oImageType As HardwareInfo.EFWParameterGroupType, bImageData As Byte(), oParameterSetCollection As OD.clsParameterSetCollection) As enCommunicationErrors
            Dim oError As enCommunicationErrors = 0

            ' Image and collection go onto fields before the Select because every helper called
            ' below reads them from there.
            EEPROMImage = bImageData
            oParamSc = oParameterSetCollection

            Select Case oImageType
                Case HardwareInfo.EFWParameterGroupType.Global
                    Try
                        ' The first two bytes of the image hold the magic number.
                        iMagicNumber = clsConvert.convertByteArray2UInt16(EEPROMImage, 0, C_MAGICNUMBER_BYTES)

                        ' A different magic number means the image is not of this device family,
                        ' so nothing further is parsed.
                        If MagicNumber = HardwareInfo.MagicNumber Then
                            ' parseMFTElements has to come first: it sets the pointers that the
                            ' CRC checks, the metadata parse and the payload slicing read. Helpers
                            ' have to be registered before initPayloadData looks them up by
                            ' firmware and group ID.
                            parseMFTElements()
                            iNumberOfParamGroups = Firmware.FWParameterGroupListGlobal(False).Count

                            ' False walks the whole interlock chain from the current firmware down
                            ' to the base, registering each firmware's groups.
                            initFwGroupHelper(False)
                            ' Each CRC check throws exGeneralException unless IgnoreCRCErrors is
                            ' set; the catch below turns that into the returned code.
                            initMftCRC()
                            checkMftCRC()
                            checkOverallCRC()
                            initParameterSetCollectionMetaData()
                            ' Global groups are read from the payload pointer stored at MFT bytes
                            ' 14 to 17 and follow one another without gaps.
                            initPayloadData(oImageType, iPointerToPayloadDataStart)
                            initParameterSetCollection()
                            initParameterSets(False)
                        Else
                            oError = enCommunicationErrors.DeviceTypeDoesNotFitData
                        End If

                    Catch ex As exGeneralException
                        oError = ex.getCommunicationError

                    Catch ex As Exception
                        oError = enCommunicationErrors.GUIThreadError
                    End Try

                ' The local path needs a parameter set at index 0 of ParameterSetCollection. If
                ' there is none, the failure surfaces as LocalFwNotRegisteredOnImage through the
                ' generic catch.
                Case HardwareInfo.EFWParameterGroupType.LCL
                    Try
                        iNumberOfParamGroups = Firmware.FWParameterGroupListLCL.Count
                        initFwGroupHelperLCL()

                        ' Local payloads are built only for the parameter set at index 0.
                        initPayLoadLCL(ParameterSetCollection.ParameterSetList.Item(0))

                        ' In the local case initPayloadData counts addresses from the start of
                        ' bImageData and ignores the start address passed here.
                        initPayloadData(oImageType, 0)

                        ParameterSetCollection.ParameterSetList(0).reinit(True, Me, Firmware)

                    Catch ex As exGeneralException
                        oError = ex.getCommunicationError

                    Catch ex As Exception
                        ' Any non-exGeneralException failure in the local path, such as a group
                        ' Order missing from slPayloadLCL, is reported as
                        ' LocalFwNotRegisteredOnImage rather than GUIThreadError.
                        oError = enCommunicationErrors.LocalFwNotRegisteredOnImage
                    End Try

                Case Else
                    ' Thrown outside any Try, so an unsupported group type reaches the caller as
                    ' an exception instead of a return code.
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "parse")
            End Select

            Return oError
        End Function
        ''' <summary>
        ''' Registers group helpers for the whole chain and for the current local groups without
        ''' reading the image. Errors are mapped the same way as in parse.
        ''' </summary>
        Private Function initOffsets() As enCommunicationErrors
            Dim oError As enCommunicationErrors = 0

            Try
                initFwGroupHelper(Firmware.FWParameterGroupListsGlobal(False))
                initFwGroupHelperLCL()

            Catch ex As exGeneralException
                oError = ex.getCommunicationError

            Catch ex As Exception
                oError = enCommunicationErrors.GUIThreadError
            End Try

            Return oError
        End Function

        ''' <summary>
        ''' Groups registered per firmware, sorted by Order. Its enumeration order drives both the
        ''' payload address assignment and the copy pass in initPayloadData.
        ''' </summary>
        Private slFwParametergroup As Dictionary(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup))
        ''' <summary>
        ''' Group helper per firmware and group ID; it supplies group length, bit length and maximum
        ''' alignment.
        ''' </summary>
        Private dicGroupHelper As Dictionary(Of clsFirmware, Dictionary(Of Integer, clsGroupHelper)) = New Dictionary(Of clsFirmware, Dictionary(Of Integer, clsGroupHelper))
        ''' <summary>
        ''' Parameter helper per firmware and parameter ID; getParameterValue uses it to find a
        ''' parameter's group and byte offset.
        ''' </summary>
        Private dicFwParamHelper As Dictionary(Of clsFirmware, Dictionary(Of Integer, clsFwParamHelper)) = New Dictionary(Of clsFirmware, Dictionary(Of Integer, clsFwParamHelper))

        ''' <summary>
        ''' Sums group lengths per firmware over a list of (firmware, groups) pairs; a firmware that
        ''' appears twice gets its lengths added. buildMFT writes the first enumerated entry into
        ''' the header as the base payload and every later one as a table entry, so the order of the
        ''' incoming list matters.
        ''' </summary>
        Private Function initFwGroupHelper(lstFWParameterGroups As List(Of KeyValuePair(Of OD.clsFirmware, List(Of OD.clsFWParametergroup)))) As Dictionary(Of clsFirmware, Integer)
            Dim oDictFwGroupLengths As New Dictionary(Of clsFirmware, Integer)

            For Each item In lstFWParameterGroups
                Dim iFwGroupLenght As Integer = initFwGroupHelper(item.Key, item.Value)
                If Not oDictFwGroupLengths.ContainsKey(item.Key) Then
                    oDictFwGroupLengths.Add(item.Key, iFwGroupLenght)
                Else
                    oDictFwGroupLengths(item.Key) += iFwGroupLenght
                End If
            Next

            Return oDictFwGroupLengths
        End Function

        ''' <summary>
        ''' Walks from Firmware through FWInterlockPrecursor until IsFWInterlockBase, registering
        ''' each firmware's global groups. With bLimit2CurrentFW the loop ends after the first pass.
        ''' Example: a chain current, precursor, base with lengths 40, 30 and 20 returns 90, or 40
        ''' when limited.
        ''' </summary>
        Private Function initFwGroupHelper(bLimit2CurrentFW As Boolean) As Integer
            Dim iReturn As Integer = 0
            Dim bBase As Boolean = False
            Dim oFW As clsFirmware = Firmware

            Do
                iReturn += initFwGroupHelper(oFW, oFW.FWParameterGroupListGlobal(True))
                If Not oFW.IsFWInterlockBase Then
                    oFW = oFW.FWInterlockPrecursor
                Else
                    bBase = True
                End If
            Loop Until bBase Or bLimit2CurrentFW

            Return iReturn
        End Function

        ''' <summary>
        ''' Registers the current LCL groups under the current Firmware key and returns their total
        ''' length; returns 0 when there is no current LCL interlock.
        ''' </summary>
        Private Function initFwGroupHelperLCL() As Integer
            If Firmware.HasFWInterlockCurrentLCL Then
                Return initFwGroupHelper(Firmware, Firmware.FWInterlockCurrentLCL.FWParameterGroupListLCL)
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Registers each group of one firmware into the three helper dictionaries and returns the
        ''' sum of their GroupLength values.
        ''' </summary>
        Private Function initFwGroupHelper(oFW As OD.clsFirmware, lstFWParameterGroups As List(Of OD.clsFWParametergroup)) As Integer
            Dim iReturn As Integer = 0

            For Each oFWParametergroup As clsFWParametergroup In lstFWParameterGroups
                Dim oGroupHelper As clsGroupHelper

                If Not slFwParametergroup.ContainsKey(oFW) Then
                    slFwParametergroup.Add(oFW, New SortedList(Of Integer, clsFWParametergroup))
                End If
                ' SortedList.Add throws ArgumentException on a repeated Order within one firmware;
                ' callers treat it as a generic exception.
                slFwParametergroup.Item(oFW).Add(oFWParametergroup.Order, oFWParametergroup)

                oGroupHelper = New clsGroupHelper(oFWParametergroup, Firmware, HardwareInfo, 0)

                iReturn += oGroupHelper.GroupLength

                If Not dicGroupHelper.ContainsKey(oFW) Then
                    dicGroupHelper.Add(oFW, New Dictionary(Of Integer, clsGroupHelper))
                End If
                ' A repeated group ID for the same firmware throws exGeneralException with
                ' FWParametergroupOrderNotUnique.
                If Not dicGroupHelper.Item(oFW).ContainsKey(oFWParametergroup.ID) Then
                    dicGroupHelper.Item(oFW).Add(oFWParametergroup.ID, oGroupHelper)
                Else
                    Throw New exGeneralException("Order of parametergroups is not unique", enCommunicationErrors.FWParametergroupOrderNotUnique)
                End If

                If Not dicFwParamHelper.ContainsKey(oFW) Then
                    dicFwParamHelper.Add(oFW, New Dictionary(Of Integer, clsFwParamHelper))
                End If
                ' Dictionary.Add throws on a parameter ID already registered for this firmware, so
                ' within one firmware a parameter can belong to only one group.
                For Each iFK_F_ParameterID As Integer In oGroupHelper.FwParamHelper.Keys
                    dicFwParamHelper.Item(oFW).Add(iFK_F_ParameterID, oGroupHelper.FwParamHelper.Item(iFK_F_ParameterID))
                Next
            Next

            Return iReturn
        End Function

        ''' <summary>
        ''' Reads the two stored MFT CRC bytes just before the metadata. The value is -1 when the
        ''' pointer lies outside the image, and checkMftCRC compares against that value.
        ''' </summary>
        Private Sub initMftCRC()
            If clsConvert.checkByteLimits(EEPROMImage, iPointerToMftCRC, C_MFTCRC_BYTES) Then
                MFTCRC = clsConvert.convertByteArray2Int32(EEPROMImage, iPointerToMftCRC, C_MFTCRC_BYTES)
            Else
                MFTCRC = -1
            End If
        End Sub

        ''' <summary>
        ''' Payload blocks per firmware keyed by group Order; getPayloadElements and
        ''' getParameterValue both read it.
        ''' </summary>
        Private slPayload As Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload)) = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload))
        ''' <summary>
        ''' Local payload blocks keyed by Order; during build they are shared across all firmwares
        ''' of the chain.
        ''' </summary>
        Private slPayloadLCL As SortedList(Of Integer, clsPayload) = New SortedList(Of Integer, clsPayload)
        ''' <summary>
        ''' Builds the current firmware's local payloads for one parameter set. A repeated Order
        ''' merges this set's data element into the payload already stored instead of adding a
        ''' second one.
        ''' </summary>
        Private Sub initPayLoadLCL(oParameterSet As clsParameterSet)
            Dim oPayloadObject As clsPayload = Nothing

            ' Both collections are replaced, so global payloads already in slPayload are dropped
            ' before the local ones are added.
            slPayloadLCL = New SortedList(Of Integer, clsPayload)
            slPayload = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload))

            For Each oFWParametergroup As clsFWParametergroup In Firmware.FWParameterGroupListLCL
                oPayloadObject = New clsPayload(Firmware, oParameterSet, oFWParametergroup, HardwareInfo)

                If slPayloadLCL.ContainsKey(oFWParametergroup.Order) Then
                    slPayloadLCL.Item(oFWParametergroup.Order).addDataElement(oParameterSet.ID, oPayloadObject.getDataElement(oParameterSet.ID))
                Else
                    slPayloadLCL.Add(oFWParametergroup.Order, oPayloadObject)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Offset of the first metadata byte, directly after the MFT CRC.
        ''' </summary>
        Private iPointerToMetadataStart As Integer = 0
        ''' <summary>
        ''' Offset of the first payload byte. Parse reads it from the MFT; buildMFT computes it from
        ''' the table size and the metadata length.
        ''' </summary>
        Private iPointerToPayloadDataStart As Integer = 0
        ''' <summary>
        ''' Offset right after the base firmware's payload.
        ''' </summary>
        Private iPointerToExtendedParameterBlock As Integer = 0
        ''' <summary>
        ''' Offset after the parsable extended blocks on parse, or after the payload of all
        ''' firmwares on build.
        ''' </summary>
        Private iPointerToNonParsablePartOfExtendedParameterBlock As Integer = 0

        ''' <remarks>
        ''' iPayloadStartAddress is 0 for the build action, because the metadata and the paramductors have been
        ''' already initialized and are present, the addresses of the payload data are adapted when the parse action is used
        ''' because # the metadata are not present at that moment.
        ''' This is exactly the way as it is used in NetworkController.
        ''' </remarks>
        Private Sub initPayloadData(oImageType As HardwareInfo.EFWParameterGroupType, iPayloadStartAddress As Integer)
            Dim oPayloadDataObject As clsPayload
            Dim iLength As Integer = 0
            ' Its ID selects the data element merged into an existing payload in the local case.
            Dim oParameterSet As clsParameterSet = oController.createParameterSet(ParameterSetCollection, 0, IChangeLogInterface.enChangeLog.NewEntry)
            Dim oGroupHelper As clsGroupHelper

            Select Case oImageType
                Case HardwareInfo.EFWParameterGroupType.Global
                    'add data for Global parameters
                    For Each item As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) In slFwParametergroup
                        If Not slPayload.ContainsKey(item.Key) Then
                            slPayload.Add(item.Key, New SortedList(Of Integer, clsPayload))
                        End If

                        For Each oFWParametergroup As clsFWParametergroup In item.Value.Values
                            oPayloadDataObject = New clsPayload()
                            ' Groups are laid end to end across firmwares in dictionary order.
                            ' Example: start 100 with group lengths 12 and 8 gives addresses 100
                            ' and 112, and the next firmware starts at 120.
                            oPayloadDataObject.StartAddress = iPayloadStartAddress + iLength
                            slPayload.Item(item.Key).Add(oFWParametergroup.Order, oPayloadDataObject)

                            ' Lengths come from the helpers registered earlier; without that
                            ' registration Item throws KeyNotFoundException.
                            oGroupHelper = dicGroupHelper.Item(item.Key).Item(oFWParametergroup.ID)
                            iLength += oGroupHelper.GroupLength
                            oPayloadDataObject.GroupNumber = oFWParametergroup.Order
                        Next
                    Next
                Case HardwareInfo.EFWParameterGroupType.LCL
                    'add data for local parameters
                    For Each item As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) In slFwParametergroup
                        ' Local payloads are all filed under the current Firmware key, whichever
                        ' firmware the group list belongs to.
                        If Not slPayload.ContainsKey(Firmware) Then
                            slPayload.Add(Firmware, New SortedList(Of Integer, clsPayload))
                        End If

                        For Each oFWParametergroup As clsFWParametergroup In item.Value.Values
                            ' Takes the payload initPayLoadLCL built; an Order missing from
                            ' slPayloadLCL throws KeyNotFoundException.
                            oPayloadDataObject = slPayloadLCL(oFWParametergroup.Order)
                            ' Local start addresses count from 0 and ignore iPayloadStartAddress.
                            oPayloadDataObject.StartAddress = iLength
                            If slPayload.ContainsKey(Firmware) AndAlso slPayload(Firmware).ContainsKey(oFWParametergroup.Order) Then
                                slPayload(Firmware)(oFWParametergroup.Order).addDataElement(oParameterSet.ID, oPayloadDataObject.getDataElement(oParameterSet.ID))
                            Else
                                slPayload(Firmware).Add(oFWParametergroup.Order, oPayloadDataObject)
                            End If

                            ' Local offsets advance by the payload's own Length, not by a group
                            ' helper length.
                            iLength += oPayloadDataObject.Length
                        Next
                    Next
                Case Else
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsLOGICdriveFamily", "initPayloadData")
            End Select

            Dim iBits4Bytes As Integer
            Dim oPayload As clsPayload = Nothing
            Dim iCounterElements As Integer = 0

            oGroupHelper = Nothing
            ' Second pass: with every address fixed, each group's bytes are copied out of the
            ' image.
            For Each item As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) In slFwParametergroup
                For Each oFWParametergroup As clsFWParametergroup In item.Value.Values
                    oGroupHelper = dicGroupHelper.Item(item.Key).Item(oFWParametergroup.ID)
                    oPayload = slPayload.Item(item.Key).Item(oFWParametergroup.Order)
                    iBits4Bytes = oGroupHelper.GroupLengthBitCount
                    ' A partial byte counts as a whole byte: 96 bits give a 12-byte block, 92
                    ' bits too.
                    oPayload.BlockSize = (iBits4Bytes + 7) \ 8
                    oPayload.MaxAlignment = oGroupHelper.MaxAlignment

                    ' Array.Copy throws when StartAddress plus BlockSize runs past the end of the
                    ' image; the callers turn that into an error code.
                    initPayloadObject(oPayload)
                    iCounterElements += 1
                Next
            Next
        End Sub

        ''' <summary>
        ''' Stores the group's bytes in data slot 0, the slot getParameterValue reads when
        ''' iParameterSet is 0.
        ''' </summary>
        Private Sub initPayloadObject(oPayloadObject As clsPayload)
            Dim bData(oPayloadObject.BlockSize - 1) As Byte

            Array.Copy(EEPROMImage, oPayloadObject.StartAddress, bData, 0, oPayloadObject.BlockSize)
            oPayloadObject.addGroupData(0, bData)
        End Sub

        ''' <summary>
        ''' Hands the metadata parsed by initParameterSetCollectionMetaData to the interlock
        ''' endpoint firmware, so it has to run after that call. When the metadata region is empty,
        ''' lstMetaDataForPSC is not refreshed before this assignment.
        ''' </summary>
        Private Sub initParameterSetCollection()
            Firmware.FWInterlockEndpoint.MetadataFWInterlock.MetadataList = lstMetaDataForPSC
        End Sub

        ''' <summary>
        ''' Uses the same chain walk as initFwGroupHelper(Boolean). In parse both receive the same
        ''' flag, so parameter sets are created for the firmwares whose helpers were registered.
        ''' </summary>
        Private Sub initParameterSets(bLimit2CurrentFW As Boolean)
            Dim bBase As Boolean = False
            Dim oFW As clsFirmware = Firmware

            Do
                initParameterSet(oFW)

                If Not oFW.IsFWInterlockBase Then
                    oFW = oFW.FWInterlockPrecursor
                Else
                    bBase = True
                End If
            Loop Until bBase Or bLimit2CurrentFW
        End Sub

        ''' <summary>
        ''' Clears the firmware's first collection and adds one new set with ID 0, group number 0
        ''' and user stick mask 0. The collection is stamped with the parsed branding and build
        ''' number, the controller maps the PC details, and the set is reinitialised against this
        ''' image.
        ''' </summary>
        Private Sub initParameterSet(oFW As clsFirmware)
            Dim oParameterSet As clsParameterSet = Nothing
            Dim iParameterSetId As Integer = 0
            Dim iPSGroupNumber As Integer = 0
            Dim iUsersticksMask As Integer = 0
            Dim oParameterSetCollection As OD.clsParameterSetCollection = oFW.ParameterSetCollectionList.Item(0)

            oParameterSetCollection.Branding = Branding
            oParameterSetCollection.BuildNr = ConfigBuild
            oParameterSetCollection.clearParameterSetList()
            oParameterSet = oController.createParameterSet(oParameterSetCollection, iParameterSetId, IChangeLogInterface.enChangeLog.NewEntry)
            oParameterSet.PSGroupNumber = iPSGroupNumber
            oParameterSet.UserStickMask = iUsersticksMask
            oParameterSetCollection.addParameterSet(oParameterSet)

            oController.buildPSDetailsOfPCFWMapping(oFW, oParameterSet, True)

            ' reinit gets this object as its image source, with False here; the local parse path
            ' passes True.
            oParameterSet.reinit(False, Me, oFW)
        End Sub
#Region "LoadMFT"
#Region "Parse"
#Region " Constants Byte length of MFT blocks"
        ''' <summary>
        ''' With False, buildFreeSpace writes no filler, and the image ends right after the padding
        ''' and the overall CRC.
        ''' </summary>
        Friend Const C_USE_FIXED_EEPROM_IMAGE_SIZE As Boolean = False
        Friend Const C_MAGICNUMBER_BYTES As Integer = 2
        ''' <summary>
        ''' Width of both MFT pointers: the overall CRC pointer at offset 2 and the payload pointer
        ''' at offset 14.
        ''' </summary>
        Friend Const C_POINTER_BYTES As Integer = 4
        Friend Const C_OVERALLCRC_BYTES As Integer = 2

        ''' <summary>
        ''' Password field at offset 6.
        ''' </summary>
        Friend Const C_PASSWORD_BYTES As Integer = 2
        ''' <summary>
        ''' Branding customer ID at offset 8.
        ''' </summary>
        Friend Const C_CUSTOMERID_BRANDING_BYTES As Integer = 2

        ''' <summary>
        ''' Major, minor and build sit at offsets 10, 11 and 12; they are also the first three bytes
        ''' of each table entry.
        ''' </summary>
        Friend Const C_CONFIG_MAJOR_VERSION_BYTES As Integer = 1
        Friend Const C_CONFIG_MINOR_VERSION_BYTES As Integer = 1
        Friend Const C_CONFIG_BUILD_VERSION_BYTES As Integer = 1
        ''' <summary>
        ''' Config build number at offset 13 and the fourth byte of each table entry.
        ''' </summary>
        Friend Const C_CONFIG_BUILD_BYTES As Integer = 1

        ''' <summary>
        ''' Payload length at offsets 18 and 19, and bytes 4 and 5 of each table entry.
        ''' </summary>
        Friend Const C_LENGTH_PARAMETER_BLOCK_BYTES As Integer = 2
        ''' <summary>
        ''' Reserved byte at offset 20, written as zero on build.
        ''' </summary>
        Friend Const C_LENGTH_UNUSED_BYTES As Integer = 1

        Friend Const C_LENGTH_EXTENDED_PARAMETER_BLOCK_BYTES As Integer = 2
        ''' <summary>
        ''' Table entry count at offset 21.
        ''' </summary>
        Friend Const C_COUNT_EXTENDED_PARAMETER_BLOCK_TABLE_ENTRIES_BYTES As Integer = 1
        Friend Const C_MFTCRC_BYTES As Integer = 2

        ''' <summary>
        ''' 22 header bytes (offsets 0 to 21) plus the 2-byte MFT CRC; each table entry adds 6 more.
        ''' </summary>
        Private Const C_MFT_FIXED_PARTS_LENGTH As Integer = 24
        ''' <summary>
        ''' One entry is major, minor, build, build number and a 2-byte payload length.
        ''' </summary>
        Private Const C_EXTDTAENTRY_LENGTH As Integer = 6

#End Region

#Region " Parse GLOBAL MFT"
        ''' <summary>
        ''' Reads the fixed header fields in offset order, derives the section pointers, then walks
        ''' the table entries and splits them into parsable and newer ones.
        ''' </summary>
        Private Sub parseMFTElements()
            iPointerToOverAllCRC = parsePointerToOverallCRC()
            iOverallCrc = parseOverallCRC()
            ' The overall CRC is the image's last two bytes, so the size is its pointer plus 2.
            ' Example: pointer 598 gives 600 bytes.
            iEpromImageSize = iPointerToOverAllCRC + 2
            iPassword = parsePassword()
            iCustomerIDBranding = parseBrandingCustomerID()
            oConfigRevisionVersionBase = parseConfigRevisionVersionBase()
            iConfigBuild = parseConfigBuildNr()
            iPointerToPayloadDataStart = parsePointerToPayloadDataStart()
            uLengthOfPayloadDataBase = parseLengthOfPayloadDataBase()
            CountExtDtaEntries = parseCountExtendedParameterBlockTableEntries()
            ' Example: with 2 table entries the metadata starts at 24 + 2 * 6 = 36.
            iPointerToMetadataStart = C_MFT_FIXED_PARTS_LENGTH + CountExtDtaEntries * C_EXTDTAENTRY_LENGTH
            ' The extended blocks follow the base payload directly.
            iPointerToExtendedParameterBlock = iPointerToPayloadDataStart + uLengthOfPayloadDataBase

            Dim lstExtDtasToBeParsed As New List(Of clsExtendedParameterBlock)
            Dim lstExtDtasNotToBeParsed As New List(Of clsExtendedParameterBlock)
            ExtendedParameterBlockList = New List(Of clsExtendedParameterBlock)
            ' The first table entry starts right after the count byte at offset 21.
            Dim iStartAddressEntry As Integer = 22
            Dim iWalkerNonParsablePart As Integer = iPointerToExtendedParameterBlock
            Dim iWalkerFreeSpace As Integer = iPointerToExtendedParameterBlock

            For i As Integer = 0 To CountExtDtaEntries - 1
                Dim oExtendedParameterBlock As clsExtendedParameterBlock = parseExtendedParameterBlockTableEntry(iStartAddressEntry + i * C_EXTDTAENTRY_LENGTH)
                ' Entries whose version is not newer than the current firmware's count as
                ' parsable, and their lengths advance the end of the parsable part. Newer entries
                ' are collected separately and only advance the free-space walker.
                If oExtendedParameterBlock.ConfigRevisionVersion.CompareTo(Firmware.ConfigRevisionVersion) <= 0 Then
                    ' If the ExtDta can be parsed, then
                    lstExtDtasToBeParsed.Add(oExtendedParameterBlock)
                    iWalkerNonParsablePart += oExtendedParameterBlock.ParsedBlockLength
                Else
                    ' If the ExtDta can not be parsed, then
                    lstExtDtasNotToBeParsed.Add(oExtendedParameterBlock)
                End If
                ExtendedParameterBlockList.Add(oExtendedParameterBlock)
                iWalkerFreeSpace += oExtendedParameterBlock.ParsedBlockLength
            Next

            ' The MFT CRC sits in the two bytes before the metadata. With 2 entries that is
            ' offsets 34 and 35.
            iPointerToMftCRC = iPointerToMetadataStart - 2
            iPointerToNonParsablePartOfExtendedParameterBlock = iWalkerNonParsablePart
            iPointerToFreeSpaceDataStart = iWalkerFreeSpace
            ' Example: with ImageSize 600 and the last extended block ending at 560, FreeBytes is
            ' 600 - 560 - 2 = 38.
            FreeBytes = ImageSize - iWalkerFreeSpace - C_MFTCRC_BYTES
        End Sub

        Private iPointerToFreeSpaceDataStart As Integer = 0

        ''' <summary>
        ''' Reads the 4-byte pointer at offset 2, or returns -1 when the image is shorter than 6
        ''' bytes.
        ''' </summary>
        Private Function parsePointerToOverallCRC() As Integer
            Dim iPointerToOverAllCRC As Integer = 0
            Dim iStartByte As Integer = 2

            If checkByteLimits(EEPROMImage, iStartByte, 4) Then
                ' Pointer to Overall CRC
                iPointerToOverAllCRC = convertByteArray2Int32(EEPROMImage, iStartByte, C_POINTER_BYTES)
            Else
                iPointerToOverAllCRC = -1
            End If

            Return iPointerToOverAllCRC
        End Function

        ''' <summary>
        ''' Reads the two bytes the overall CRC pointer names, or returns -1 when they lie outside
        ''' the image.
        ''' </summary>
        Private Function parseOverallCRC() As Integer
            Dim iOverallCRC As Integer = 0

            If checkByteLimits(EEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES) Then
                ' Overall CRC
                iOverallCRC = convertByteArray2Int32(EEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES)
            Else
                iOverallCRC = -1
            End If

            Return iOverallCRC
        End Function


        ''' <summary>
        ''' Reads 2 bytes at offset 6, or returns 0 when the image is too short.
        ''' </summary>
        Private Function parsePassword() As UInt16
            Dim uiOverallCRC As UInt16 = 0

            Dim iStartByte As Integer = 6
            If checkByteLimits(EEPROMImage, iStartByte, C_PASSWORD_BYTES) Then
                uiOverallCRC = convertByteArray2UInt16(EEPROMImage, iStartByte, C_PASSWORD_BYTES)
            Else
                uiOverallCRC = 0
            End If

            Return uiOverallCRC
        End Function

        ''' <summary>
        ''' Reads 2 bytes at offset 8, or returns 0 when the image is too short.
        ''' </summary>
        Private Function parseBrandingCustomerID() As UInt16
            Dim uiOverallCRC As UInt16 = 0

            Dim iStartByte As Integer = 8
            If checkByteLimits(EEPROMImage, iStartByte, C_CUSTOMERID_BRANDING_BYTES) Then
                uiOverallCRC = convertByteArray2UInt16(EEPROMImage, iStartByte, C_CUSTOMERID_BRANDING_BYTES)
            Else
                uiOverallCRC = 0
            End If

            Return uiOverallCRC
        End Function

        ''' <summary>
        ''' One byte per part starting at offset 10. Example: bytes 2, 1, 7 give version 2.1.7;
        ''' fewer than 3 remaining bytes give 0.0.0.
        ''' </summary>
        Private Function parseConfigRevisionVersionBase() As Version
            Dim oVersion As Version

            Dim iStartByte As Integer = 10
            If checkByteLimits(EEPROMImage, iStartByte, C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES) Then
                Dim iMajor As Integer = convertByteArray2Int32(EEPROMImage, iStartByte, C_CONFIG_MAJOR_VERSION_BYTES)
                Dim iMinor As Integer = convertByteArray2Int32(EEPROMImage, iStartByte + C_CONFIG_MAJOR_VERSION_BYTES, C_CONFIG_MINOR_VERSION_BYTES)
                Dim iBuild As Integer = convertByteArray2Int32(EEPROMImage, iStartByte + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES, C_CONFIG_BUILD_VERSION_BYTES)

                oVersion = New Version(iMajor, iMinor, iBuild)
            Else
                oVersion = New Version(0, 0, 0)
            End If

            Return oVersion
        End Function

        ''' <summary>
        ''' Single byte at offset 13 (10 plus the three version bytes), or 0 when outside the image.
        ''' </summary>
        Private Function parseConfigBuildNr() As Byte
            Dim bytFWBuildNr As Byte

            Dim iStartByte As Integer = 10 + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES
            If checkByteLimits(EEPROMImage, iStartByte, C_CONFIG_BUILD_BYTES) Then
                bytFWBuildNr = EEPROMImage(iStartByte)
            Else
                bytFWBuildNr = 0
            End If

            Return bytFWBuildNr
        End Function

        ''' <summary>
        ''' Reads the 4-byte payload pointer at offset 14 (10 + 3 + 1), or returns -1 otherwise.
        ''' </summary>
        Private Function parsePointerToPayloadDataStart() As Integer
            Dim i As Integer

            Dim iStartByte As Integer = 10 + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIG_BUILD_BYTES
            If checkByteLimits(EEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES) Then
                ' Pointer to payload data
                i = convertByteArray2Int32(EEPROMImage, iStartByte, C_POINTER_BYTES)
            Else
                i = -1
            End If

            Return i
        End Function

        Private Function parseLengthOfPayloadDataBase() As UInt16
            Dim uiLengthPayloadDtaBase As UInt16

            ' Offset 18 holds the two-byte base payload length (then the unused byte and the entry count).
            Dim iStartByte As Integer = 14 + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIG_BUILD_BYTES
            ' The range check covers the length, the reserved byte and the count together, so a
            ' header cut off anywhere in offsets 18 to 21 reads as length 0.
            If checkByteLimits(EEPROMImage, iStartByte, C_LENGTH_PARAMETER_BLOCK_BYTES + C_LENGTH_UNUSED_BYTES + C_COUNT_EXTENDED_PARAMETER_BLOCK_TABLE_ENTRIES_BYTES) Then
                uiLengthPayloadDtaBase = convertByteArray2UInt16(EEPROMImage, iStartByte, C_LENGTH_PARAMETER_BLOCK_BYTES)
            Else
                uiLengthPayloadDtaBase = 0
            End If

            Return uiLengthPayloadDtaBase
        End Function

        ''' <summary>
        ''' Offset 21 (18 + 2 + 1). A missing byte gives 0, and the table walk in parseMFTElements
        ''' then does nothing.
        ''' </summary>
        Private Function parseCountExtendedParameterBlockTableEntries() As Byte
            Dim i As Byte

            Dim iStartByte As Integer = 18 + C_LENGTH_PARAMETER_BLOCK_BYTES + C_LENGTH_UNUSED_BYTES
            If checkByteLimits(EEPROMImage, iStartByte, C_COUNT_EXTENDED_PARAMETER_BLOCK_TABLE_ENTRIES_BYTES) Then
                i = EEPROMImage(iStartByte)
            Else
                i = 0
            End If

            Return i
        End Function
#End Region

#Region "ExtendedParameterBlockEntry"
        ''' <summary>
        ''' Reads one 6-byte table entry. Unlike the header fields, a truncated entry throws instead
        ''' of defaulting, and parse returns the exception's error code.
        ''' </summary>
        Private Function parseExtendedParameterBlockTableEntry(iStartAddress As Integer) As clsExtendedParameterBlock
            Dim oExtDtaEntry As New clsExtendedParameterBlock

            If checkByteLimits(EEPROMImage, iStartAddress, C_EXTDTAENTRY_LENGTH) Then
                Dim iMajor As Integer = EEPROMImage(iStartAddress)
                Dim iMinor As Integer = EEPROMImage(iStartAddress + C_CONFIG_MAJOR_VERSION_BYTES)
                Dim iBuild As Integer = EEPROMImage(iStartAddress + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES)
                oExtDtaEntry.ConfigRevisionVersion = New Version(iMajor, iMinor, iBuild)
                oExtDtaEntry.BuildNr = EEPROMImage(iStartAddress + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES)
                ' The payload length is the two bytes after the build number, at entry offsets 4
                ' and 5.
                oExtDtaEntry.ParsedBlockLength = convertByteArray2Int32(EEPROMImage, iStartAddress + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIG_BUILD_BYTES, C_LENGTH_PARAMETER_BLOCK_BYTES)
            Else
                Throw New exGeneralException(
                    "Error: Extended Parameter Block Table Entry parsing not possible. Address limit exceeded.",
                    enCommunicationErrors.GUIThreadError)
            End If

            Return oExtDtaEntry
        End Function
#End Region

#Region "GetParameters"
        ''' <summary>
        ''' Looks up the parameter helper by firmware and parameter ID. The helper's group Order
        ''' selects the payload, iParameterSet selects its data, and the array indices give the byte
        ''' offset passed to the 64-bit extraction. An unregistered firmware or parameter throws
        ''' KeyNotFoundException, which is not caught here.
        ''' </summary>
        Public Overrides Function getParameterValue(oFW As clsFirmware, iParameterSet As Integer, iFK_F_ParameterID As Integer,
                                                    iArrayIndex As Integer, iArrayIndexX As Integer, iArrayIndexY As Integer) As Long
            Dim iReturn As Long
            Dim oFwParamHelper As clsFwParamHelper = dicFwParamHelper.Item(oFW).Item(iFK_F_ParameterID)
            Dim bTempArray As Byte() = slPayload.Item(oFW).Item(oFwParamHelper.FwParametergroup.Order).getGroupData(iParameterSet)
            Dim iOffset As Integer = oFwParamHelper.getOffset(iArrayIndex, iArrayIndexX, iArrayIndexY)

            iReturn = clsFirmwareParameterGeneric.getExtractedFirmwareValue64(
                        bTempArray,
                        iOffset,
                        oFwParamHelper.FwParameterCommon)

            Return iReturn
        End Function
#End Region

        ''' <summary>
        ''' The metadata region runs from the end of the MFT up to the payload pointer. It is
        ''' skipped when empty, for example when both are 36.
        ''' </summary>
        Private Sub initParameterSetCollectionMetaData()
            If iPointerToMetadataStart <= iPointerToPayloadDataStart - 1 Then
                Dim bMetadata As Byte()
                bMetadata = clsControlboxImage.getByteBlockFromByteArray(EEPROMImage, iPointerToMetadataStart, iPointerToPayloadDataStart)
                lstMetaDataForPSC = clsControlboxImage.parseMetdata(OD.enParameterStructureType.FWInterlock, OD.enMetadataScope.PARAMETERSET, bMetadata)
            End If
        End Sub

        ''' <summary>
        ''' CRC16 over every byte before the overall CRC field. IgnoreCRCErrors lets a mismatching
        ''' image through.
        ''' </summary>
        Private Sub checkOverallCRC()
            Dim lCRC As Long = Tools.Utilities.clsCRC.calcCrc16(EEPROMImage, 0, iPointerToOverAllCRC)

            If Not IgnoreCRCErrors AndAlso lCRC <> OverallCRC Then
                Throw New exGeneralException("Error: Overall CRC for the image is not correct", enCommunicationErrors.OverallCrcNotCorrect)
            End If
        End Sub

        ''' <summary>
        ''' CRC16 over every byte before the MFT CRC field, the same range build hashes before
        ''' appending it.
        ''' </summary>
        Private Sub checkMftCRC()
            Dim lCRC As Long = Tools.Utilities.clsCRC.calcCrc16(EEPROMImage, 0, iPointerToMftCRC)

            If Not IgnoreCRCErrors AndAlso lCRC <> MFTCRC Then
                Throw New exGeneralException("Error: Mft CRC is not correct", enCommunicationErrors.MftCrcNotCorrect)
            End If
        End Sub

#End Region
#End Region

#Region "Build"
        ''' <summary>
        ''' For local parameters only one parametergroup is allowed
        ''' </summary>
        ''' <remarks>Focus on possible performance optimization lays on bad code practice. Code is basically from 2010 and does not reflect the quality 
        ''' standards used today as given in the C# templates. With regard to performance optimization it is the conversion of the image from one
        ''' high level object to a byte array. Use List(of byte) instead of List(of byte[]) to avoid append of byte array to another byte array 
        ''' several times.
        ''' With word "Bad code practice" I mean missing encapsulation as well.</remarks>
        Public Overrides Function build(oImageType As HardwareInfo.EFWParameterGroupType, oPSC As OD.clsParameterSetCollection,
                                        lstParameterSet As List(Of OD.clsParameterSet), ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean
            ' Only the first parameter set is built. An empty list returns False and leaves
            ' btImage and intFreeSpace untouched.
            If lstParameterSet.Count > 0 Then
                Return build(oImageType, oPSC, lstParameterSet.Item(0), btImage, intFreeSpace)
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' MFT, metadata, payload of every firmware of the interlock chain, stored extended blocks,
        ''' padding to an even length and the overall CRC.
        ''' </summary>
        Public Overrides Function build(oImageType As HardwareInfo.EFWParameterGroupType, oPSC As OD.clsParameterSetCollection,
                                        oParameterSet As OD.clsParameterSet, ByRef btImage As Byte(), ByRef intFreeSpace As Integer) As Boolean
            Dim bResult As Boolean = False
            Try
                oParamSc = oPSC
                ' Working buffer sized to the maximum image size; the assembled image replaces it
                ' at the end.
                EEPROMImage = New Byte(HardwareInfo.MaxEpromImageSize - 1) {}
                ' slFwParametergroup and ExtendedParameterBlockList start empty, so group order
                ' and blocks reflect this build alone.
                slFwParametergroup = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup))
                ExtendedParameterBlockList = New List(Of clsExtendedParameterBlock)

                Select Case oImageType
                    Case HardwareInfo.EFWParameterGroupType.Global
                        ' Only global builds fill the header fields; LCL builds keep whatever
                        ' values parse or an earlier build left.
                        iMagicNumber = HardwareInfo.MagicNumber
                        iEpromImageSize = HardwareInfo.MaxEpromImageSize
                        ' Provisional, only for the first MFT build; the real value is known once all blocks are sized.
                        iPointerToOverAllCRC = iEpromImageSize - 2
                        iPassword = 0
                        iCustomerIDBranding = ParameterSetCollection.Branding
                        ConfigRevisionVersionBase = Firmware.FWInterlockBase.ConfigRevisionVersion
                        iConfigBuild = ParameterSetCollection.BuildNr
                        iCountPstEntries = 1
                        iNumberOfParamGroups = Firmware.FWParameterGroupListGlobal(False).Count
                    Case HardwareInfo.EFWParameterGroupType.LCL
                        iNumberOfParamGroups = Firmware.FWParameterGroupListLCL.Count
                    Case Else
                        Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "build")
                End Select

                ' Registers every firmware of the chain. The per-firmware lengths returned decide
                ' the header length and the table entries in buildMFT.
                Dim dictGroupLengths As Dictionary(Of clsFirmware, Integer) = initFwGroupHelper(Firmware.FWParameterGroupListsGlobal(False))
                initFwGroupHelperLCL()

                Dim lstbyteBlocks As New List(Of Byte())
                ' Metadata is built first because its length fixes the payload pointer inside the
                ' MFT.
                Dim metaDataByteArray As Byte() = buildMetadata()
                ' The first MFT pass uses the provisional CRC pointer. Its length is already
                ' final, since it depends only on the firmware count and the number of stored
                ' blocks.
                Dim mftByteArrayTMP As Byte() = buildMFT(dictGroupLengths, metaDataByteArray.Length)
                ' Also adds one extended block per firmware to ExtendedParameterBlockList, ahead
                ' of the stored blocks added by the next call.
                Dim parameterPayloadDataByteArray As Byte() = buildParameterPayloadData()
                Dim extDtaEntryRawBinaryBlock As Byte() = buildExtDtaEntryRawBinaryBlock()

                ' Example: an MFT of 42 bytes, 20 bytes of metadata and a base payload of 100 give
                ' 162.
                iPointerToExtendedParameterBlock = mftByteArrayTMP.Length() + metaDataByteArray.Length() + CUShort(dictGroupLengths.First.Value)
                ' The non-parsable part begins after the payload of all firmwares; free space
                ' begins after the stored blocks that follow.
                iPointerToNonParsablePartOfExtendedParameterBlock = mftByteArrayTMP.Length() + metaDataByteArray.Length() + parameterPayloadDataByteArray.Length()
                Dim iTmpFreeSpaceOffset As Integer = iPointerToNonParsablePartOfExtendedParameterBlock + extDtaEntryRawBinaryBlock.Length()
                iPointerToFreeSpaceDataStart = iTmpFreeSpaceOffset

                lstbyteBlocks.Add(mftByteArrayTMP)
                lstbyteBlocks.Add(metaDataByteArray)
                lstbyteBlocks.Add(parameterPayloadDataByteArray)
                lstbyteBlocks.Add(extDtaEntryRawBinaryBlock)
                ' Pads to an even length so the overall CRC starts on a 2-byte boundary.
                lstbyteBlocks.Add(New Byte(clsConvert.getAlignedOffsetForByte(iTmpFreeSpaceOffset, 2) - iTmpFreeSpaceOffset - 1) {})
                ' buildFreeSpace receives the number of bytes used so far, padding included.
                lstbyteBlocks.Add(buildFreeSpace(lstbyteBlocks.Sum(Function(b) b.Length)))

                ' Example: blocks totalling 300 bytes give an image of 302 with the CRC at offsets
                ' 300 and 301.
                iEpromImageSize = lstbyteBlocks.Sum(Function(b) b.Length) + 2
                iPointerToOverAllCRC = iEpromImageSize - 2

                ' The MFT is built again now that the image size (the CRC pointer) is known.
                lstbyteBlocks(0) = buildMFT(dictGroupLengths, metaDataByteArray.Length)
                ' The overall CRC covers every block including the rebuilt MFT, so it can only be
                ' computed after the rebuild.
                OverallCRC = calcCRC(lstbyteBlocks)
                lstbyteBlocks.Add(getLastTwoBytesFromInt(OverallCRC))

                EEPROMImage = clsConvert.convertListOfByteArraysToByteArray(lstbyteBlocks)
                btImage = EEPROMImage
                intFreeSpace = FreeBytes
                bResult = True
            Catch oException As Exception
                intFreeSpace = 0
                bResult = False
            End Try

            Return bResult
        End Function

        ''' <summary>
        ''' Fill Magic Number, Overall CRC, ... with high level values from object tree. 
        ''' </summary>
        ''' <remarks> Bad code practice. See comments for method build</remarks>
        Private Function buildMFT(dictGroupLengths As Dictionary(Of clsFirmware, Integer), iMetadataSize As Integer) As Byte()
            Dim lstAllMFT As New List(Of Byte())
            'Access as much global array objects as possible to reduce the length of code lines.
            'These global objects are needed to build the MFT
            Dim oFw As clsFirmware
            'HEADER
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(MagicNumber, C_MAGICNUMBER_BYTES))
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(iPointerToOverAllCRC, C_POINTER_BYTES))
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(Password, C_PASSWORD_BYTES))
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(Branding, C_CUSTOMERID_BRANDING_BYTES))
            oFw = Firmware.FWInterlockBase
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oFw.ConfigRevisionVersion.Major, C_CONFIG_MAJOR_VERSION_BYTES))
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oFw.ConfigRevisionVersion.Minor, C_CONFIG_MINOR_VERSION_BYTES))
            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oFw.ConfigRevisionVersion.Build, C_CONFIG_BUILD_VERSION_BYTES))
            Dim bts As Byte() = clsConvert.convertInteger2ByteArray(ConfigBuild, 1)
            lstAllMFT.Add(bts)
            'LENGTHS
            Dim iVarLenPayload As Integer = dictGroupLengths.Count - 1
            Dim iVarLenEpb As Integer = 0

            If ParameterSetCollection.HasFWInterlockExtendedParameterBlock Then
                iVarLenEpb = ParameterSetCollection.FWInterlockExtendedParameterBlockList.Count
            End If

            ' Example: 3 firmwares and 1 stored block give 3 entries, iLenTotal 24 + 18 = 42, the
            ' MFT CRC at 40 and metadata at 42.
            CountExtDtaEntries = iVarLenPayload + iVarLenEpb
            Dim iLenTotal As Integer = C_MFT_FIXED_PARTS_LENGTH + iVarLenPayload * C_EXTDTAENTRY_LENGTH + iVarLenEpb * C_EXTDTAENTRY_LENGTH
            ' These pointers are set as a side effect, and build reads them after this call.
            iPointerToMftCRC = iLenTotal - 2
            iPointerToMetadataStart = iLenTotal
            iPointerToPayloadDataStart = iLenTotal + iMetadataSize

            lstAllMFT.Add(clsConvert.convertInteger2ByteArray(iPointerToPayloadDataStart, C_POINTER_BYTES))

            Dim iiteratorPayload As Integer = 0
            For Each oKVP As KeyValuePair(Of clsFirmware, Integer) In dictGroupLengths
                If iiteratorPayload = 0 Then 'this is the payload of the base fw
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oKVP.Value, C_LENGTH_PARAMETER_BLOCK_BYTES))
                    lstAllMFT.Add(Enumerable.Repeat(Of Byte)(0, C_LENGTH_UNUSED_BYTES).ToArray)
                    LengthOfPayloadDataBase = oKVP.Value
                    ' The count is written right after the base length and the reserved byte, so
                    ' offsets 18 to 21 match what parseMFTElements reads.
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(CountExtDtaEntries, C_COUNT_EXTENDED_PARAMETER_BLOCK_TABLE_ENTRIES_BYTES))
                Else
                    ' Each further firmware gets a 6-byte entry (version, actual build number,
                    ' payload length) in the layout parseExtendedParameterBlockTableEntry reads.
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oKVP.Key.ConfigRevisionVersion.Major, C_CONFIG_MAJOR_VERSION_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oKVP.Key.ConfigRevisionVersion.Minor, C_CONFIG_MINOR_VERSION_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oKVP.Key.ConfigRevisionVersion.Build, C_CONFIG_BUILD_VERSION_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oKVP.Key.ActualBuildNr, C_CONFIG_BUILD_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oKVP.Value, C_LENGTH_PARAMETER_BLOCK_BYTES))
                End If
                iiteratorPayload += 1
            Next

            If ParameterSetCollection.HasFWInterlockExtendedParameterBlock Then
                ' Stored blocks follow the firmware entries in list order, the same order in which
                ' buildExtDtaEntryRawBinaryBlock concatenates their RawData.
                For Each oExDtaEntity As clsExtendedParameterBlock In ParameterSetCollection.FWInterlockExtendedParameterBlockList
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oExDtaEntity.ConfigRevisionVersion.Major, C_CONFIG_MAJOR_VERSION_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oExDtaEntity.ConfigRevisionVersion.Minor, C_CONFIG_MAJOR_VERSION_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oExDtaEntity.ConfigRevisionVersion.Build, C_CONFIG_BUILD_VERSION_BYTES))
                    lstAllMFT.Add(clsConvert.convertInteger2ByteArray(oExDtaEntity.BuildNr, C_CONFIG_BUILD_BYTES))
                    lstAllMFT.Add(
                        clsConvert.convertInteger2ByteArray(oExDtaEntity.RawDataLength, C_LENGTH_PARAMETER_BLOCK_BYTES))
                Next
            End If

            'calc MFT CRC
            MFTCRC = calcCRC(lstAllMFT)
            lstAllMFT.Add(clsControlboxImage.getLastTwoBytesFromInt(MFTCRC))

            buildMFT = clsConvert.convertListOfByteArraysToByteArray(lstAllMFT)
        End Function

        ''' <summary>
        ''' Convert the firmware pc mapping into an array of bytes. 
        ''' </summary>
        ''' <remarks>This method is almost empty due to the elimination of the eprom image size in the H450.</remarks>
        Private Function buildMetadata() As Byte()
            ' The serialised metadata of the current firmware becomes the region between the MFT
            ' and the payload, and its length moves the payload pointer.
            Return OD.clsMetadataElement.getByteArrayFromMetadataArrayList(Firmware.MetadataFWInterlock.MetadataList)
        End Function

        ''' <summary>
        ''' Iterates through the object model tree for the object parametergroups and copy the values into the payload dictionary.
        ''' </summary>
        ''' <remarks>After that the data are converted to the payload array an deliverd as return value</remarks>
        Private Function buildParameterPayloadData() As Byte()
            initPayLoad()
            Return getPayloadElements()
        End Function

        ''' <summary>
        ''' For each firmware of the chain, uses the first set of its first collection. Non-local
        ''' groups go into slPayload per firmware by Order, and a repeated Order merges the set's
        ''' data element into the payload stored first. Local groups from any firmware go to the
        ''' shared slPayloadLCL, which getPayloadElements does not write.
        ''' </summary>
        Private Sub initPayLoad()
            Dim oPayloadObject As clsPayload = Nothing

            slPayload = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload))
            slPayloadLCL = New SortedList(Of Integer, clsPayload)

            For Each item As KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)) In Firmware.FWParameterGroupListsGlobal(False)
                Dim oFW As OD.clsFirmware = item.Key
                Dim oParameterSet As OD.clsParameterSet = oFW.ParameterSetCollectionList.Item(0).ParameterSetList.Item(0)

                For Each oFWParametergroup As clsFWParametergroup In item.Value
                    If Not oFWParametergroup.IsLocalGroup Then
                        oPayloadObject = New clsPayload(Firmware, oParameterSet, oFWParametergroup, HardwareInfo)

                        If slPayload.ContainsKey(oFW) AndAlso slPayload.Item(oFW).ContainsKey(oFWParametergroup.Order) Then
                            slPayload.Item(oFW).Item(oFWParametergroup.Order).addDataElement(oParameterSet.ID, oPayloadObject.getDataElement(oParameterSet.ID))
                        Else
                            If Not slPayload.ContainsKey(oFW) Then
                                slPayload.Add(oFW, New SortedList(Of Integer, clsPayload))
                            End If
                            slPayload.Item(oFW).Add(oFWParametergroup.Order, oPayloadObject)
                        End If
                        oPayloadObject.GroupNumber = oFWParametergroup.Order
                    Else
                        oPayloadObject = New clsPayload(Firmware, oParameterSet, oFWParametergroup, HardwareInfo)

                        If slPayloadLCL.ContainsKey(oFWParametergroup.Order) Then
                            slPayloadLCL.Item(oFWParametergroup.Order).addDataElement(oParameterSet.ID, oPayloadObject.getDataElement(oParameterSet.ID))
                        Else
                            slPayloadLCL.Add(oFWParametergroup.Order, oPayloadObject)
                        End If
                        oPayloadObject.GroupNumber = oFWParametergroup.Order

                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Concatenates payloads firmware by firmware, with groups in ascending Order. Each
        ''' firmware's own bytes also become an extended block, in the layout
        ''' parseExtendedParameterBlock reads from offset 0.
        ''' </summary>
        Private Function getPayloadElements() As Byte()
            Dim lstBytesPayload As New List(Of Byte())

            For Each item As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsPayload)) In slPayload
                Dim lstBytesPayloadExtDtaEntry As New List(Of Byte())
                For Each oPayload As clsPayload In item.Value.Values
                    Dim btPayLoadData = oPayload.getPayloadObjectAsByteArray
                    lstBytesPayload.Add(btPayLoadData)
                    lstBytesPayloadExtDtaEntry.Add(btPayLoadData)
                Next
                Dim oExtendedParameterBlock As clsExtendedParameterBlock = createExtendedParameterBlock(item.Key, item.Key.ActiveParameterSetCollection, clsConvert.convertListOfByteArraysToByteArray(lstBytesPayloadExtDtaEntry))

                ExtendedParameterBlockList.Add(oExtendedParameterBlock)
            Next

            Return clsConvert.convertListOfByteArraysToByteArray(lstBytesPayload)
        End Function

        ''' <summary>
        ''' Copies firmware ID, collection ID and config version next to the raw bytes so the block
        ''' can be matched to its firmware.
        ''' </summary>
        Private Function createExtendedParameterBlock(oFW As OD.clsFirmware, oPSC As OD.clsParameterSetCollection, oPayload As Byte()) As clsExtendedParameterBlock
            Return New clsExtendedParameterBlock With {
                .ID = -1,
                .FK_FirmwareID = oFW.ID,
                .FK_F_ParameterSetcollectionID = oPSC.ID,
                .ConfigRevisionVersion = oFW.ConfigRevisionVersion,
                .RawData = oPayload
                }
        End Function

        ''' <summary>
        ''' Returns an empty array when the collection has no stored blocks. Otherwise it returns
        ''' their RawData in list order and appends the blocks themselves to
        ''' ExtendedParameterBlockList after the per-firmware ones.
        ''' </summary>
        Private Function buildExtDtaEntryRawBinaryBlock() As Byte()
            If Not ParameterSetCollection.HasFWInterlockExtendedParameterBlock Then
                Return New Byte() {}
            Else
                Dim lstRawBinaryExtDtaEntries As New List(Of Byte())

                ParameterSetCollection.FWInterlockExtendedParameterBlockList.ForEach(Sub(oExtDtaEntry As clsExtendedParameterBlock) lstRawBinaryExtDtaEntries.Add(oExtDtaEntry.RawData))

                ExtendedParameterBlockList.AddRange(ParameterSetCollection.FWInterlockExtendedParameterBlockList)

                Return clsConvert.convertListOfByteArraysToByteArray(lstRawBinaryExtDtaEntries)
            End If
        End Function

        ''' <summary>
        ''' With a fixed image size, zero-fills the rest of ImageSize minus the 2 CRC bytes and
        ''' throws exEpromSizeException when nothing remains; 0 free bytes counts as full. Example:
        ''' ImageSize 512 with 500 bytes used leaves 10. Otherwise FreeBytes is 0 and no filler is
        ''' added.
        ''' </summary>
        Private Function buildFreeSpace(iRequiredMFTMetaPayloadDataLength As Integer) As Byte()
            If HardwareInfo.UseFixedEpromImageSize Then
                FreeBytes = ImageSize - iRequiredMFTMetaPayloadDataLength - 2

                If FreeBytes <= 0 Then Throw New exEpromSizeException(
                        "There is not enough space in the eprom for parametersetcollection",
                        "clsLOGICdriveFamily",
                        "buildFreeSpace"
                        )
                buildFreeSpace = New Byte(FreeBytes - 1) {}
            Else
                FreeBytes = 0
                buildFreeSpace = {}
            End If
        End Function

        ''' <summary>
        ''' Flattens the blocks in order and runs CRC16 over all of their bytes.
        ''' </summary>
        Private Function calcCRC(lstBytes As List(Of Byte())) As Integer
            Dim btBytes As Byte() = clsConvert.convertListOfByteArraysToByteArray(lstBytes)
            Return Tools.Utilities.clsCRC.calcCrc16(btBytes, 0, btBytes.Length)
        End Function
#End Region

#End Region
    End Class
End Namespace
