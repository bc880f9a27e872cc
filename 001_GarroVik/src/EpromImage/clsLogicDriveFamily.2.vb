' Reads and writes an EEPROM byte image made of a header, metadata, the parameter payload of each
' firmware in an interlock chain, raw extended blocks, optional padding and a closing overall CRC.
' The header holds the magic number, pointers, password, branding, base config version, build
' number, payload pointer and length, and a table of 6-byte extended block entries, and it ends
' with its own CRC. The parse methods decode the header first, register parameter groups per
' firmware, verify both CRCs and then cut the payload into per-group blocks for the parameter
' sets. The build methods run the other way: they lay out metadata, payloads and extended blocks,
' compute the offsets, write the header twice so it holds the final image end, and append the
' overall CRC. The pointers, slFwParametergroup, dicGroupHelper, dicFwParamHelper and slPayload
' are shared between these steps, so each step relies on the ones before it having run.
Imports Garrovik.CommHigh
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports Garrovik.Tools.Utilities.clsConvert
Imports Garrovik.Tools.Utilities.clsCRC16

Namespace EpromImage
''' <summary>
''' Overrides the magic number, password, branding, entry count, parameter set accessors, parse,
''' getParameterValue and the build overloads of clsControlboxImage; getFWGroupLengths returns an
''' empty list.
''' </summary>
Public Class clsLogicDriveFamily
    Inherits clsControlboxImage

#Region "Constants"

    Friend Const C_USE_FIXED_EEPROM_IMAGE_SIZE = False
    ''' <summary>
    ''' Byte widths of the header fields, in the order they sit in the image: magic number at offset
    ''' 0, overall-CRC pointer at 2, password at 6, branding at 8, major, minor and build version at
    ''' 10 to 12, build number at 13, payload pointer at 14 (C_POINTER_BYTES again), payload length
    ''' at 18, one unused byte at 20 and the entry count at 21.
    ''' </summary>
    Friend Const C_MAGICNUMBER_BYTES = 2
    Friend Const C_POINTER_BYTES = 4
    Friend Const C_OVERALLCRC_BYTES = 2
    Friend Const C_PASSWORD_BYTES = 2
    Friend Const C_CUSTOMERID_BRANDING_BYTES = 2
    Friend Const C_CONFIG_MAJOR_VERSION_BYTES = 1
    Friend Const C_CONFIG_MINOR_VERSION_BYTES = 1
    Friend Const C_CONFIG_BUILD_VERSION_BYTES = 1
    Friend Const C_CONFIG_BUILD_BYTES = 1
    Friend Const C_LENGTH_PARAMETER_BLOCK_BYTES = 2
    Friend Const C_LENGTH_UNUSED_BYTES = 1
    Friend Const C_LENGTH_EXTENDED_PARAMETER_BLOCK_BYTES = 2
    Friend Const C_COUNT_EXTENDED_PARAMETER_BLOCK_TABLE_ENTRIES_BYTES = 1
    Friend Const C_MFTCRC_BYTES = 2
    ''' <summary>
    ''' 22 bytes of fixed fields (offsets 0 to 21) plus the 2-byte header CRC; with n table entries
    ''' the header CRC sits at 22 + 6n and the metadata starts at 24 + 6n.
    ''' </summary>
    Private Const C_MFT_FIXED_PARTS_LENGTH = 24
    ''' <summary>
    ''' Each table entry holds the major, minor and build version bytes, a build number byte and a
    ''' 2-byte block length.
    ''' </summary>
    Private Const C_EXTDTAENTRY_LENGTH = 6

#End Region 'Constants

#Region "Constructor"
    ''' <summary>
    ''' Leaves Firmware and HardwareInfo unset; assign Firmware before parsing or building, because
    ''' most of those paths read Firmware and HardwareInfo without a null check.
    ''' </summary>
    Public Sub New(ByVal oController As IPSCreator)
        Me.oController = oController
    End Sub
    Public Sub New(ByVal oController As IPSCreator, ByVal oFW As clsFirmware)
        Me.oController = oController
        Me.oFirmware = oFW
        ' Firmware already returns oFW here, so the hardware settings come from the firmware just
        ' given.
        initHardwareInfo(Firmware)
    End Sub
#End Region 'Constructor

#Region "Properties"
    ''' <summary>
    ''' Holds the image being parsed or the result of the last build; the parse methods store the
    ''' caller's array itself here, and every offset read points into it.
    ''' </summary>
    Public Property EEPROMImage() As Byte()
        Get
            Return bEpromImage
        End Get
        Private Set(value As Byte())
            bEpromImage = value
        End Set
    End Property
    ''' <summary>
    ''' Returns 0 while no image is held.
    ''' </summary>
    Public ReadOnly Property ImageSize() As Integer
        Get
            If EEPROMImage IsNot Nothing Then
                Return EEPROMImage.Length
            Else
                Return 0
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return uMagicNumber
        End Get
    End Property
    Public Overrides ReadOnly Property Password() As Integer
        Get
            Return uPassword
        End Get
    End Property
    Public Overrides ReadOnly Property Branding() As Integer
        Get
            Return uCustomerIDBranding
        End Get
    End Property
    Public Property ConfigRevisionVersionBase() As Version
        Get
            Return oConfigRevisionVersionBase
        End Get
        Private Set(value As Version)
            oConfigRevisionVersionBase = value
        End Set
    End Property
    Public Property ConfigBuild() As Byte
        Get
            Return bConfigBuild
        End Get
        Set(value As Byte)
            bConfigBuild = value
        End Set
    End Property
    Public Overrides ReadOnly Property CountPstEntries() As Integer
        Get
            Return iCountPstEntries
        End Get
    End Property
    ''' <summary>
    ''' Byte length of the base firmware's payload, read from offset 18 when parsing or taken from
    ''' the first group-length entry when building; the extended blocks start this many bytes after
    ''' the payload pointer.
    ''' </summary>
    Public Property LengthOfPayloadDataBase() As UInt16
        Get
            Return uLengthOfPayloadDataBase
        End Get
        Private Set(value As UInt16)
            uLengthOfPayloadDataBase = value
        End Set
    End Property
    Public Property CountExtDtaEntries() As Integer
        Get
            Return iCountExtDtaEntries
        End Get
        Private Set(value As Integer)
            iCountExtDtaEntries = value
        End Set
    End Property
    ''' <summary>
    ''' True only when the list exists and holds at least one entry; after parseMFTElements it holds
    ''' one entry per table entry, after build one per firmware plus those of the parameter set
    ''' collection.
    ''' </summary>
    Public ReadOnly Property HasExtendedParameterBlockList() As Boolean
        Get
            If ExtendedParameterBlockList IsNot Nothing AndAlso ExtendedParameterBlockList.Count <> 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
    Public Property ExtendedParameterBlockList() As List(Of clsExtendedParameterBlock)
        Get
            Return lstExtendedParameterBlock
        End Get
        Private Set(value As List(Of clsExtendedParameterBlock))
            lstExtendedParameterBlock = value
        End Set
    End Property
    Public Property MFTCRC() As Integer
        Get
            Return iMFTCRC
        End Get
        Private Set(value As Integer)
            iMFTCRC = value
        End Set
    End Property
    Public Property OverallCRC() As Integer
        Get
            Return iOverallCRC
        End Get
        Private Set(value As Integer)
            iOverallCRC = value
        End Set
    End Property
    ''' <summary>
    ''' Bytes between the end of the last extended block and the overall CRC, as computed by
    ''' parseMFTElements.
    ''' </summary>
    Public Property FreeBytes() As Integer
        Get
            Return iFreeBytes
        End Get
        Private Set(value As Integer)
            iFreeBytes = value
        End Set
    End Property
    ''' <summary>
    ''' Setting a firmware rebuilds HardwareInfo from it; Nothing throws, because initHardwareInfo
    ''' reads the firmware's members.
    ''' </summary>
    Public Property Firmware() As clsFirmware
        Get
            Return oFirmware
        End Get
        Set(value As clsFirmware)
            oFirmware = value
            initHardwareInfo(oFirmware)
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterSetCollection() As clsParameterSetCollection
        Get
            Return oParamSetCollection
        End Get
    End Property
    ''' <summary>
    ''' Indexes the collection's list directly, so an index outside it throws.
    ''' </summary>
    Default Public Overrides ReadOnly Property ParameterSet(ByVal iParameterSet As Integer) As clsParameterSet
        Get
            Return ParameterSetCollection.ParameterSetList(iParameterSet)
        End Get
    End Property

    Public ReadOnly Property HardwareInfo As clsHardwareInfo
        Get
            Return oHardwareInfo
        End Get
    End Property

#End Region 'Properties


#Region "Methode"
#Region "Public"

    ''' <summary>
    ''' Copies alignment, alignment limit, byte order and image size from the firmware into a new
    ''' clsHardwareInfo; group helpers and payloads take their layout rules from it, and build sizes
    ''' its first buffer from EpromImageSize.
    ''' </summary>
    Private Sub initHardwareInfo(ByVal oFW As clsFirmware)
        oHardwareInfo = New clsHardwareInfo()

        oHardwareInfo.UseAlignment = oFW.Alignment
        oHardwareInfo.AlignmentLimit = oFW.AlignmentLimit
        oHardwareInfo.Endian = oFW.EndianEn
        oHardwareInfo.EpromImageSize = oFW.EpromImageSize
    End Sub

    ''' <summary>
    ''' Reads and verifies only the header and the two CRCs, without building parameter sets. Only
    ''' enPST is handled; enPWM and other types throw before the Try, so they reach the caller as
    ''' exceptions rather than as an error code. The magic number is compared only when Firmware is
    ''' set, and a mismatch returns enFwTypesDontMatch without parsing further.
    ''' </summary>
    Public Function parseMFTHeader(ByVal oImageType As enFWParameterGroupType, ByVal bImageData As Byte()) _
                                As enCommunicationErrors
        ' 0 stands for success; the errors caught below replace it.
        Dim intCommunicationError As enCommunicationErrors = 0

        EEPROMImage = bImageData

        Select Case oImageType
            Case enFWParameterGroupType.enPWM
                Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "parse")

            Case enFWParameterGroupType.enPST
                Try
                    uMagicNumber = clsConvert.convertByteArray2UInt16(EEPROMImage, 0, C_MAGICNUMBER_BYTES, False)

                    If Firmware IsNot Nothing AndAlso MagicNumber <> Firmware.Magicnumber Then
                        intCommunicationError = enCommunicationErrors.enFwTypesDontMatch
                    Else
                        'errors in parsing method are thrown as exception... 
                        ' parseMFTElements throws in other method and is catched generally

                        parseMFTElements()


                        ' The header CRC can only be read after parseMFTElements, because
                        ' iPointerToMFTCRC is known only once the entry count has been parsed.
                        initMftCRC()
                        checkMftCRC()

                        ' The overall CRC covers every byte before iPointerToOverAllCRC, header
                        ' included, so either check can fail on its own; with IgnoreCRCErrors set
                        ' neither one throws.
                        checkOverallCRC()

                    End If

                Catch oBCException As exGeneralException
                    ' An exGeneralException supplies its own code; any other exception, such as an
                    ' index out of range from a short image, becomes enParsingError.
                    intCommunicationError = oBCException.getCommunicationError()
                Catch oException As Exception
                    intCommunicationError = enCommunicationErrors.enParsingError
                End Try

            Case Else
                Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "parse")
        End Select

        Return intCommunicationError

    End Function


    ''' <summary>
    ''' Treats bImageData as a single payload block of the current firmware: blocks are read from
    ''' offset 0, no header or CRC is read, and the True arguments stop the interlock walks after
    ''' the current firmware. The sets filled are those of the current firmware's first collection,
    ''' rebuilt by initParameterSet.
    ''' </summary>
    Public Function parseExtendedParameterBlock(ByVal bImageData As Byte(),
                                                ByVal oParameterSetCollection As clsParameterSetCollection) _
                                              As enCommunicationErrors
        Dim intCommunicationError As enCommunicationErrors = 0
        Try
            EEPROMImage = bImageData
            iCountPstEntries = 1

            iNumberOfParamGroups = Firmware.FWParameterGroupListGlobal(True).Count() 'wenn das durchfällt, dann ist mit dem FW was immer noch nicht stimmens

            initFwGroupHelper(True)
            ' initPayloadData hands ParameterSetCollection, which this method leaves as it was, to
            ' createParameterSet for its temporary set.
            initPayloadData(enFWParameterGroupType.enPST, 0)
            initParameterSets(True)

        Catch oBCException As exGeneralException
            intCommunicationError = oBCException.getCommunicationError()
        Catch oException As Exception
            intCommunicationError = enCommunicationErrors.enParsingError
        End Try
        Return intCommunicationError

    End Function

    ''' <summary>
    ''' Parses a ControlBox FromImage / Version Output Buffer to allow easier access of data
    ''' </summary>
    ''' <param name="oImageType">IN - INT - 0 - Parse only the PCPWM Parameters
    ''' 1 - Parse only the PCParameters (+PCPWM)</param>
    ''' <param name="bImageData">IN - BYTE() - The RAW Byte Data of the Output Buffer</param>
    ''' <param name="oParameterSetCollection">IN - clsParameterSetCollection - The ParameterSetCollection, which will be filled with
    ''' data parsed from the provided RAW-Data</param>
    Public Overrides Function parse(ByVal oImageType As enFWParameterGroupType, ByVal bImageData As Byte(),
                                    ByVal oParameterSetCollection As clsParameterSetCollection) _
                                As enCommunicationErrors
        Dim intCommunicationError As enCommunicationErrors = 0

        EEPROMImage = bImageData
        oParamSetCollection = oParameterSetCollection

        Select Case oImageType
            Case enFWParameterGroupType.enPST
                Try
                    uMagicNumber = clsConvert.convertByteArray2UInt16(EEPROMImage, 0, C_MAGICNUMBER_BYTES, False)

                    ' Unlike parseMFTHeader, Firmware is used here without a null check, so it
                    ' must be set before an enPST parse.
                    If MagicNumber <> Firmware.Magicnumber Then
                        intCommunicationError = enCommunicationErrors.enFwTypesDontMatch
                    Else
                        'errors in parsing method are thrown as exception... 
                        ' parseMFTElements throws in other method and is catched generally

                        parseMFTElements()

                        iCountPstEntries = 1

                        iNumberOfParamGroups = Firmware.FWParameterGroupListGlobal(False).Count 'wenn das durchfällt, dann ist mit dem FW was immer noch nicht stimmens

                        ' Group helpers must exist before initPayloadData, which looks up each
                        ' group's length and bit count in dicGroupHelper; the header must be
                        ' parsed before the CRC pointers are used.
                        initFwGroupHelper(False)

                        initMftCRC()
                        checkMftCRC()

                        checkOverallCRC()

                        ' Metadata is cut from between the header and iPointerToPayloadDataStart,
                        ' then payload blocks are copied from that pointer on;
                        ' initParameterSetCollection hands the metadata to the endpoint firmware,
                        ' and initParameterSets walks the chain from the current firmware to its
                        ' base, building one parameter set per firmware.
                        initParameterSetCollectionMetaData()
                        initPayloadData(oImageType, iPointerToPayloadDataStart)
                        initParameterSetCollection()

                        initParameterSets(False)
                    End If

                Catch oBCException As exGeneralException
                    intCommunicationError = oBCException.getCommunicationError()
                Catch oException As Exception
                    intCommunicationError = enCommunicationErrors.enParsingError
                End Try

            ' Parses only the local groups: their helpers are registered under the current
            ' firmware, payload objects are taken from parameter set 0 of the collection, and
            ' blocks are read from offset 0 of bImageData. Failures here report enParsingErrorLCL
            ' instead of enParsingError.
            Case enFWParameterGroupType.enPWM
                Try
                    iNumberOfParamGroups = Firmware.FWParameterGroupListLCL.Count

                    initFwGroupHelperLCL()
                    ' initPayLoadLCL must run before initPayloadData, which takes each payload
                    ' from slPayloadLCL by group Order.
                    initPayLoadLCL(ParameterSetCollection.ParameterSetList(0))
                    initPayloadData(oImageType, 0)

                    ParameterSetCollection.ParameterSetList(0).reinit(True, Me, Firmware)

                Catch oBCException As exGeneralException
                    intCommunicationError = oBCException.getCommunicationError()
                Catch oException As Exception
                    intCommunicationError = enCommunicationErrors.enParsingErrorLCL
                End Try
            Case Else
                Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "parse")
        End Select
        Return intCommunicationError
    End Function

    ''' <summary>
    ''' Registers group helpers for every firmware in the global lists and for the local groups
    ''' without reading any image, so later lookups by group or parameter ID can succeed; errors map
    ''' to codes as in parse.
    ''' </summary>
    Protected Function initOffsets() As enCommunicationErrors
        Dim intCommunicationError As enCommunicationErrors = 0
        Try

            initFwGroupHelper(Firmware.FWParameterGroupListsGlobal(False))
            initFwGroupHelperLCL()

        Catch oBCException As exGeneralException
            intCommunicationError = oBCException.getCommunicationError()
        Catch oException As Exception
            intCommunicationError = enCommunicationErrors.enParsingError
        End Try
        Return intCommunicationError
    End Function

    ''' <summary>
    ''' Registers each firmware's groups and returns the total group length per firmware; a firmware
    ''' listed twice gets its lengths added, e.g. 40 and 12 give 52. build and buildMFT treat the
    ''' first pair they enumerate as the base firmware, whose length goes into the fixed
    ''' payload-length field.
    ''' </summary>
    Private Function initFwGroupHelper(ByVal lstFWParameterGroups As List(Of KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)))) As Dictionary(Of clsFirmware, Integer)
        Dim dicImageSize4Firmware As New Dictionary(Of clsFirmware, Integer)
        For Each kvp As KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)) In lstFWParameterGroups
            Dim iImageSize As Integer = initFwGroupHelper(kvp.Key, kvp.Value)
            If Not dicImageSize4Firmware.ContainsKey(kvp.Key) Then
                dicImageSize4Firmware.Add(kvp.Key, iImageSize)
            Else
                dicImageSize4Firmware(kvp.Key) += iImageSize
            End If
        Next
        Return dicImageSize4Firmware
    End Function
    ''' <summary>
    ''' Walks from Firmware through FWInterlockPrecursor until a firmware reports IsFWInterlockBase,
    ''' registering each one's groups from FWParameterGroupListGlobal(True); with bLimit2CurrentFW
    ''' the loop stops after the current firmware. Example: a chain C, B, base A gives three passes,
    ''' C first. The summed group length is returned.
    ''' </summary>
    Private Function initFwGroupHelper(ByVal bLimit2CurrentFW As Boolean) As Integer
        Dim iImageSize As Integer = 0
        Dim oFW As clsFirmware = Firmware
        Dim bEndlessCircleProofe As Boolean = False
        Do
            iImageSize += initFwGroupHelper(oFW, oFW.FWParameterGroupListGlobal(True))
            If Not oFW.IsFWInterlockBase Then
                oFW = oFW.FWInterlockPrecursor
            Else
                bEndlessCircleProofe = True
            End If
        Loop Until bEndlessCircleProofe Or bLimit2CurrentFW
        Return iImageSize
    End Function
    ''' <summary>
    ''' Local groups are registered under the current firmware although they come from
    ''' FWInterlockCurrentLCL; without such a firmware nothing is registered and 0 is returned.
    ''' </summary>
    Private Function initFwGroupHelperLCL() As Integer
        If Firmware.HasFWInterlockCurrentLCL Then
            Return initFwGroupHelper(Firmware, Firmware.FWInterlockCurrentLCL.FWParameterGroupListLCL)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' For each group: files it in slFwParametergroup under its Order, builds a clsGroupHelper from
    ''' the class's Firmware and HardwareInfo (not oFW) and adds its GroupLength to the total,
    ''' stores the helper under the group ID, and copies its parameter helpers into dicFwParamHelper
    ''' under their IDs. A repeated Order makes SortedList.Add throw, a repeated group ID throws
    ''' enFirmwareParameterGroupOrderDuplicate, and a repeated parameter ID makes Dictionary.Add
    ''' throw. These maps are not cleared here, so entries accumulate across calls.
    ''' </summary>
    Private Function initFwGroupHelper(ByVal oFW As clsFirmware, ByVal lstFWParameterGroups As List(Of clsFWParametergroup)) As Integer
        Dim oGroupHelper As clsGroupHelper

        Dim iImageSize As Integer = 0
        For Each FWParamGroup As clsFWParametergroup In lstFWParameterGroups
            If Not (slFwParametergroup.ContainsKey(oFW)) Then
                slFwParametergroup.Add(oFW, New SortedList(Of Integer, clsFWParametergroup))
            End If
            slFwParametergroup(oFW).Add(FWParamGroup.Order, FWParamGroup)

            ' Create GroupHelper
            oGroupHelper = New clsGroupHelper(FWParamGroup, Firmware, HardwareInfo)
            iImageSize += oGroupHelper.GroupLength
            If Not dicGroupHelper.ContainsKey(oFW) Then
                dicGroupHelper.Add(oFW, New Dictionary(Of Integer, clsGroupHelper))
            End If
            If Not dicGroupHelper(oFW).ContainsKey(FWParamGroup.ID) Then
                dicGroupHelper(oFW).Add(FWParamGroup.ID, oGroupHelper)
            Else
                Throw New exGeneralException("Order of parametergroups is not unique", enCommunicationErrors.enFirmwareParameterGroupOrderDuplicate)
            End If
            If Not dicFwParamHelper.ContainsKey(oFW) Then
                dicFwParamHelper.Add(oFW, New Dictionary(Of Integer, clsFwParamHelper))
            End If
            For Each iFwparamID As Integer In oGroupHelper.FwParamHelper.Keys
                dicFwParamHelper(oFW).Add(iFwparamID, oGroupHelper.FwParamHelper(iFwparamID))
            Next
        Next
        Return iImageSize
    End Function

    ''' <summary>
    ''' The header CRC sits in the two bytes just before the metadata; -1 marks a position outside
    ''' the image.
    ''' </summary>
    Private Sub initMftCRC()
        'The CRC-Bytes are at the end of the MFTs Length
        If checkByteLimits(EEPROMImage, iPointerToMFTCRC, C_MFTCRC_BYTES) Then
            MFTCRC = convertByteArray2Int32(EEPROMImage, iPointerToMFTCRC, C_MFTCRC_BYTES, False)
        Else
            MFTCRC = -1
        End If
    End Sub

    ''' <summary>
    ''' Resets both payload maps, then builds one payload per local group from the given set, keyed
    ''' by group Order; a later group with the same Order merges its data element for that set into
    ''' the existing payload instead of adding a new one.
    ''' </summary>
    Private Sub initPayLoadLCL(ByVal oParameterSet As clsParameterSet)
        Dim oPayload As clsPayload = Nothing
        slPayloadLCL = New SortedList(Of Integer, clsPayload)
        slPayload = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload))

        For Each FwParamGroup As clsFWParametergroup In Firmware.FWParameterGroupListLCL
            oPayload = New clsPayload(Firmware, oParameterSet, FwParamGroup, HardwareInfo)
            If slPayloadLCL.ContainsKey(FwParamGroup.Order) Then
                slPayloadLCL(FwParamGroup.Order).addDataElement(oParameterSet.ID, oPayload.getDataElement(oParameterSet.ID))
            Else
                slPayloadLCL.Add(FwParamGroup.Order, oPayload)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Two passes: the first gives each group a payload object and a StartAddress in the image, the
    ''' second sizes each payload from its group helper and copies its bytes out of EEPROMImage. For
    ''' enPST the start addresses run without gaps from iPayloadStartAdress across all firmwares in
    ''' slFwParametergroup, groups in ascending Order: with a start of 100 and group lengths 10 and
    ''' 6 for the first firmware and 8 for the next, blocks start at 100, 110 and 116.
    ''' </summary>
    Private Sub initPayloadData(ByVal oImageType As enFWParameterGroupType, ByVal iPayloadStartAdress As Integer)
        Dim oPayload As clsPayload
        Dim iImageSize As Integer = 0

        ' Used only as the ID source when the enPWM branch merges data elements.
        Dim tempParameterSet As clsParameterSet = oController.createParameterSet(ParameterSetCollection, 0, IChangeLogInterface.enChangeLog.enLoad)

        Dim oGroupHelper As clsGroupHelper
        Select Case oImageType
            Case enFWParameterGroupType.enPST
                For Each kvp As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) In slFwParametergroup
                    ' SortedList.Add throws if this firmware already has a payload under that
                    ' Order.
                    If Not slPayload.ContainsKey(kvp.Key) Then slPayload.Add(kvp.Key, New SortedList(Of Integer, clsPayload))
                    For Each FwParamGroup As clsFWParametergroup In kvp.Value.Values
                        oPayload = New clsPayload
                        oPayload.StartAddress = iPayloadStartAdress + iImageSize
                        slPayload(kvp.Key).Add(FwParamGroup.Order, oPayload)
                        oGroupHelper = dicGroupHelper(kvp.Key)(FwParamGroup.ID)
                        iImageSize += oGroupHelper.GroupLength
                        oPayload.GroupNumber = FwParamGroup.Order
                    Next
                Next
            ' For enPWM the payloads come from slPayloadLCL and are all filed under the current
            ' firmware; start addresses begin at 0 whatever iPayloadStartAdress holds and grow by
            ' each payload's Length. An Order missing from slPayloadLCL throws
            ' KeyNotFoundException.
            Case enFWParameterGroupType.enPWM
                For Each kvp As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) In slFwParametergroup
                    If Not slPayload.ContainsKey(Firmware) Then slPayload.Add(Firmware, New SortedList(Of Integer, clsPayload))
                    For Each FwParamGroup As clsFWParametergroup In kvp.Value.Values
                        oPayload = slPayloadLCL(FwParamGroup.Order)
                        oPayload.StartAddress = iImageSize
                        ' oPayload findet sich erst spät in der Reihenfolge, da nach der Sortierung der Real-Offset in der PSC aufgelöst werden muss
                        If slPayload.ContainsKey(Firmware) AndAlso slPayload(Firmware).ContainsKey(FwParamGroup.Order) Then
                            slPayload(Firmware)(FwParamGroup.Order).addDataElement(tempParameterSet.ID, oPayload.getDataElement(tempParameterSet.ID))
                        Else
                            slPayload(Firmware).Add(FwParamGroup.Order, oPayload)
                        End If
                        iImageSize += oPayload.Length
                    Next
                Next
            Case Else
                Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "initPayloadData")
        End Select

        Dim oGHLCL As clsGroupHelper = Nothing
        Dim iCurrentPayloadLengthLCL As Integer = 0

        Dim opayoadLCL As clsPayload = Nothing
        Dim iPayloadCountGlobal As Integer = 0

        ' Both image types end here: every registered group's payload gets BlockSize and
        ' MaxAlignment from its group helper and then its bytes. The helper is found by group ID
        ' and the payload by Order, so both maps must hold every group in slFwParametergroup.
        For Each kvpFW As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup)) In slFwParametergroup
            For Each FwParamGroup As clsFWParametergroup In kvpFW.Value.Values
                oGHLCL = dicGroupHelper(kvpFW.Key)(FwParamGroup.ID)
                opayoadLCL = slPayload(kvpFW.Key)(FwParamGroup.Order)
                iCurrentPayloadLengthLCL = oGHLCL.GroupLengthBitCount
                ' The bit count is rounded up to whole bytes, so 80 bits give a 10-byte block and
                ' 76 bits too.
                opayoadLCL.BlockSize = (iCurrentPayloadLengthLCL + 7) \ 8
                opayoadLCL.MaxAlignment = oGHLCL.MaxAlignment
                initPayloadObject(opayoadLCL)
                iPayloadCountGlobal += 1
            Next
        Next

    End Sub
    ''' <summary>
    ''' Copies BlockSize bytes starting at StartAddress into a fresh array and stores it as group
    ''' data 0; e.g. StartAddress 110 and BlockSize 6 copy bytes 110 to 115. A block reaching past
    ''' the end of the image makes Array.Copy throw, which the parse methods report as a parsing
    ''' error.
    ''' </summary>
    Private Sub initPayloadObject(ByVal oPayloadObject As clsPayload)
        Dim data(oPayloadObject.BlockSize - 1) As Byte

        System.Array.Copy(Me.EEPROMImage, oPayloadObject.StartAddress, data, 0, oPayloadObject.BlockSize)

        oPayloadObject.addGroupData(0, data)
    End Sub


    ''' <summary>
    ''' Gives the metadata parsed from this image to the endpoint firmware of the interlock chain;
    ''' an image without metadata leaves lstMetaDataForPSC with its previous content.
    ''' </summary>
    Private Sub initParameterSetCollection()
        Firmware.FWInterlockEndpoint.MetadataFWInterlock.MetadataList = lstMetaDataForPSC
    End Sub

    ''' <summary>
    ''' Same walk as initFwGroupHelper(Boolean): the current firmware first, then its precursors up
    ''' to the base, or only the current one when bLimit2CurrentFW is True.
    ''' </summary>
    Private Sub initParameterSets(ByVal bLimit2CurrentFW As Boolean)

        Dim bEndlessCircleProofe As Boolean = False
        Dim oFW As clsFirmware = Firmware
        Do

            initParameterSet(oFW)

            If Not oFW.IsFWInterlockBase Then
                oFW = oFW.FWInterlockPrecursor
            Else
                bEndlessCircleProofe = True
            End If
        Loop Until bEndlessCircleProofe Or bLimit2CurrentFW
    End Sub

    ''' <summary>
    ''' Replaces the content of the firmware's first collection with one new set (name 0, group
    ''' number 0, stick mask 0), copies branding and build number from the parsed header into the
    ''' collection, maps the set's details to the firmware through the controller and reinitialises
    ''' the set with this image object.
    ''' </summary>
    Private Sub initParameterSet(ByVal oFW As clsFirmware)
        Dim oParameterSet As clsParameterSet = Nothing

        Dim iName As Integer = 0
        Dim iSetNumber As Integer = 0
        Dim iUserStickMask = 0

        Dim oPSC As clsParameterSetCollection = oFW.ParameterSetCollectionList(0)
        oPSC.Branding = Me.Branding
        oPSC.BuildNr = Me.ConfigBuild
        ' Clearing comes before the add, so the collection ends up with exactly this one set.
        oPSC.clearParameterSetList()

        oParameterSet = oController.createParameterSet(oPSC, iName, IChangeLogInterface.enChangeLog.enLoad)
        oParameterSet.PSGroupNumber = iSetNumber
        oParameterSet.UserStickMask = iUserStickMask

        oPSC.addParameterSet(oParameterSet)

        oController.buildPSDetailsOfPCFWMapping(oFW, oParameterSet, True)

        oParameterSet.reinit(False, Me, oFW)

    End Sub

    ''' <summary>
    ''' Reads the fixed header fields and the entry table, then derives every offset the later steps
    ''' use. The overall-CRC pointer must be read before the overall CRC, which is read at that
    ''' pointer; the image size is that pointer plus 2.
    ''' </summary>
    Private Sub parseMFTElements()
        iPointerToOverAllCRC = parsePointerToOverallCRC()
        iOverallCRC = parseOverallCRC()

        iEpromImageSize = iPointerToOverAllCRC + C_OVERALLCRC_BYTES

        uPassword = parsePassword()
        uCustomerIDBranding = parseBrandingCustomerID()

        oConfigRevisionVersionBase = parseConfigRevisionVersionBase()

        bConfigBuild = parseConfigBuildNr()

        iPointerToPayloadDataStart = parsePointerToPayloadDataStart()

        uLengthOfPayloadDataBase = parseLengthOfPayloadDataBase()

        CountExtDtaEntries = parseCountExtendedParameterBlockTableEntries()

        ' Example: 2 table entries give 24 + 12 = 36, which puts the header CRC at 34 and 35.
        iPointerToMetadataStart = C_MFT_FIXED_PARTS_LENGTH + (CountExtDtaEntries * C_EXTDTAENTRY_LENGTH)

        ' The extended blocks follow the base payload directly: a payload at 100 with length 50
        ' puts them at 150.
        iPointerToExtendedParameterBlock = iPointerToPayloadDataStart + uLengthOfPayloadDataBase

        Dim lstParsablePartOfExtendedParameterBlock As List(Of clsExtendedParameterBlock) = New List(Of clsExtendedParameterBlock)
        Dim lstNotParsablePartOfExtendedParameterBlock As List(Of clsExtendedParameterBlock) = New List(Of clsExtendedParameterBlock)
        ExtendedParameterBlockList = New List(Of clsExtendedParameterBlock)
        ' Table entries start right after the 22 fixed bytes, at offset 22.
        Dim iPointerToArbitraryDataTableEntry As Integer = C_MFT_FIXED_PARTS_LENGTH - C_MFTCRC_BYTES
        Dim iNonParsableStartOffset As Integer = iPointerToExtendedParameterBlock
        Dim iFreeSpaceOffset As Integer = iPointerToExtendedParameterBlock
        Dim exDtaEtryObject As clsExtendedParameterBlock
        For i As Integer = 0 To CountExtDtaEntries - 1
            exDtaEtryObject = parseExtendedParameterBlockTableEntry(iPointerToArbitraryDataTableEntry + i * C_EXTDTAENTRY_LENGTH)
            ' An entry whose version is not newer than the current firmware's counts as parsable;
            ' parsable lengths move the start of the non-parsable part, every length moves the
            ' start of free space. Example: blocks at 150 of 20 bytes (1.0.0) and 30 bytes (2.0.0)
            ' with firmware 1.5.0 give a non-parsable start of 170 and free space at 200. That
            ' first offset matches the image only when parsable entries come before newer ones.
            ' With Firmware unset and at least one entry this comparison throws.
            If exDtaEtryObject.ConfigRevisionVersion.CompareTo(Firmware.ConfigRevisionVersion) <= 0 Then
                lstParsablePartOfExtendedParameterBlock.Add(exDtaEtryObject)
                iNonParsableStartOffset += exDtaEtryObject.ParsedBlockLength
            Else
                lstNotParsablePartOfExtendedParameterBlock.Add(exDtaEtryObject)
            End If
            ExtendedParameterBlockList.Add(exDtaEtryObject)
            iFreeSpaceOffset += exDtaEtryObject.ParsedBlockLength
        Next
        iPointerToMFTCRC = iPointerToMetadataStart - C_MFTCRC_BYTES
        iPointerToNonParsablePartOfExtendedParameterBlock = iNonParsableStartOffset
        iPointerToFreeSpaceDataStart = iFreeSpaceOffset
        ' The 2 subtracted are the overall CRC; a 256-byte image with free space at 200 leaves 54
        ' bytes.
        FreeBytes = ImageSize() - iFreeSpaceOffset - 2
    End Sub

    ''' <summary>
    ''' Reads the 4-byte pointer at offset 2; -1 marks an image too short to hold it.
    ''' </summary>
    Private Function parsePointerToOverallCRC() As Integer
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES

        Dim iPointerToOverAllCRC As Integer = 0

        If checkByteLimits(EEPROMImage, iStartAddress, C_POINTER_BYTES) Then

            iPointerToOverAllCRC = convertByteArray2Int32(EEPROMImage, iStartAddress, C_POINTER_BYTES, False)
        Else
            iPointerToOverAllCRC = -1
        End If

        Return iPointerToOverAllCRC

    End Function

    ''' <summary>
    ''' Reads 2 bytes at the pointer found by parsePointerToOverallCRC, so that must run first; -1
    ''' when they lie outside the image.
    ''' </summary>
    Private Function parseOverallCRC() As Integer
        Dim iOverAllCRC As Integer = 0

        If checkByteLimits(EEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES) Then

            iOverAllCRC = convertByteArray2Int32(EEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES, False)

        Else
            iOverAllCRC = -1
        End If

        Return iOverAllCRC
    End Function

    ''' <summary>
    ''' Offset 6; 0 when the limit check fails.
    ''' </summary>
    Private Function parsePassword() As UInt16
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES

        Dim uPassword As UInt16

        If checkByteLimits(EEPROMImage, iStartAddress, C_PASSWORD_BYTES) Then

            uPassword = convertByteArray2UInt16(EEPROMImage, iStartAddress, C_PASSWORD_BYTES, False)
        Else
            uPassword = 0
        End If

        Return uPassword
    End Function

    ''' <summary>
    ''' Offset 8; 0 when the limit check fails.
    ''' </summary>
    Private Function parseBrandingCustomerID() As UInt16
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES + C_PASSWORD_BYTES

        Dim uBrandingCustomerID As UInt16

        If checkByteLimits(EEPROMImage, iStartAddress, C_CUSTOMERID_BRANDING_BYTES) Then

            uBrandingCustomerID = convertByteArray2UInt16(EEPROMImage, iStartAddress, C_CUSTOMERID_BRANDING_BYTES, False)
        Else
            uBrandingCustomerID = 0
        End If

        Return uBrandingCustomerID
    End Function

    ''' <summary>
    ''' Three single bytes from offset 10 form the version, e.g. bytes 1, 4, 2 give 1.4.2; 0.0.0
    ''' when the limit check fails.
    ''' </summary>
    Private Function parseConfigRevisionVersionBase() As System.Version
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES

        Dim ConfigRevisionVersion As System.Version

        If checkByteLimits(EEPROMImage, iStartAddress, C_CONFIG_MAJOR_VERSION_BYTES) Then

            Dim iMajor As Integer = convertByteArray2Int32(EEPROMImage, iStartAddress, C_CONFIG_MAJOR_VERSION_BYTES, False)
            Dim iMinor As Integer = convertByteArray2Int32(EEPROMImage, iStartAddress + C_CONFIG_MAJOR_VERSION_BYTES, C_CONFIG_MINOR_VERSION_BYTES, False)
            Dim iBuild As Integer = convertByteArray2Int32(EEPROMImage, iStartAddress + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES, C_CONFIG_BUILD_VERSION_BYTES, False)

            ConfigRevisionVersion = New Version(iMajor, iMinor, iBuild)

        Else
            ConfigRevisionVersion = New Version(0, 0, 0)
        End If

        Return ConfigRevisionVersion
    End Function

    ''' <summary>
    ''' Offset 13, one raw byte; 0 when outside the image.
    ''' </summary>
    Private Function parseConfigBuildNr() As Byte
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES

        Dim btConfigBuild As Byte

        If checkByteLimits(EEPROMImage, iStartAddress, C_CONFIG_BUILD_BYTES) Then

            btConfigBuild = EEPROMImage(iStartAddress)
        Else
            btConfigBuild = 0
        End If

        Return btConfigBuild
    End Function

    ''' <summary>
    ''' 4-byte pointer at offset 14; -1 when the limit check fails.
    ''' </summary>
    Private Function parsePointerToPayloadDataStart() As Integer
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIG_BUILD_BYTES

        Dim iPointer As Integer = 0

        If checkByteLimits(EEPROMImage, iPointerToOverAllCRC, C_OVERALLCRC_BYTES) Then

            iPointer = convertByteArray2Int32(EEPROMImage, iStartAddress, C_POINTER_BYTES, False)
        Else
            iPointer = -1
        End If

        Return iPointer

    End Function

    ''' <summary>
    ''' Two bytes at offset 18; 0 when the limit check fails.
    ''' </summary>
    Private Function parseLengthOfPayloadDataBase() As UInt16

        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIG_BUILD_BYTES + C_POINTER_BYTES
        Dim uLengthPayloadData As UInt16
        If checkByteLimits(EEPROMImage, iStartAddress, C_POINTER_BYTES) Then

            uLengthPayloadData = convertByteArray2UInt16(EEPROMImage, iStartAddress, C_LENGTH_PARAMETER_BLOCK_BYTES, False)
        Else
            uLengthPayloadData = 0
        End If

        Return uLengthPayloadData

    End Function

    ''' <summary>
    ''' One byte at offset 21, after the unused byte at 20, so the table can list up to 255 entries.
    ''' </summary>
    Private Function parseCountExtendedParameterBlockTableEntries() As Byte
        Dim iStartAddress As Integer = C_MAGICNUMBER_BYTES + C_POINTER_BYTES + C_PASSWORD_BYTES + C_CUSTOMERID_BRANDING_BYTES + C_CONFIG_MAJOR_VERSION_BYTES + C_CONFIG_MINOR_VERSION_BYTES + C_CONFIG_BUILD_VERSION_BYTES + C_CONFIG_BUILD_BYTES + C_POINTER_BYTES + C_LENGTH_PARAMETER_BLOCK_BYTES + C_LENGTH_UNUSED_BYTES
        Dim btCountEtendedParameterBlockTableEntries As Byte

        If checkByteLimits(EEPROMImage, iStartAddress, C_COUNT_EXTENDED_PARAMETER_BLOCK_TABLE_ENTRIES_BYTES) Then

            btCountEtendedParameterBlockTableEntries = EEPROMImage(iStartAddress)
        Else
            btCountEtendedParameterBlockTableEntries = 0
        End If

        Return btCountEtendedParameterBlockTableEntries

    End Function

    ''' <summary>
    ''' Unlike the header fields, which fall back to defaults, a table entry outside the image
    ''' throws, ending the parse with enParsingError. The bytes are version major, minor and build,
    ''' then build number, then a 2-byte block length at +4.
    ''' </summary>
    Private Function parseExtendedParameterBlockTableEntry(ByVal iStartAddress As Integer) As clsExtendedParameterBlock
        Dim exEntryObject As clsExtendedParameterBlock = New clsExtendedParameterBlock

        If checkByteLimits(EEPROMImage, iStartAddress, C_EXTDTAENTRY_LENGTH) Then

            Dim iMajor As Integer = EEPROMImage(iStartAddress)
            Dim iMinor As Integer = EEPROMImage(iStartAddress + 1)
            Dim iBuild As Integer = EEPROMImage(iStartAddress + 1 + 1)
            exEntryObject.ConfigRevisionVersion = New System.Version(iMajor, iMinor, iBuild)
            exEntryObject.BuildNr = EEPROMImage(iStartAddress + 1 + 1 + 1)
            exEntryObject.ParsedBlockLength = convertByteArray2Int32(EEPROMImage, iStartAddress + 1 + 1 + 1 + 1, C_LENGTH_EXTENDED_PARAMETER_BLOCK_BYTES, False)
        Else
            Throw New exGeneralException("Error: Extended Parameter Block Table Entry parsing not possible. Address limit exceeded.", enCommunicationErrors.enParsingError)
        End If

        Return exEntryObject
    End Function

    ''' <summary>
    ''' Finds the parameter's helper by firmware and parameter ID, takes set iParameterSet's group
    ''' data from the payload stored under the helper's group Order, and extracts the value at the
    ''' byte offset the helper computes from the array indices. Parsed images store their group data
    ''' under 0. An unknown firmware, parameter or Order throws KeyNotFoundException.
    ''' </summary>
    Public Overrides Function getParameterValue(ByVal oFW As clsFirmware, ByVal iParameterSet As Integer, ByVal iFK_F_ParameterID As Integer, ByVal iArrayIndex As Integer, ByVal iArrayIndexX As Integer, ByVal iArrayIndexY As Integer) As Integer
        Dim oParameterHelper As clsFwParamHelper = dicFwParamHelper(oFW)(iFK_F_ParameterID)

        Dim data() As Byte = slPayload(oFW)(oParameterHelper.FwParametergroup.Order).getGroupData(iParameterSet)
        Dim iOffsetInByte As Integer = oParameterHelper.getOffset(iArrayIndex, iArrayIndexX, iArrayIndexY)


        Return clsFirmwareParameterGeneric.getExtractedFirmwareValue(data, iOffsetInByte, oParameterHelper.FwParameterCommon)
    End Function

    ''' <summary>
    ''' Returns a new empty list whatever group type is asked for.
    ''' </summary>
    Public Overrides Function getFWGroupLengths(Optional oFWGroupType As enFWParameterGroupType = enFWParameterGroupType.enPST) As SortedList(Of Integer, Integer)
        Return New SortedList(Of Integer, Integer)
    End Function

    ''' <summary>
    ''' Metadata occupies the bytes from iPointerToMetadataStart up to, but not including,
    ''' iPointerToPayloadDataStart; e.g. 36 and 60 give 24 bytes. When the payload starts right at
    ''' the metadata start nothing is parsed.
    ''' </summary>
    Private Sub initParameterSetCollectionMetaData()
        ' Wenn es Metadaten gibt?
        ' this is crapy!
        Dim bMetadata As Byte()
        Dim iMetaStart As Integer = iPointerToMetadataStart
        Dim iMetaEnd As Integer = iPointerToPayloadDataStart - 1
        If iMetaEnd >= iMetaStart Then
            ' The end argument of getByteBlockFromByteArray is exclusive, hence the +1.
            bMetadata = getByteBlockFromByteArray(EEPROMImage, iMetaStart, iMetaEnd + 1)
            lstMetaDataForPSC = parseMetdata(enParameterStructureType.enParameterImage, enMetadataScope.enLocaldata, bMetadata)
        End If
    End Sub

    ''' <summary>
    ''' CRC over bytes 0 up to but not including iPointerToOverAllCRC, compared with the stored
    ''' value; a mismatch throws enOverallCRCError unless IgnoreCRCErrors is set.
    ''' </summary>
    Private Sub checkOverallCRC()
        Dim lngCRC As Long = calculateCRC16CCITT_0x29B1(EEPROMImage, 0, iPointerToOverAllCRC)

        If Not IgnoreCRCErrors AndAlso (lngCRC <> OverallCRC) Then
            Throw New exGeneralException("Error: Overall CRC for the image is not correct", enCommunicationErrors.enOverallCRCError)
        End If
    End Sub

    ''' <summary>
    ''' Same check for the header: CRC over the bytes before iPointerToMFTCRC against MFTCRC,
    ''' throwing enMftError on a mismatch unless IgnoreCRCErrors is set.
    ''' </summary>
    Private Sub checkMftCRC()
        Dim lngCRC As Long = calculateCRC16CCITT_0x29B1(EEPROMImage, 0, iPointerToMFTCRC)
        If Not IgnoreCRCErrors AndAlso lngCRC <> MFTCRC Then
            Throw New exGeneralException("Error: Mft CRC is not correct", enCommunicationErrors.enMftError)
        End If
    End Sub

    ''' <summary>
    ''' Builds from the firmware's first parameter set collection; False when the firmware has none.
    ''' </summary>
    Public Overrides Function build(ByVal oImageType As enFWParameterGroupType, ByVal oFW As clsFirmware, ByRef btImage() As Byte, ByRef intFreeSpace As Integer) As Boolean
        If oFW.ParameterSetCollectionCount > 0 Then

            Return build(oImageType, oFW.ParameterSetCollectionList(0), btImage, intFreeSpace)

        End If
        Return False
    End Function

    ''' <summary>
    ''' False when the collection holds no sets.
    ''' </summary>
    Public Overrides Function build(ByVal oImageType As enFWParameterGroupType, ByVal oPSC As clsParameterSetCollection, ByRef btImage() As Byte, ByRef intFreeSpace As Integer) As Boolean
        If oPSC.ParameterSetList.Count > 0 Then

            'PSC Class does not know if image should be filled with 0 or 255 if free space is left.
            'As the image is completely filled with a value(0 / 255), the last valid set should be put into the End of the Image
            Return build(oImageType, oPSC, oPSC.ParameterSetList, btImage, intFreeSpace)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Only the first set of the list is passed on; False for an empty list.
    ''' </summary>
    Public Overrides Function build(ByVal oImageType As enFWParameterGroupType, ByVal oPSC As clsParameterSetCollection,
                                    ByVal lstParameterSet As List(Of clsParameterSet),
                                    ByRef btImage() As Byte, ByRef intFreeSpace As Integer) As Boolean
        If lstParameterSet.Count > 0 Then

            'PSC Class does not know if image should be filled with 0 or 255 if free space is left.
            'As the image is completely filled with a value(0 / 255), the last valid set should be put into the End of the Image
            Return build(oImageType, oPSC, lstParameterSet(0), btImage, intFreeSpace)
        End If
        Return False

    End Function

    ''' <summary>
    ''' Assembles the image as header, metadata, all firmware payloads, the collection's extended
    ''' block data, padding to an even length and the overall CRC. The header is built twice: the
    ''' first pass fixes its length and the payload pointer, the second writes the now known pointer
    ''' to the overall CRC. Any exception returns False with intFreeSpace 0 and leaves btImage as it
    ''' was.
    ''' </summary>
    Public Overrides Function build(ByVal oImageType As enFWParameterGroupType, ByVal oPSC As clsParameterSetCollection,
                                     ByVal oParameterSet As clsParameterSet,
                                     ByRef btImage() As Byte, ByRef intFreeSpace As Integer) As Boolean

        Dim bResult As Boolean = False
        Try

            oParamSetCollection = oPSC
            'at first we size the outputImage according to the Firmware
            ReDim EEPROMImage(HardwareInfo.EpromImageSize - 1)
            ' Only the group map is reset here; dicGroupHelper and dicFwParamHelper keep their
            ' earlier entries.
            slFwParametergroup = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup))

            'init if not set or re-set if set
            ExtendedParameterBlockList = New List(Of clsExtendedParameterBlock)

            Select Case oImageType
                Case enFWParameterGroupType.enPST
                    ' The header fields come from the firmware and the collection; this
                    ' overall-CRC pointer assumes a full-size image and is replaced once the real
                    ' length is known.
                    uMagicNumber = Firmware.Magicnumber
                    iEpromImageSize = HardwareInfo.EpromImageSize
                    iPointerToOverAllCRC = iEpromImageSize - 2
                    uPassword = 0
                    uCustomerIDBranding = ParameterSetCollection.Branding
                    ConfigRevisionVersionBase = Firmware.FWInterlockBase.ConfigRevisionVersion

                    bConfigBuild = ParameterSetCollection.BuildNr
                    iCountPstEntries = 1
                    iNumberOfParamGroups = Firmware.FWParameterGroupListGlobal(False).Count

                ' For enPWM the header fields keep the values they already hold.
                Case enFWParameterGroupType.enPWM

                    iNumberOfParamGroups = Firmware.FWParameterGroupListLCL.Count

                Case Else
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsLogicDriveFamily", "constructor")
            End Select


            ' Group lengths per firmware; the first entry is the base payload length used below
            ' and in buildMFT.
            Dim dictGroupLengths As Dictionary(Of clsFirmware, Integer) = initFwGroupHelper(Firmware.FWParameterGroupListsGlobal(False))
            initFwGroupHelperLCL()

            Dim lstbyteBlocks As New List(Of Byte())
            'first all blocks necessary to compute the necessary payload for the MFT and to have the payload object available
            Dim metaDataByteArray As Byte() = buildMetadata()
            ' Metadata is built first because buildMFT needs its length to place the payload
            ' pointer.
            Dim mftByteArrayTMP As Byte() = buildMFT(dictGroupLengths, metaDataByteArray.Length)

            ' buildParameterPayloadData adds one extended block per firmware to
            ' ExtendedParameterBlockList before buildExtDtaEntryRawBinaryBlock appends the
            ' collection's own blocks, which fixes the order of that list.
            Dim parameterPayloadDataByteArray As Byte() = buildParameterPayloadData()

            Dim extDtaEntryRawBinaryBlock As Byte() = buildExtDtaEntryRawBinaryBlock()

            ' CUShort throws OverflowException for a base length above 65535, and First throws
            ' when no firmware is present; either makes build return False. Example: header 42,
            ' metadata 18 and base payload 100 give 160.
            iPointerToExtendedParameterBlock = mftByteArrayTMP.Length() + metaDataByteArray.Length() + CUShort(dictGroupLengths.First.Value)
            iPointerToNonParsablePartOfExtendedParameterBlock = mftByteArrayTMP.Length() + metaDataByteArray.Length() + parameterPayloadDataByteArray.Length()

            ' build free space data
            Dim iTmpFreeSpaceOffset As Integer = mftByteArrayTMP.Length() + metaDataByteArray.Length() + parameterPayloadDataByteArray.Length() + extDtaEntryRawBinaryBlock.Length()
            iPointerToFreeSpaceDataStart = iTmpFreeSpaceOffset

            lstbyteBlocks.Add(mftByteArrayTMP)
            lstbyteBlocks.Add(metaDataByteArray)
            lstbyteBlocks.Add(parameterPayloadDataByteArray)

            lstbyteBlocks.Add(extDtaEntryRawBinaryBlock)
            ' Pads so the CRC starts at an even offset: free space at 201 gives 1 zero byte, at
            ' 200 an empty array, because New Byte(-1) {} has no elements.
            Dim optionalPaddingTo2ByteToCalculateOverallCRC As Integer = getAlignedOffsetForByte(iTmpFreeSpaceOffset, 2) - iTmpFreeSpaceOffset
            lstbyteBlocks.Add(New Byte(CInt(IIf(optionalPaddingTo2ByteToCalculateOverallCRC > 0, optionalPaddingTo2ByteToCalculateOverallCRC, 0)) - 1) {})

            iEpromImageSize = 0 'es muss 0 gesetzt sein damit man den Byte Enumerable Elements hinzurechnen kann
            lstbyteBlocks.ForEach(Sub(b)
                                      iEpromImageSize += b.Length
                                  End Sub)
            iEpromImageSize += 2 'the final crc
            ' Example: blocks totalling 202 bytes give a 204-byte image with the CRC at 202.
            iPointerToOverAllCRC = iEpromImageSize - 2

            'last recompute mft because now iEpromImageSize is known and the MFT is fix and can be recomputed
            mftByteArrayTMP = buildMFT(dictGroupLengths, metaDataByteArray.Length)
            ' The second header has the same entry count and so the same length, which keeps every
            ' offset computed from the first one valid; only its content changes.
            lstbyteBlocks.RemoveAt(0)
            lstbyteBlocks.Insert(0, mftByteArrayTMP)

            ' Covers every block built so far, i.e. all bytes before iPointerToOverAllCRC, the
            ' same range checkOverallCRC recomputes when parsing.
            OverallCRC = calcCRC(lstbyteBlocks)

            lstbyteBlocks.Add(getLastTwoBytesFromInt(OverallCRC))

            EEPROMImage = convertListOfByteArraysToSingleByteArray(lstbyteBlocks)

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
    ''' Writes the header fields in the order and widths parseMFTElements reads them, then one
    ''' 6-byte entry for each firmware after the first and one for each interlock extended block of
    ''' the collection, and closes with a CRC over everything before it. It also sets
    ''' CountExtDtaEntries, iPointerToMFTCRC, iPointerToMetadataStart, iPointerToPayloadDataStart,
    ''' LengthOfPayloadDataBase and MFTCRC.
    ''' </summary>
    Private Function buildMFT(ByVal dictGroupLengths As Dictionary(Of clsFirmware, Integer), ByVal iMetadataSize As Integer) As Byte()
        Dim lstByteBlocks As New List(Of Byte())

        ' Magicnumber
        lstByteBlocks.Add(convertInteger2ByteArray(MagicNumber, C_MAGICNUMBER_BYTES))
        'Pointer to eprom image end
        lstByteBlocks.Add(convertInteger2ByteArray(iPointerToOverAllCRC, C_POINTER_BYTES))
        'Password
        lstByteBlocks.Add(convertInteger2ByteArray(Password, C_PASSWORD_BYTES))
        'Customerid branding
        lstByteBlocks.Add(convertInteger2ByteArray(Branding, C_CUSTOMERID_BRANDING_BYTES))
        'Config Revision Version Base
        lstByteBlocks.Add(convertInteger2ByteArray(Firmware.FWInterlockBase.ConfigRevisionVersion.Major, C_CONFIG_MAJOR_VERSION_BYTES))
        lstByteBlocks.Add(convertInteger2ByteArray(Firmware.FWInterlockBase.ConfigRevisionVersion.Minor, C_CONFIG_MINOR_VERSION_BYTES))
        lstByteBlocks.Add(convertInteger2ByteArray(Firmware.FWInterlockBase.ConfigRevisionVersion.Build, C_CONFIG_BUILD_VERSION_BYTES))
        'Config build 
        lstByteBlocks.Add(convertInteger2ByteArray(ConfigBuild, C_CONFIG_BUILD_BYTES))

        ' The first firmware is covered by the fixed payload-length field, so it needs no table
        ' entry.
        Dim iCountExtDtaEntry4PG As Integer = dictGroupLengths.Count - 1
        Dim iCountExtDtaEntry4EXTDTA As Integer = 0
        If ParameterSetCollection.HasFWInterlockExtendedParameterBlock Then
            iCountExtDtaEntry4EXTDTA = ParameterSetCollection.FWInterlockExtendedParameterBlockList.Count
        End If

        CountExtDtaEntries = iCountExtDtaEntry4PG + iCountExtDtaEntry4EXTDTA
        ' Example: 3 firmwares and 1 collection block give 3 entries, a 42-byte header with its
        ' CRC at 40, metadata from 42 and the payload right after the metadata.
        Dim mftSize As Integer = C_MFT_FIXED_PARTS_LENGTH + iCountExtDtaEntry4PG * C_EXTDTAENTRY_LENGTH + iCountExtDtaEntry4EXTDTA * C_EXTDTAENTRY_LENGTH
        iPointerToMFTCRC = mftSize - 2
        iPointerToMetadataStart = mftSize
        iPointerToPayloadDataStart = mftSize + iMetadataSize

        'Pointer to payloaddata start
        lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(iPointerToPayloadDataStart, 4))

        Dim i As Integer = 0
        For Each kvp As KeyValuePair(Of clsFirmware, Integer) In dictGroupLengths
            ' The first pair writes the payload length, the unused byte and the entry count,
            ' completing the 22 fixed bytes; later pairs write table entries. With no pair at all
            ' these fields are not written.
            If i = 0 Then
                'Length of payload data
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(kvp.Value, 2))
                'Unused
                lstByteBlocks.Add(System.Linq.Enumerable.ToArray(System.Linq.Enumerable.Repeat(Of Byte)(0, 1)))

                LengthOfPayloadDataBase = kvp.Value

                'Count of extended Parameter Block Table Entries
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(CountExtDtaEntries, 1))
            Else
                'ARBITRARY data -> Config Revision Version
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(kvp.Key.ConfigRevisionVersion.Major, 1))
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(kvp.Key.ConfigRevisionVersion.Minor, 1))
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(kvp.Key.ConfigRevisionVersion.Build, 1))
                'ARBITRARY data -> Config Build
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(kvp.Key.ActualBuildNr, 1))
                'ARBITRARY data -> Parameter Block Length
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(kvp.Value, 2))
            End If

            i += 1
        Next
        If ParameterSetCollection.HasFWInterlockExtendedParameterBlock Then
            For Each exDtaEntry As clsExtendedParameterBlock In ParameterSetCollection.FWInterlockExtendedParameterBlockList
                'ARBITRARY data -> Config Revision Version
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(exDtaEntry.ConfigRevisionVersion.Major, 1))
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(exDtaEntry.ConfigRevisionVersion.Minor, 1))
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(exDtaEntry.ConfigRevisionVersion.Build, 1))
                'ARBITRARY data -> Config Build
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(exDtaEntry.BuildNr, 1))
                'ARBITRARY data -> Parameter Block Length
                lstByteBlocks.Add(clsConvert.convertInteger2ByteArray(exDtaEntry.RawDataLength, 2))
            Next
        End If
        ' Computed over the header without its CRC, the same range checkMftCRC covers.
        MFTCRC = calcCRC(lstByteBlocks)
        lstByteBlocks.Add(getLastTwoBytesFromInt(MFTCRC))

        Return clsConvert.convertListOfByteArraysToSingleByteArray(lstByteBlocks)
    End Function

    ''' <summary>
    ''' Converts the current firmware's metadata list to bytes; its length decides where the payload
    ''' starts.
    ''' </summary>
    Private Function buildMetadata() As Byte()
        Return clsMetadataElement.getByteArrayFromMetadataArrayList(Firmware.MetadataFWInterlock.MetadataList)
    End Function

    ''' <summary>
    ''' initPayLoad must fill the payload maps before getPayloadElements serialises them.
    ''' </summary>
    Private Function buildParameterPayloadData() As Byte()
        initPayLoad()
        Return getPayloadElements()
    End Function

    ''' <summary>
    ''' Rebuilds both payload maps from FWParameterGroupListsGlobal(False). Each firmware's payloads
    ''' draw on set 0 of that firmware's first collection; non-local groups go into slPayload under
    ''' their firmware and Order, local groups into slPayloadLCL under Order alone. A repeated Order
    ''' merges that set's data element into the existing payload. Every payload object is built with
    ''' the class's Firmware and HardwareInfo.
    ''' </summary>
    Private Sub initPayLoad()

        Dim oPayload As clsPayload = Nothing

        slPayload = New Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload))
        slPayloadLCL = New SortedList(Of Integer, clsPayload)

        Dim oParameterSet As clsParameterSet = Nothing
        For Each kvp As KeyValuePair(Of clsFirmware, List(Of clsFWParametergroup)) In Firmware.FWParameterGroupListsGlobal(False)
            Dim oFW As clsFirmware = kvp.Key
            oParameterSet = oFW.ParameterSetCollectionList(0).ParameterSetList(0)
            'with fw interlocking following process should be unchanged
            For Each FwParamGroup As clsFWParametergroup In kvp.Value
                If Not FwParamGroup.IsLocalGroup Then
                    oPayload = New clsPayload(Firmware, oParameterSet, FwParamGroup, HardwareInfo)

                    If slPayload.ContainsKey(oFW) AndAlso slPayload(oFW).ContainsKey(FwParamGroup.Order) Then
                        slPayload(oFW)(FwParamGroup.Order).addDataElement(oParameterSet.ID, oPayload.getDataElement(oParameterSet.ID))
                    Else
                        If Not slPayload.ContainsKey(oFW) Then
                            slPayload.Add(oFW, New SortedList(Of Integer, clsPayload))
                        End If

                        slPayload(oFW).Add(FwParamGroup.Order, oPayload)
                    End If
                    oPayload.GroupNumber = FwParamGroup.Order

                Else
                    oPayload = New clsPayload(Firmware, oParameterSet, FwParamGroup, HardwareInfo)
                    If slPayloadLCL.ContainsKey(FwParamGroup.Order) Then
                        slPayloadLCL(FwParamGroup.Order).addDataElement(oParameterSet.ID, oPayload.getDataElement(oParameterSet.ID))
                    Else
                        slPayloadLCL.Add(FwParamGroup.Order, oPayload)
                    End If
                    oPayload.GroupNumber = FwParamGroup.Order
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Concatenates payload bytes firmware by firmware, groups in ascending Order, so each
    ''' firmware's payload forms one contiguous run in the image. For each firmware it also records
    ''' a clsExtendedParameterBlock holding that run, so ExtendedParameterBlockList must exist and
    ''' slPayload must be filled before the call, as build arranges.
    ''' </summary>
    Public Function getPayloadElements() As Byte()
        Dim lstByteBlocks As New List(Of Byte())
        For Each kvp As KeyValuePair(Of clsFirmware, SortedList(Of Integer, clsPayload)) In slPayload
            Dim lstByteBlocksPerFW As New List(Of Byte())
            For Each oPayload As clsPayload In kvp.Value.Values
                Dim btPayloadObject As Byte() = oPayload.getPayloadObjectAsByteArray
                lstByteBlocks.Add(btPayloadObject)
                lstByteBlocksPerFW.Add(btPayloadObject)
            Next
            'createExtDtaEntry
            'ConfigRevisionVersion
            Dim oExtendedParameterBlock As clsExtendedParameterBlock = createExtendedParameterBlock(kvp.Key, kvp.Key.ActiveParameterSetCollection, convertListOfByteArraysToSingleByteArray(lstByteBlocksPerFW))
            ExtendedParameterBlockList.Add(oExtendedParameterBlock)
        Next
        Return convertListOfByteArraysToSingleByteArray(lstByteBlocks)
    End Function

    ''' <summary>
    ''' The new block gets ID -1 and carries the firmware's ID and version, the collection's ID and
    ''' the raw bytes.
    ''' </summary>
    Private Function createExtendedParameterBlock(ByVal oFW As clsFirmware, ByVal oPSC As clsParameterSetCollection, ByVal oPayload As Byte()) As clsExtendedParameterBlock
        Return New clsExtendedParameterBlock() With {.ID = -1, .FK_FirmwareID = oFW.ID, .FK_F_ParameterSetcollectionID = oPSC.ID, .ConfigRevisionVersion = oFW.ConfigRevisionVersion, .RawData = oPayload}
    End Function

    ''' <summary>
    ''' Concatenates the raw data of the collection's interlock extended blocks in list order and
    ''' adds those blocks to ExtendedParameterBlockList; returns an empty array when there are none.
    ''' ForEach discards the lambda's return value.
    ''' </summary>
    Private Function buildExtDtaEntryRawBinaryBlock() As Byte()

        If Not ParameterSetCollection.HasFWInterlockExtendedParameterBlock Then
            Return New Byte() {}
        End If
        Dim lstByteBlocksExtDtaPayload As New List(Of Byte())
        ParameterSetCollection.FWInterlockExtendedParameterBlockList.ForEach(Function(oExtDtaEntry)
                                                                                 lstByteBlocksExtDtaPayload.Add(oExtDtaEntry.RawData)
                                                                                 Return lstByteBlocksExtDtaPayload
                                                                             End Function)
        ExtendedParameterBlockList.AddRange(ParameterSetCollection.FWInterlockExtendedParameterBlockList)
        Return convertListOfByteArraysToSingleByteArray(lstByteBlocksExtDtaPayload)

    End Function

    ''' <summary>
    ''' Sets FreeBytes to 0 and returns an empty array, whatever the argument.
    ''' </summary>
    Private Function buildFreeSpace(ByVal iRequiredMFTMetaPayloadDataLength As Integer) As Byte()
        FreeBytes = 0
        Dim bEmpty As Byte() = New Byte() {}
        Return bEmpty
    End Function

    ''' <summary>
    ''' CRC over the concatenation of all blocks in list order.
    ''' </summary>
    Private Function calcCRC(ByVal lstBytes As List(Of Byte())) As Integer
        Dim bData As Byte() = convertListOfByteArraysToSingleByteArray(lstBytes)
        Return calculateCRC16CCITT_0x29B1(bData, 0, bData.Length)
    End Function

    ''' <summary>
    ''' Keeps the first two bytes of BitConverter.GetBytes, which follows the host byte order; on a
    ''' little-endian host that is the low 16 bits, low byte first, so 0x1234 becomes 34 12.
    ''' </summary>
    Private Function getLastTwoBytesFromInt(ByVal lngNumber As Long) As Byte()
        Dim bNumber(C_OVERALLCRC_BYTES - 1) As Byte
        Dim bTMP As Byte() = BitConverter.GetBytes(lngNumber)
        bNumber(0) = bTMP(0)
        bNumber(1) = bTMP(1)
        Return bNumber
    End Function

    ''' <summary>
    ''' Copies the bytes from iStartAddress up to but not including iEndAddress, e.g. 24 and 30 give
    ''' 6 bytes; an empty or reversed range throws enByteDataBlocksError, and an end beyond the
    ''' array throws enEpromImageSizeError.
    ''' </summary>
    Private Shared Function getByteBlockFromByteArray(ByRef bDataArray As Byte(), ByVal iStartAddress As Integer, ByVal iEndAddress As Integer) As Byte()
        Dim iNumberOfBytes As Integer = iEndAddress - iStartAddress
        If iNumberOfBytes < 1 Then
            Throw New exGeneralException("Error: Endaddress is lower then Startaddress", enCommunicationErrors.enByteDataBlocksError)
        End If

        If bDataArray.Length < iEndAddress Then
            Throw New exGeneralException("Error: Eprom image sizes is smaller then Address", enCommunicationErrors.enEpromImageSizeError)
        End If

        Dim bByteBlock((iNumberOfBytes) - 1) As Byte

        If iNumberOfBytes < 1 Then
            Return Nothing
        Else


            If iEndAddress > bDataArray.Length Then
                Return Nothing
            End If

            For Z As Integer = 0 To iNumberOfBytes - 1
                bByteBlock(Z) = bDataArray(iStartAddress + Z)
            Next

            Return bByteBlock
        End If

    End Function
#End Region 'Public

#End Region 'Methods

#Region "Fields"
    ''' <summary>
    ''' Creates parameter sets and maps their details to firmware; supplied by the constructor.
    ''' </summary>
    Private oController As IPSCreator

    Private uMagicNumber As UInt16 = 0
    ''' <summary>
    ''' Offset of the 2-byte overall CRC, i.e. image length minus 2.
    ''' </summary>
    Private iPointerToOverAllCRC As Integer = 0
    Private uPassword As UInt16 = 0
    Private uCustomerIDBranding As UInt16 = 0

    Private oConfigRevisionVersionBase As System.Version = New System.Version(0, 0, 0)
    Private bConfigBuild As Byte = 0
    Private iCountPstEntries As Integer = 0

    Private uLengthOfPayloadDataBase As UInt16

    Private iCountExtDtaEntries As Integer = 0
    Private iMFTCRC As Integer = 0
    ''' <summary>
    ''' Set by parseMFTElements or buildMFT; in both the header CRC sits 2 bytes before this offset.
    ''' </summary>
    Private iPointerToMetadataStart As Integer = 0
    Private iPointerToMFTCRC As Integer = 0
    Private iNumberOfParamGroups As Integer = 0

    ''' <summary>
    ''' Metadata parsed from the image, later handed to the endpoint firmware.
    ''' </summary>
    Private lstMetaDataForPSC As New List(Of clsMetadataElement)
    Private iPointerToPayloadDataStart As Integer = 0

    ''' <summary>
    ''' Payloads per firmware keyed by group Order; the sorted key sets the order in which blocks
    ''' are written and read.
    ''' </summary>
    Private slPayload As New Dictionary(Of clsFirmware, SortedList(Of Integer, clsPayload))
    ''' <summary>
    ''' Payloads of local groups, keyed by group Order alone.
    ''' </summary>
    Private slPayloadLCL As New SortedList(Of Integer, clsPayload)

    ''' <summary>
    ''' Start of the extended blocks, of the part newer than the current firmware, and below of free
    ''' space; set by both parse and build.
    ''' </summary>
    Private iPointerToExtendedParameterBlock As Integer = 0
    Private iPointerToNonParsablePartOfExtendedParameterBlock As Integer = 0
    Private lstExtendedParameterBlock As List(Of clsExtendedParameterBlock)

    Private iPointerToFreeSpaceDataStart As Integer = 0
    Private iOverallCRC As Integer = 0

    Private oFirmware As clsFirmware = Nothing

    Private oHardwareInfo As clsHardwareInfo

    Private oParamSetCollection As clsParameterSetCollection
    Private bEpromImage As Byte() = Nothing

    ''' <summary>
    ''' Image length including the overall CRC.
    ''' </summary>
    Private iEpromImageSize As Integer = 0
    Private iFreeBytes As Integer = 0

    ''' <summary>
    ''' Groups per firmware sorted by Order; enumerating it drives the layout pass in
    ''' initPayloadData.
    ''' </summary>
    Private slFwParametergroup As New Dictionary(Of clsFirmware, SortedList(Of Integer, clsFWParametergroup))
    ''' <summary>
    ''' Group helpers per firmware keyed by group ID, giving each group's length, bit count and
    ''' maximum alignment.
    ''' </summary>
    Private dicGroupHelper As New Dictionary(Of clsFirmware, Dictionary(Of Integer, clsGroupHelper))
    ''' <summary>
    ''' Parameter helpers per firmware keyed by parameter ID, used by getParameterValue.
    ''' </summary>
    Private dicFwParamHelper As New Dictionary(Of clsFirmware, Dictionary(Of Integer, clsFwParamHelper))
#End Region 'Fields

End Class
End Namespace
