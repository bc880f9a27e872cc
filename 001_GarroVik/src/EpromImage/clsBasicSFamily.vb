' Reads and writes the EEPROM image of a controlbox family. The image has a fixed header, a table
' of parameter-set rows, one payload start address per parameter group, a table CRC, per-set
' definitions with optional metadata, payload records and a closing overall CRC. parse reads the
' header fields, then init walks the image in a fixed order using the shared cursor iOffsetBytes,
' so each step starts where the previous one stopped. It ends by creating parameter sets through
' the IPSCreator controller. The LCL path instead lays out payload objects built from existing
' parameter sets, and build hands layout and output to a clsBasicSMft object.
Option Strict Off
Option Explicit On

Imports Garrovik.Datacontainer
Imports Garrovik.Communication
Imports Garrovik.CommHigh
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities
Imports Garrovik.Logging
Imports Garrovik.ObjectData
Imports Garrovik.SRG
Imports Garrovik.Displaydata.clsCenterDisplay
Imports Garrovik.FlashTool
Imports Garrovik.Tools.Logging


Namespace EpromImage
    Public Class clsBasicSFamily
        Inherits Garrovik.EpromImage.clsControlboxImage


#Region "Eprom Layout constants"

        ''' <summary>
        ''' Two bytes for the magic number at offset 0. The header constants magic, overall CRC
        ''' pointer, password, branding, config build and entry count add up to 2+2+2+2+1+1 = 10,
        ''' which is where initMftRowEntries starts reading rows.
        ''' </summary>
        Friend Const C_MAGICNUMBER_BYTES As Integer = 2
        ''' <summary>
        ''' 2 bytes for OverallCRC 
        ''' </summary>
        Friend Const C_OVERALLCRC_BYTES As Integer = 2
        ''' <summary>
        ''' 2 bytes for password
        ''' </summary>
        Friend Const C_PASSWORD_BYTES As Integer = 2
        ''' <summary>
        ''' 2 bytes for CustomerID(branding)
        ''' </summary>
        Friend Const C_CUSTOMERID_BRANDING_BYTES As Integer = 2
        ''' <summary>
        ''' 1 byte for ConfigBuild
        ''' </summary>
        Friend Const C_CONFIG_BUILD_BYTES As Integer = 1
        ''' <summary>
        ''' 1 bytes for numberof handsets
        ''' </summary>
        Friend Const C_PSTENTRIES_BYTES As Integer = 1
        ''' <summary>
        ''' 1 bytes for Handsetnumber 
        ''' </summary>
        Friend Const C_HANDSETNUMBER_BYTES As Integer = 1
        ''' <summary>
        ''' 1 byte for User stick mask
        ''' </summary>
        Friend Const C_USERSTICK_BYTES As Integer = 1
        ''' <summary>
        ''' 1 byte declaring the Parameterset Group Number
        ''' </summary>
        Friend Const C_PSGN_BYTES As Integer = 1
        ''' <summary>
        ''' 2 bytes for ParameterSetDefintionStartpointer
        ''' </summary>
        Friend Const C_POINTER_TO_PARAMETERSET_BYTES As Integer = 2
        ''' <summary>
        ''' 2 bytes for PayloadStartAddress
        ''' </summary>
        Friend Const C_POINTER_TO_PAYLOAD_BYTES As Integer = 2
        ''' <summary>
        ''' 2 bytes for Mftcrc
        ''' </summary>
        Friend Const C_MFTCRC_BYTES As Integer = 2
        ''' <summary>
        ''' 1byte used for an array of values, for example maximum number of Action profiles
        ''' </summary>
        Friend Const C_ARRAY_BYTES As Integer = 1


#End Region

        ''' <summary>
        ''' Creates parameter sets and their firmware mappings during initParameterSets.
        ''' </summary>
        Private oController As ObjectData.IPSCreator
        Private oFirmware As ObjectData.clsFirmware = Nothing
        Private oHardwareInfo As Communication.Base.DataTypes.HardwareInfo
        ''' <summary>
        ''' Set by parse and build; it receives the parsed parameter sets and supplies branding and
        ''' build number when building.
        ''' </summary>
        Private oParamSc As clsParameterSetCollection
        Private lstMetaDataForPSC As New List(Of clsMetadataElement)

        ''' <summary>
        ''' Keyed by group Order, so iterating Values always visits groups in ascending Order.
        ''' initPayloadIndex, initPayloadData and initPayloadIndex_LCL depend on this order to pair
        ''' groups with image positions.
        ''' </summary>
        Private slFwParametergroup As New SortedList(Of Integer, clsFWParametergroup)
        'key = FWParametergroup ID
        Private dicGroupHelper As New Dictionary(Of Integer, clsGroupHelper)
        'key=FWParameter ID
        Private dicFwParamHelper As New Dictionary(Of Integer, clsFwParamHelper)

        'Raw Data
        Private bEpromImage As Byte() = Nothing
        ''' <summary>
        ''' Set from the overall CRC pointer plus the two CRC bytes when parsing, or from the
        ''' firmware size when building.
        ''' </summary>
        Private iEpromImageSize As Integer = 0

        'Pointers/positions etc.
        Private iOffsetBytes As Integer = 0
        ''' <summary>
        ''' Position of the two MFT CRC bytes. It is recorded by initMftCrc and used both as the
        ''' bound of the MFT CRC calculation and to find the start of the collection metadata.
        ''' </summary>
        Private iPointerToMftCRC As Integer = 0

        'Post mapped EPROM data
        Private iMagicNumber As Integer = 0
        Private iPointerToOverAllCRC As Integer = 0
        Private iPassword As Integer = 0
        Private iCustomerIDBranding As Integer = 0
        Private iConfigBuild As Integer = 0
        Private iCountPstEntries As Integer = 0
        Private iPSGN As Integer = 0
        Private iNumberOfParamGroups As Integer = 0
        Private iMftCrc As Integer = 0
        Private iOverallCrc As Integer = 0
        ''' <summary>
        ''' One entry per parameter-set row read from the image, in image order. The definition
        ''' metadata step relies on this order to find where each definition's metadata ends.
        ''' </summary>
        Private lstMftRowElements As New List(Of clsBasicSMftRowElement)

        ''' <summary>
        ''' Payload objects by group Order. In the global path the start address of each object is
        ''' read from the image; in the LCL path it is assigned while laying out the groups.
        ''' </summary>
        Private slPayloadObjects As New SortedList(Of Integer, clsPayload)
        ''' <summary>
        ''' LCL payload objects by group Order. Each is built from the first parameter set passed to
        ''' initPayLoadLCL, and later sets only add data elements to it.
        ''' </summary>
        Private slPayloadObjectsLCL As New SortedList(Of Integer, clsPayload)

        ''' <summary>
        ''' Indexed by group position in ascending Order. Each entry holds the highest payload
        ''' record index that any parameter-set definition refers to for that group, so the group
        ''' has that value plus one records.
        ''' </summary>
        Private btPayloadDataArray As Byte()
        ''' <summary>
        ''' Bit length of each group by the same position as btPayloadDataArray. It is filled by
        ''' initPayloadData.
        ''' </summary>
        Private iPayloadDataArraySize As Integer()

        ''' <summary>
        ''' Created by initMft and needed by buildMft and getFWGroupLengths.
        ''' </summary>
        Private oMft As clsBasicSMft


        Public Sub New(ByVal oController As ObjectData.IPSCreator, ByVal oFW As ObjectData.clsFirmware)
            Me.oController = oController
            oFirmware = oFW
            ' HardwareInfo is built here from the firmware just assigned, so it exists before any
            ' parse or build call reads alignment or endian settings.
            initHardwareInfo(Me.Firmware)
        End Sub

        Public ReadOnly Property HardwareInfo() As Communication.Base.DataTypes.HardwareInfo
            Get
                Return oHardwareInfo
            End Get
        End Property

        Public Overrides ReadOnly Property MagicNumber() As Integer
            Get
                Return iMagicNumber
            End Get
        End Property

        Public Overrides ReadOnly Property Password() As Integer
            Get
                Return iPassword
            End Get
        End Property

        Public Overrides ReadOnly Property Branding() As Integer
            Get
                Return iCustomerIDBranding
            End Get
        End Property

        Public ReadOnly Property ConfigBuild() As Integer
            Get
                Return iConfigBuild
            End Get
        End Property

        Public Overrides ReadOnly Property CountPstEntries() As Integer
            Get
                Return iCountPstEntries
            End Get
        End Property

        Public ReadOnly Property Firmware() As ObjectData.clsFirmware
            Get
                Return oFirmware
            End Get
        End Property

        Public Overrides ReadOnly Property ParameterSetCollection() As ObjectData.clsParameterSetCollection
            Get
                Return oParamSc
            End Get
        End Property

        Default Public Overrides ReadOnly Property ParameterSet(ByVal iParameterSet As Integer) As ObjectData.clsParameterSet
            Get
                ' Looks up the set by its position in ParameterSetList, not by a set ID.
                Return Me.ParameterSetCollection.ParameterSetList.Item(iParameterSet)
            End Get
        End Property

        ''' <summary>
        ''' Used for identifying RC Offsets etc.
        ''' </summary>
        Protected Overrides Sub initHardwareInfo(ByVal oFW As ObjectData.clsFirmware)
            ' A fresh object, so later changes to the firmware are not seen here.
            oHardwareInfo = New Communication.Base.DataTypes.HardwareInfo()
            With oFW
                oHardwareInfo.UseAlignment = .Alignment
                oHardwareInfo.AlignmentLimit = .AlignmentLimit
                oHardwareInfo.Endian = .EndianEn
                oHardwareInfo.MaxEpromImageSize = .EpromImageSize
            End With
        End Sub

        Protected Function initOffsets() As enCommunicationErrors
            ' A value of zero means success and is what callers compare against.
            initOffsets = CType(0, enCommunicationErrors)
            Try
                ' Registers global groups first, then LCL groups, in the same collections. A
                ' duplicate group ID across both lists raises exGeneralException, which becomes
                ' the returned code.
                initFwGroupHelper(Me.Firmware.FWParameterGroupListGlobal(True))
                initFwGroupHelper(Me.Firmware.FWParameterGroupListLCL)
            Catch exCom As exGeneralException
                initOffsets = exCom.getCommunicationError
            Catch exAll As Exception
                ' Any other exception is reduced to a single generic parse error code.
                initOffsets = enCommunicationErrors.eImagePArseUnhandledException
            End Try
        End Function

        Public Overrides Function parse(ByVal oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, ByVal bImageData() As Byte, ByVal oParamSetCollection As ObjectData.clsParameterSetCollection) As enCommunicationErrors

            ' Starts at zero (no error); only a magic number mismatch returns early with a
            ' different code.
            parse = CType(0, enCommunicationErrors)
            bEpromImage = bImageData
            oParamSc = oParamSetCollection
            'Check
            Select Case oImageType
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL
                    'check if magic Number matches
                    iMagicNumber = getMagicNumber()

                    ' The first two image bytes must equal the firmware's magic number before any
                    ' other header field is trusted.
                    If iMagicNumber = Me.Firmware.Magicnumber Then


                        'Post Mapped Serial EEPROM Items
                        iPointerToOverAllCRC = getPointerToOverallCrc()
                        ' The overall CRC occupies the last two bytes, so the image length is its
                        ' pointer plus 2. For example, a pointer of 2046 gives 2048 bytes.
                        iEpromImageSize = iPointerToOverAllCRC + 2
                        iPassword = getPassword()
                        iCustomerIDBranding = getBrandingCustomerID()
                        iConfigBuild = getConfigBuildNr()
                        iCountPstEntries = getNumberOfPstEntries()
                        ' The group count is needed before init, because every MFT row definition
                        ' and both payload arrays are sized by it.
                        iNumberOfParamGroups = Me.Firmware.FWParameterGroupListGlobal(True).Count

                    Else
                        'Magic number does not match
                        Return enCommunicationErrors.eImageParseInvalidMagicNumber
                    End If
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.LCL
                    ' LCL data has no header, so only the group count is taken from the firmware.
                    iNumberOfParamGroups = Me.Firmware.FWParameterGroupListLCL.Count
                Case Else
                    ' This exception is not caught here and reaches the caller of parse.
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsBasicSFamily", "constructor")
            End Select

            If parse = 0 Then
                'read basic EEPROM values from byte array
                btPayloadDataArray = New Byte(iNumberOfParamGroups - 1) {}
                iPayloadDataArraySize = New Integer(iNumberOfParamGroups - 1) {}
                parse = init(oImageType)
            End If
        End Function


        ''' <summary>
        ''' Initiate this parser object. Load the Parse Templates for the image
        ''' Used for parsing or building an image. General initialization. 
        ''' </summary>
        Protected Function init(ByVal oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType) As enCommunicationErrors
            ' The order of the calls below matters: each reader continues from iOffsetBytes as
            ' left by the previous step.
            Dim iParseResult As enCommunicationErrors = CType(0, enCommunicationErrors)
            Select Case oImageType
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL
                    Try
                        'Pre Mapped Serial EEPROM Item
                        initFwGroupHelper(Me.Firmware.FWParameterGroupListGlobal(True))
                        ' Leaves iOffsetBytes just past the last row, where the payload start
                        ' address table begins.
                        initMftRowEntries()
                        initPayloadIndex()
                        ' Reads the MFT CRC right after the payload address table and records its
                        ' position for checkMftCrc and the collection metadata.
                        initMftCrc()
                        ' Must run before initPayloadData, because it computes how many records
                        ' each group has.
                        initParameterSetDefinition()
                        initPayloadData()
                        ' CRC checks run after all reads, so a failed check discards the work by
                        ' throwing rather than returning partial results.
                        checkMftCrc()
                        checkOverallCrc()
                        ' Needs the payload start addresses to bound the last definition's
                        ' metadata.
                        initParamSetDefinitionMetaData()
                        initParamSetCollectionMetaData()

                        initParameterSets()
                    Catch exCom As exGeneralException
                        ' Errors raised with a communication code keep that code; everything else
                        ' becomes the generic global parse error.
                        iParseResult = exCom.getCommunicationError
                    Catch exAll As Exception
                        iParseResult = enCommunicationErrors.eImagePArseUnhandledException
                    End Try
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.LCL
                    Try
                        initFwGroupHelper(Me.Firmware.FWParameterGroupListLCL)

                        'As for all Controlboxes there is only one PST entry
                        'build the payload objects once, and copy the same object
                        'for all remaining PS.
                        'From create PS we get the index for the PS datacontainer

                        For Each oParameterSet As ObjectData.clsParameterSet In Me.ParameterSetCollection.ParameterSetList
                            'Saving Payload objects for every Parameter Set
                            initPayLoadLCL(Me.Firmware, oParameterSet, oHardwareInfo)
                            ' Only the first parameter set is used to build payload objects; the
                            ' loop exits after one pass.
                            Exit For
                        Next

                        For Each oParameterSet As Garrovik.ObjectData.clsParameterSet In Me.ParameterSetCollection.ParameterSetList
                            ' Every set is passed, so each set's data element is linked into the
                            ' payload object of each group.
                            initPayloadIndex_LCL(oParameterSet)
                        Next
                        initPayloadData()

                        For Each oParameterSet As Garrovik.ObjectData.clsParameterSet In Me.ParameterSetCollection.ParameterSetList
                            ' True is passed for the LCL path, while the global path calls reinit
                            ' with False.
                            oParameterSet.reinit(True, Me, Me.Firmware)
                        Next

                    Catch exCom As exGeneralException
                        iParseResult = exCom.getCommunicationError
                    Catch exAll As Exception
                        ' Unexpected failures here get an LCL-specific code, which keeps them
                        ' apart from global parse failures.
                        iParseResult = enCommunicationErrors.eImageParseUnhandledExceptionLCL
                    End Try
                Case Else
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsBasicSFamilie", "init")
            End Select
            Return iParseResult
        End Function

        ''' <summary>
        ''' Each group is registered under its Order in slFwParametergroup and under its ID in
        ''' dicGroupHelper. The parameter helpers of its group helper are then merged into
        ''' dicFwParamHelper by parameter ID.
        ''' </summary>
        Private Sub initFwGroupHelper(ByVal lstFWParameterGroups As List(Of clsFWParametergroup))
            For Each oFWParameterGroup As clsFWParametergroup In lstFWParameterGroups
                ' SortedList.Add throws ArgumentException on a repeated Order. Inside init this
                ' surfaces as the generic unhandled parse error code.
                slFwParametergroup.Add(oFWParameterGroup.Order, oFWParameterGroup)
                Dim oNewGrouphelper As New clsGroupHelper(oFWParameterGroup, Me.Firmware, HardwareInfo)

                If Not Me.dicGroupHelper.ContainsKey(oFWParameterGroup.ID) Then
                    dicGroupHelper.Add(oFWParameterGroup.ID, oNewGrouphelper)
                Else
                    ' A repeated group ID stops registration with the wrong-order error code,
                    ' leaving groups added so far in place.
                    Throw New exGeneralException("Order of parametergroups is not unique", enCommunicationErrors.eFwParametergroupWrongOrder)
                End If

                For Each iCluid As Integer In oNewGrouphelper.FwParamHelper.Keys
                    ' Dictionary.Add throws if a parameter ID already came from another group.
                    dicFwParamHelper.Add(iCluid, oNewGrouphelper.FwParamHelper.Item(iCluid))
                Next
            Next
        End Sub

        ''' <summary>
        ''' Lays out LCL groups back to back from offset 0 in ascending Order, using only the first
        ''' set that reaches a group. For example, groups of lengths 4, 6 and 3 get start addresses
        ''' 0, 4 and 10.
        ''' </summary>
        Private Sub initPayloadIndex_LCL(ByVal oParameterSet As Garrovik.ObjectData.clsParameterSet)
            Dim oPayloadObject As clsPayload
            ' The offset is reset per call, but it only advances for groups not yet placed, so
            ' only the first call moves it.
            iOffsetBytes = 0

            For Each oGroup As Garrovik.ObjectData.clsFWParametergroup In slFwParametergroup.Values
                oPayloadObject = slPayloadObjectsLCL.Item(oGroup.Order)
                'for the index in the second loop.
                If Not slPayloadObjects.ContainsKey(oGroup.Order) Then oPayloadObject.StartAddress = iOffsetBytes
                If slPayloadObjects.ContainsKey(oGroup.Order) Then
                    slPayloadObjectsLCL.Item(oGroup.Order).addDataElement(oParameterSet.ID, oPayloadObject.getDataElement(oParameterSet.ID))
                Else
                    'only create payload object for the first datarecord, even if there are more datarecords.
                    'the data will be copied in the payloadclass
                    'all other data in the datarecords will just be added as an dataelement to the payload object
                    slPayloadObjects.Add(oGroup.Order, oPayloadObject)

                    ' Advances by this group's length so the next group starts right after it.
                    iOffsetBytes += oPayloadObject.Length
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds one payload object per LCL group from the given set. If a group's Order already
        ''' has an object, only the set's data element is added to it.
        ''' </summary>
        Private Sub initPayLoadLCL(ByVal oFirmware As Garrovik.ObjectData.clsFirmware, ByVal oParameterSet As Garrovik.ObjectData.clsParameterSet, ByVal oHwInfo As Communication.Base.DataTypes.HardwareInfo)
            Dim oPayloadObject As clsPayload = Nothing

            For Each oFwParamGroup As Garrovik.ObjectData.clsFWParametergroup In oFirmware.FWParameterGroupListLCL
                ' A new object is created even when an object for this Order exists, because its
                ' data element is what gets added.
                oPayloadObject = New clsPayload(oFirmware, oParameterSet, oFwParamGroup, oHwInfo)
                If slPayloadObjectsLCL.ContainsKey(oFwParamGroup.Order) Then
                    'Paraemterset numbers can be same with different sticknumber/userstickmask
                    'payload object initiated for first occurence is copied for all remaining subsquent parameters with same parameter group number, but different stick numbers/ user stick masks
                    slPayloadObjectsLCL.Item(oFwParamGroup.Order).addDataElement(oParameterSet.ID, oPayloadObject.getDataElement(oParameterSet.ID))
                Else
                    'Paraemterset numbers can be same with different sticknumber/userstickmask
                    slPayloadObjectsLCL.Add(oFwParamGroup.Order, oPayloadObject)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reads as many rows as the header's entry count at offset 9.
        ''' </summary>
        Private Sub initMftRowEntries()
            'get number of used parameter sets
            Me.initMftRowEntries(Me.iCountPstEntries)
        End Sub

        ''' <summary>
        ''' Each row is read byte by byte from offset 10, just past the header. A row takes 5 bytes,
        ''' or 6 with alignment. For example, 3 rows with alignment span offsets 10 to 27 and leave
        ''' the cursor at 28.
        ''' </summary>
        Private Sub initMftRowEntries(ByVal iNumberOfPS As Integer)
            'Init Pointer
            iOffsetBytes = 10

            'row element instance 
            Dim oMftRowElement As clsBasicSMftRowElement

            ' Each row gets its own definition object sized by iNumberOfParamGroups, so parse must
            ' set that count before this runs.
            oMftRowElement = Nothing

            'loop through all mft rows
            For iRowCounter As Integer = 0 To iNumberOfPS - 1
                'set Mft row element paraemter values
                oMftRowElement = New clsBasicSMftRowElement(Me.oHardwareInfo, New clsBasicSParamSetDefinition(iNumberOfParamGroups))
                'Set handset number
                If clsConvert.checkByteLimits(bEpromImage, iOffsetBytes, 1) Then
                    oMftRowElement.HandsetNumber = clsConvert.convertByteArray2Int32(bEpromImage, iOffsetBytes, 1, False)
                Else
                    ' A byte beyond the image gives -1 instead of an exception; the same applies
                    ' to the next two fields.
                    oMftRowElement.HandsetNumber = -1
                End If
                iOffsetBytes += 1

                'Set user stick mask
                If clsConvert.checkByteLimits(bEpromImage, iOffsetBytes, 1) Then
                    oMftRowElement.UserStick = clsConvert.convertByteArray2Int32(bEpromImage, iOffsetBytes, 1, False)
                Else
                    oMftRowElement.UserStick = -1
                End If
                iOffsetBytes += 1

                'Set parameterset group number
                If clsConvert.checkByteLimits(bEpromImage, iOffsetBytes, 1) Then
                    oMftRowElement.ParameterSetGroupNumber = clsConvert.convertByteArray2Int32(bEpromImage, iOffsetBytes, 1, False)
                Else
                    oMftRowElement.ParameterSetGroupNumber = -1
                End If
                iOffsetBytes += 1

                'check if padding byte is needed order Align parameter sets
                'There will be a padding byte before the parameter definition pointer
                If oHardwareInfo.UseAlignment Then
                    ' With alignment on, one padding byte is skipped so the two-byte pointer
                    ' starts on an even offset (13 or 14 bytes after the row start).
                    iOffsetBytes += 1
                End If

                'Set pointer to parameter set definition
                If clsConvert.checkByteLimits(bEpromImage, iOffsetBytes, 2) Then
                    oMftRowElement.PointerToParamSetDefinition = clsConvert.convertByteArray2Int32(bEpromImage, iOffsetBytes, 2, False)
                    iOffsetBytes += 2
                Else
                    oMftRowElement.PointerToParamSetDefinition = -1
                    ' When the pointer bytes are missing, the cursor is set to -1 as well as the
                    ' pointer, and later reads continue from that position.
                    iOffsetBytes = -1
                End If

                'adding row to list of row elements
                lstMftRowElements.Add(oMftRowElement)

            Next
        End Sub

        ''' <summary>
        ''' Reads a two-byte start address for each group in ascending Order, continuing from where
        ''' the MFT rows ended. For example, 4 groups starting at offset 28 use offsets 28 to 35.
        ''' </summary>
        Private Sub initPayloadIndex()
            'Note: This is preMapped and fix sized.
            Dim oPayloadObject As clsPayload
            For Each oGroup As Garrovik.ObjectData.clsFWParametergroup In Me.slFwParametergroup.Values
                'Create the payload object
                oPayloadObject = New clsPayload()
                'Read in the payload starting address.
                If clsConvert.checkByteLimits(bEpromImage, iOffsetBytes, 2) Then
                    oPayloadObject.StartAddress = clsConvert.convertByteArray2Int32(bEpromImage, iOffsetBytes, 2, False)
                Else
                    ' An address that cannot be read becomes -1; the object is still added so
                    ' every group has an entry.
                    oPayloadObject.StartAddress = -1
                End If
                'Add it to the list.
                slPayloadObjects.Add(oGroup.Order, oPayloadObject)
                'increment the byte counter.
                iOffsetBytes += 2
                ' GroupNumber ties the payload object to its group Order for later lookups.
                oPayloadObject.GroupNumber = oGroup.Order
            Next
        End Sub

        ''' <summary>
        ''' A definition's metadata lies between the end of its group bytes and the start of the
        ''' next definition. For the last definition it ends one byte before the first payload. For
        ''' example, a start of 50 with 4 groups ends at 54; the next at 60 gives metadata bytes 54
        ''' to 59.
        ''' </summary>
        Private Sub initParamSetDefinitionMetaData()
            Dim oParamSetDef As clsBasicSParamSetDefinition = Nothing
            Dim iPsDefEndAddress As Integer = 0
            Dim iPDefEndAddress As Integer = 0
            Dim btMetadata As Byte()

            For iCounter As Integer = 0 To lstMftRowElements.Count - 1
                oParamSetDef = lstMftRowElements.Item(iCounter).ParameterSetDefinition

                ' A definition holds one byte per group, so its group bytes end at start plus the
                ' group count.
                iPsDefEndAddress = oParamSetDef.StartAddress + oParamSetDef.CountParameterGroups

                'Set endaddress of current parameterset definition
                If iCounter >= lstMftRowElements.Count - 1 Then
                    ' The first entry of the sorted list is the lowest-Order group, which is the
                    ' first payload.
                    iPDefEndAddress = slPayloadObjects.Values.Item(0).StartAddress - 1
                Else
                    iPDefEndAddress = lstMftRowElements.Item(iCounter + 1).ParameterSetDefinition.StartAddress
                End If
                oParamSetDef.EndAddress = iPDefEndAddress

                'initialize paramset defintion metadata
                If iPDefEndAddress <= iPsDefEndAddress Then Continue For

                btMetadata = getByteBlockFromByteArray(bEpromImage, iPsDefEndAddress, iPDefEndAddress)
                oParamSetDef.MetaData = parseMetdata(ObjectData.enParameterStructureType.MultiPS, ObjectData.enMetadataScope.PARAMETERSET, btMetadata)
            Next
        End Sub

        ''' <summary>
        ''' The collection metadata lies between the MFT CRC and the first parameter-set definition.
        ''' </summary>
        Private Sub initParamSetCollectionMetaData()
            Dim iPstEndAddress As Integer = 0
            Dim iPsdStartAddress As Integer = 0

            'MftCrc+2 bytes for overall crc
            iPstEndAddress = getPointerToMftCrc() + 2
            ' The upper bound is exclusive in getByteBlockFromByteArray, so with the first
            ' definition at 45 the bytes 38 to 43 are taken.
            iPsdStartAddress = lstMftRowElements.Item(0).ParameterSetDefinition.StartAddress - 1

            'Set MetaData for Parameterset Collection---------------
            If iPsdStartAddress >= iPstEndAddress Then
                Dim btMetadata As Byte() = getByteBlockFromByteArray(bEpromImage, iPstEndAddress, iPsdStartAddress)
                ' Stored here and assigned to the collection after all parameter sets are created.
                lstMetaDataForPSC = parseMetdata(ObjectData.enParameterStructureType.MultiPS, ObjectData.enMetadataScope.PARAMETERSETCOLLECTION, btMetadata)
            End If
        End Sub

        ''' <summary>
        ''' Returns a block of data with address between start and end address as byte array
        ''' </summary>
        ''' <param name="bDataArray">Data Byte Array</param>
        ''' <param name="iStartAddress">Start Address</param>
        ''' <param name="iEndAddress">End Address</param>
        ''' <returns>Byte block unless conditions are not met</returns>
        Private Shared Function getByteBlockFromByteArray(ByRef bDataArray As Byte(), ByVal iStartAddress As Integer, ByVal iEndAddress As Integer) As Byte()
            getByteBlockFromByteArray = Nothing
            ' The end address is exclusive: bytes from iStartAddress up to iEndAddress - 1 are
            ' copied. A start of 54 and an end of 60 yield 6 bytes.
            Dim iSize As Integer = iEndAddress - iStartAddress
            If iSize < 1 Then
                Throw New exGeneralException("Error: Endaddress is lower then Startaddress", enCommunicationErrors.eImageParseNoByteBlock)
            End If
            ' An end equal to the array length is accepted, because it is exclusive.
            If bDataArray.Length < iEndAddress Then
                Throw New exGeneralException("Error: Eprom image sizes is smaller then Address", enCommunicationErrors.eImageParseImageSizeTooSmall)
            End If
            Dim btTmp(iSize - 1) As Byte

            If iSize < 1 Then
                Return Nothing
            ElseIf iEndAddress > bDataArray.Length Then
                Return Nothing
            Else
                For iStep As Integer = 0 To iSize - 1
                    btTmp(iStep) = bDataArray(iStartAddress + iStep)
                Next
                Return btTmp
            End If
        End Function

        ''' <summary>
        ''' Reads two bytes at the cursor as the MFT CRC, using -1 if they are out of range. It
        ''' records their position and moves the cursor past them, whether or not the read
        ''' succeeded.
        ''' </summary>
        Private Sub initMftCrc()
            If clsConvert.checkByteLimits(bEpromImage, Me.iOffsetBytes, 2) Then
                iMftCrc = clsConvert.convertByteArray2Int32(bEpromImage, Me.iOffsetBytes, 2, False)
            Else
                iMftCrc = -1
            End If

            Me.iPointerToMftCRC = Me.iOffsetBytes
            Me.iOffsetBytes += 2
        End Sub

        ''' <summary>
        ''' For each row, reads one byte per group from the definition's start address. Each byte is
        ''' the record index that set uses in that group. The largest index seen per group is kept,
        ''' so with rows [0,2,1] and [1,0,1] the maxima become [1,2,1].
        ''' </summary>
        Private Sub initParameterSetDefinition()
            Dim iParameterSetDefinitionDataElement As Byte = 0
            For Each oMftRowElement As clsBasicSMftRowElement In lstMftRowElements
                iOffsetBytes = oMftRowElement.ParameterSetDefinition.StartAddress
                For ipc As Integer = 0 To iNumberOfParamGroups - 1
                    ' Indexed directly, so a start address beyond the image raises
                    ' IndexOutOfRangeException, which init reports as the generic error.
                    iParameterSetDefinitionDataElement = bEpromImage(iOffsetBytes)
                    If (btPayloadDataArray(ipc) < iParameterSetDefinitionDataElement) Then
                        btPayloadDataArray(ipc) = iParameterSetDefinitionDataElement
                    End If
                    ' The index is stored per set; the running maximum above only sizes the
                    ' payload.
                    oMftRowElement.ParameterSetDefinition.setPayloadArrayIndex(ipc, iParameterSetDefinitionDataElement)
                    iOffsetBytes += 1
                Next
            Next
        End Sub

        ''' <summary>
        ''' For each group in ascending Order, derives the record size from the helper's bit count
        ''' and reads the group's records from its start address. Positions in btPayloadDataArray
        ''' and iPayloadDataArraySize match this iteration order.
        ''' </summary>
        Private Sub initPayloadData()
            Dim oGroupHelper As clsGroupHelper = Nothing
            Dim iArraySize As Integer = 0
            Dim iPayloadSize As Integer = 0
            Dim oPayloadObject As clsPayload = Nothing
            Dim iOrderCounter As Integer = 0
            For Each oGroup As Garrovik.ObjectData.clsFWParametergroup In slFwParametergroup.Values
                oGroupHelper = dicGroupHelper.Item(oGroup.ID)
                oPayloadObject = slPayloadObjects.Item(oGroup.Order)

                'Get the needed values.
                iArraySize = oGroupHelper.GroupLengthBitCount
                'save all the array sizes.

                iPayloadDataArraySize(iOrderCounter) = iArraySize
                ' The bit count is rounded up to whole bytes. 24 bits give 3 bytes and 20 bits
                ' give 3.
                oPayloadObject.BlockSize = CType(Math.Ceiling(iArraySize / 8), Integer)
                ' Alignment is applied between consecutive records in initPayloadObject.
                oPayloadObject.MaxAlignment = oGroupHelper.MaxAlignment

                'Get the largest side
                iPayloadSize = btPayloadDataArray(iOrderCounter)

                ' The cursor ends up after the last group's final record, which is not used again
                ' in parse.
                iOffsetBytes = initPayloadObject(iPayloadSize, oPayloadObject)
                iOrderCounter += 1

            Next
        End Sub

        ''' <summary>
        ''' Reads records 0 through iPayloadArraySize inclusive, so a maximum index of 2 gives three
        ''' records. Each record is BlockSize bytes. After every record except the last, the next
        ''' start is passed through getAlignedOffset with MaxAlignment. The unaligned end of the
        ''' last record is returned.
        ''' </summary>
        Private Function initPayloadObject(ByVal iPayloadArraySize As Integer, ByVal oPayloadObject As clsPayload) As Integer
            Dim iEndAddress As Integer = 0
            Dim btParameterData As Byte() = New Byte(oPayloadObject.BlockSize - 1) {}

            Dim iRecordAddress As Integer = oPayloadObject.StartAddress
            For iRoundCounter As Integer = 0 To iPayloadArraySize
                btParameterData = New Byte(oPayloadObject.BlockSize - 1) {}
                ' Array.Copy throws ArgumentException if a record would run past the end of the
                ' image.
                System.Array.Copy(bEpromImage, iRecordAddress, btParameterData, 0, oPayloadObject.BlockSize)
                ' Records are keyed by index, matching the per-set indexes stored in each
                ' definition.
                oPayloadObject.addGroupData(iRoundCounter, btParameterData)
                iEndAddress = iRecordAddress + oPayloadObject.BlockSize


                'Align if needed.
                If iRoundCounter < iPayloadArraySize Then
                    iEndAddress = clsConvert.getAlignedOffset(iEndAddress, oPayloadObject.MaxAlignment)
                End If
                iRecordAddress = iEndAddress
            Next

            'get the next offset.
            Return iEndAddress
        End Function

        ''' <summary>
        ''' initialize every parameterset with its metadata and parameter values
        ''' </summary>
        Private Sub initParameterSets()
            Dim oNewParameterset As clsParameterSet = Nothing
            Dim iHandsetNr As Integer = 0
            ' Header values go onto the collection before any set is created.
            ParameterSetCollection.Branding = Me.Branding
            ParameterSetCollection.BuildNr = Me.ConfigBuild
            For Each oMftRowElement As clsBasicSMftRowElement In lstMftRowElements
                iHandsetNr = oMftRowElement.HandsetNumber
                'Update ParameterSet Collection
                oNewParameterset = oController.createParameterSet(ParameterSetCollection, iHandsetNr, ObjectData.IChangeLogInterface.enChangeLog.NotChanged)

                'Update the Parameterset
                oNewParameterset.PSGroupNumber = oMftRowElement.ParameterSetGroupNumber
                ' Rows whose definition had no metadata gap pass on whatever MetaData holds.
                oNewParameterset.Metadata.MetadataList = oMftRowElement.ParameterSetDefinition.MetaData
                oNewParameterset.UserStickMask = oMftRowElement.UserStick

                'now parameterset is complete
                ParameterSetCollection.addParameterSet(oNewParameterset)

                ' Runs after the set is in the collection, followed by reinit, which reads values
                ' through this object's getParameterValue.
                oController.buildPSDetailsOfPCFWMapping(Me.Firmware, oNewParameterset, True)

                oNewParameterset.reinit(False, Me, Me.Firmware)
            Next
            ParameterSetCollection.Metadata.MetadataList = lstMetaDataForPSC
        End Sub

        'Post Mapped Serial EEPROM Items
        Private Function getMagicNumber() As Integer
            ' Offset 0 holds the two-byte magic number; a too-short image gives -1, which cannot
            ' pass the firmware comparison in parse unless the firmware value is also -1.
            If clsConvert.checkByteLimits(bEpromImage, 0, 2) Then
                Return clsConvert.convertByteArray2Int32(bEpromImage, 0, 2, False)
            Else
                Return -1
            End If
        End Function

        ''' <summary>
        ''' Reads the pointer at offset 2 and also reads the overall CRC stored at that pointer into
        ''' iOverallCrc. Either value becomes -1 when its bytes are beyond the image.
        ''' </summary>
        Private Function getPointerToOverallCrc() As Integer
            Dim iOffset As Integer = 2

            If clsConvert.checkByteLimits(bEpromImage, iOffset, 2) Then
                iPointerToOverAllCRC = clsConvert.convertByteArray2Int32(bEpromImage, iOffset, 2, False)
            Else
                iPointerToOverAllCRC = -1
            End If

            If clsConvert.checkByteLimits(bEpromImage, iPointerToOverAllCRC, 2) Then
                iOverallCrc = clsConvert.convertByteArray2Int32(bEpromImage, iPointerToOverAllCRC, 2, False)
            Else
                iOverallCrc = -1
            End If

            Return iPointerToOverAllCRC
        End Function

        Private Function getPointerToMftCrc() As Integer
            Return Me.iPointerToMftCRC
        End Function

        Private Function getImageSize() As Integer
            ' Adds 2 for the CRC bytes and subtracts 1, so a pointer of 2046 gives 2047, the index
            ' of the last image byte.
            Dim iOffset As Integer = 2
            If clsConvert.checkByteLimits(bEpromImage, iOffset, 2) Then
                Return clsConvert.convertByteArray2Int32(bEpromImage, iOffset, 2, False) + 2 - 1
            Else
                Return -1
            End If
        End Function

        Private Function getPassword() As Integer
            Dim iOffset As Integer = 4
            If clsConvert.checkByteLimits(bEpromImage, iOffset, 2) Then
                Return clsConvert.convertByteArray2Int32(bEpromImage, iOffset, 2, False)
            Else
                Return -1
            End If
        End Function

        Private Function getBrandingCustomerID() As Integer
            Dim iOffset As Integer = 6
            If clsConvert.checkByteLimits(bEpromImage, iOffset, 2) Then
                Return clsConvert.convertByteArray2Int32(bEpromImage, iOffset, 2, False)
            Else
                Return -1
            End If
        End Function

        Private Function getConfigBuildNr() As Integer
            Dim iOffset As Integer = 8

            If clsConvert.checkByteLimits(bEpromImage, iOffset, 1) Then
                Return clsConvert.convertByteArray2Int32(bEpromImage, iOffset, 1, False)
            Else
                Return -1
            End If
        End Function

        Private Function getNumberOfPstEntries() As Integer
            Dim iOffset As Integer = 9
            If clsConvert.checkByteLimits(bEpromImage, iOffset, 1) Then
                Return clsConvert.convertByteArray2Int32(bEpromImage, iOffset, 1, False)
            Else
                Return -1
            End If
        End Function


        ''' <summary>
        ''' Finds the parameter's helper by ID, its group's payload by Order, and the record that
        ''' getGroupData returns for iParameterSet. The value is then extracted at the offset
        ''' computed from the array indexes. Dictionary and SortedList lookups throw
        ''' KeyNotFoundException for unknown IDs or Orders.
        ''' </summary>
        Public Overloads Overrides Function getParameterValue(ByVal oFW As clsFirmware, ByVal iParameterSet As Integer, ByVal iFK_F_ParameterID As Integer, ByVal iArrayIndex As Integer, ByVal iArrayIndexX As Integer, ByVal iArrayIndexY As Integer) As Long
            Dim oFWParamHelper As clsFwParamHelper = dicFwParamHelper.Item(iFK_F_ParameterID)
            Dim oPayload As clsPayload = slPayloadObjects.Item(oFWParamHelper.FwParametergroup.Order)
            Dim btDataElement() As Byte = oPayload.getGroupData(iParameterSet)
            Dim iOffSet As Integer = oFWParamHelper.getOffset(iArrayIndex, iArrayIndexX, iArrayIndexY)
            Return clsFirmwareParameterGeneric.getExtractedFirmwareValue(btDataElement, iOffSet, oFWParamHelper.FwParameterCommon)
        End Function


        'overloaded GetFWGroupLengths function used in Build function.
        'Address Generated here in the page is only for controlbox with one page.
        'Decision making for pages is done before this step
        Public Overloads Overrides Function getFWGroupLengths(Optional ByVal oFWGroupType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType = Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL) As SortedList(Of Integer, Integer)
            ' Lengths are only known after initMft has created the MFT; before that an empty list
            ' is returned.
            If oMft IsNot Nothing Then
                Return oMft.getFWGroupLengths(oFWGroupType)
            Else
                Return New SortedList(Of Integer, Integer)
            End If

        End Function

        Private Sub checkOverallCrc()
            ' The CRC is computed from offset 0 with the overall CRC pointer as the bound and
            ' compared to the value read by getPointerToOverallCrc.
            Dim iCalcCrc As Long = Tools.Utilities.clsCRC.calcCrc16(Me.bEpromImage, 0, iPointerToOverAllCRC)
            ' IgnoreCRCErrors suppresses the exception, so a mismatch is then accepted.
            If (Not IgnoreCRCErrors) AndAlso (iCalcCrc <> Me.iOverallCrc) Then
                Throw New exGeneralException("Error: Overall CRC for the image is not correct", enCommunicationErrors.eImageParseInvalidOverallCrc)
            End If
        End Sub

        Private Sub checkMftCrc()
            ' The same CRC routine is bounded by the MFT CRC position, covering the header, rows
            ' and payload address table.
            Dim iCalcCrc As Long = Tools.Utilities.clsCRC.calcCrc16(Me.bEpromImage, 0, iPointerToMftCRC)
            If (Not IgnoreCRCErrors) AndAlso (Not iCalcCrc = iMftCrc) Then
                Throw New exGeneralException("Error: Mft CRC is not correct", enCommunicationErrors.eImageParseInvalidMftCrc)
            End If
        End Sub


        ''' <summary>
        ''' Returns False when clsBasicSMft reports not enough free space. btImage receives the
        ''' built bytes only on success.
        ''' </summary>
        Public Overloads Overrides Function build(ByVal oImageType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType, ByVal oPSC As clsParameterSetCollection, ByVal lstParameterSet As List(Of clsParameterSet), ByRef btImage() As Byte, ByRef intFreeSpace As Integer) As Boolean

            Me.oParamSc = oPSC
            'create new eprom Image
            bEpromImage = New Byte(Me.Firmware.EpromImageSize - 1) {}
            ' New empty group collections let initOffsets register groups again without
            ' duplicate-key errors.
            slFwParametergroup = New SortedList(Of Integer, clsFWParametergroup)
            dicGroupHelper = New Dictionary(Of Integer, clsGroupHelper)
            dicFwParamHelper = New Dictionary(Of Integer, clsFwParamHelper)

            'Write headlines
            Select Case oImageType
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL
                    'Post Mapped Serial EEPROM Items
                    Me.iMagicNumber = Me.Firmware.Magicnumber
                    Me.iEpromImageSize = Me.Firmware.EpromImageSize
                    ' For example, an EepromImageSize of 2048 places the overall CRC at 2046.
                    Me.iPointerToOverAllCRC = Me.iEpromImageSize - 2 'overall CRC is 2 bytes crc

                    Me.iPassword = 0
                    Me.iCustomerIDBranding = oPSC.Branding
                    Me.iConfigBuild = oPSC.BuildNr
                    ' One table row per parameter set in the collection, not per entry of
                    ' lstParameterSet.
                    Me.iCountPstEntries = oPSC.ParameterSetList.Count
                    Me.iNumberOfParamGroups = Me.Firmware.FWParameterGroupListGlobal(True).Count

                    btPayloadDataArray = New Byte(iNumberOfParamGroups - 1) {}
                    iPayloadDataArraySize = New Integer(iNumberOfParamGroups - 1) {}

                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.LCL
                    'Post Mapped Serial EEPROM Items
                    Me.iNumberOfParamGroups = Me.Firmware.FWParameterGroupListLCL.Count

                Case Else
                    ' Not caught here, so the exception reaches the caller of build.
                    Throw New exGeneralException("Wrong type of FWParametergroup", "clsBasicSFamily", "constructor")
            End Select
            initMft(oPSC, lstParameterSet)
            Return buildMft(btImage, intFreeSpace)
        End Function

        Private Sub createMft(ByVal oHW As Communication.Base.DataTypes.HardwareInfo)
            Me.oMft = New clsBasicSMft(oHW)
        End Sub

        'entries of new parameterset in every row, to be added here
        'Parameterset definition and parameterset payload will be same for controlboxes with single sticknumber feature
        Protected Sub initMft(ByVal oFW As Garrovik.ObjectData.clsFirmware)
            ' Builds the table for the firmware's active collection and all its parameter sets.
            initMft(oFW.ActiveParameterSetCollection)
        End Sub

        Protected Sub initMft(ByVal oPSC As Garrovik.ObjectData.clsParameterSetCollection)
            initMft(oPSC, oPSC.ParameterSetList)
        End Sub

        ''' <summary>
        ''' Wraps a single set in a list so the one core overload handles every case.
        ''' </summary>
        Protected Sub initMft(ByVal oPSC As Garrovik.ObjectData.clsParameterSetCollection, ByVal oParameterSet As Garrovik.ObjectData.clsParameterSet)
            Dim lstParameterSet As New List(Of Garrovik.ObjectData.clsParameterSet)
            lstParameterSet.Add(oParameterSet)
            initMft(oPSC, lstParameterSet)
        End Sub

        Private Sub initMft(ByVal oPSC As Garrovik.ObjectData.clsParameterSetCollection, ByVal lstParameterSet As List(Of Garrovik.ObjectData.clsParameterSet))
            Me.createMft(Me.HardwareInfo)
            ' Group helpers must exist before clsBasicSMft.init. A nonzero code from initOffsets
            ' becomes an exception carrying that code.
            Dim iInitResult As enCommunicationErrors = initOffsets()
            If iInitResult <> CType(0, enCommunicationErrors) Then
                Throw New exGeneralException("Error: Parametergroups could not be initialised", iInitResult)
            End If
            Me.oMft.init(oPSC, lstParameterSet, Me.HardwareInfo)
        End Sub

        Private Function buildMft(ByRef btImage() As Byte, ByRef intFreeSpace As Integer) As Boolean
            ' setPointer decides whether the layout fits the free space. The value of intFreeSpace
            ' after the call appears in the log message.
            If oMft.setPointer(intFreeSpace) Then
                btImage = oMft.buildMft()
            Else
                ' The failure is logged with a warning message box, and the method returns without
                ' changing btImage.
                clsHandledExceptionReport.logLog(New clsLog("CT", Tools.Logging.enLogType.[ERROR], enLogStatus.[Error], "Build EEPROM Image", "Not enough bytes free to build image. Free Space Difference: " & intFreeSpace, True), "", "", "", "ConfigTool has encountered a problem", Nothing, False, False, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, "")
                Return False
            End If
            Return True
        End Function

    End Class

End Namespace
