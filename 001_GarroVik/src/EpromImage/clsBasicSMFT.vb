' Builds a complete EEPROM image for a parameter set collection: a header, one MFT row per
' parameter set, a payload index and MFT CRC, metadata, one parameter set definition per set,
' per-group payload data, zero-filled free space and a trailing overall CRC. init runs first and
' fills the definition, row and payload collections. setPointer then walks the same layout to
' assign start addresses, the required data size and the overall-CRC pointer. buildMft serializes
' the pieces in the order setPointer counted them, and the header, rows and definitions read those
' addresses, so without setPointer they carry zeros. The print functions render the same state as
' text for debugging.
Imports System.Text
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports Garrovik.Tools.Logging
Imports Garrovik.Logging
Imports System.Collections.Generic
Imports System.Reflection

Namespace EpromImage
    ''' <summary>
    ''' Holds the state shared by init, setPointer and buildMft. The row and definition lists are
    ''' filled in parameter-set order, and the payload lists are keyed by firmware group order, so
    ''' their Values enumerate groups in ascending order.
    ''' </summary>
    Public Class clsBasicSMft

#Region "Constants"

        'Eprom Image constants

        '''<summary>Size of the magicnumber used for the mft verification</summary>
        Private Const C_MAGICNUMBER = 16

        '''<summary>Size of the overall CRC verification</summary>
        Private Const C_OVERALL_CRC = 16

        '''<summary>Size of the password for software download</summary>
        Private Const C_PASSWORD = 16

        '''<summary>Size for customer branding</summary>
        Private Const C_BRANDING_CUSTOMERID = 16

        '''<summary>Size of build nr variable</summary>
        Private Const C_BUILD_NR = 8

        '''<summary>Size of the counter how often parameterset definitions are stored in the mft</summary>
        Private Const C_PST_COUNT = 8

        '''<summary>Size of the CRC for the mft</summary>
        Private Const C_MFT_CRC = 16

#End Region

#Region "Variables"

        'Variables for all MFT informations

        Private _intMagicNumber As Integer
        ''' <summary>
        ''' Written only by setPointer, where it ends as required data size plus free space, which
        ''' is ImageSize minus two: the offset of the trailing overall CRC.
        ''' </summary>
        Private _intPointerToOverallCRC As Integer
        Private _intPassword As Integer
        ''' <summary>
        ''' Taken from the collection in init. Branding is written as 2 header bytes and the build
        ''' number as 1 byte.
        ''' </summary>
        Private _intBranding As Integer = 0
        Private _intBuildNr As Integer = 0
        Private _intNumberOfParameterSets As Integer

        ''' <summary>
        ''' Set by init and read by getMetadata, so metadata calls before init dereference Nothing.
        ''' </summary>
        Private _oParameterSetCollection As clsParameterSetCollection = Nothing
        ''' <summary>
        ''' Supplies image size, alignment flag and padding byte. The constructor sets it and init
        ''' replaces it with its own argument.
        ''' </summary>
        Private _oHWInfo As Communication.Base.DataTypes.HardwareInfo

        ''' <summary>
        ''' Byte offset just past the last main payload group, set by setPointer. While it is zero,
        ''' getFreeSpace treats the whole image minus the CRC as free.
        ''' </summary>
        Private _intRequiredEpromDataSize As Integer = 0

        ''' <summary>
        ''' Rows and definitions run in parallel, one per parameter set in the same order. Each row
        ''' points at the definition object at the same position.
        ''' </summary>
        Private _lstMftRowElements As New List(Of clsBasicSMftRowElement)
        Private _lstParamSetDefinition As New List(Of clsBasicSParamSetDefinition)
        Private _oPayloadIndex As New clsBasicSPayloadIndex

        ''' <remarks>Must be sufficient to handle the maximum amount of parameter sets - therefore uses a byte array.</remarks>
        Private _arParameterSetIds As Byte()

        ''' <summary>
        ''' Keyed by firmware group Order. One clsPayload per group collects a data element for
        ''' every parameter set. The LCL list holds groups flagged as local, and the main list holds
        ''' all others.
        ''' </summary>
        Private _slPayload As New SortedList(Of Integer, clsPayload)
        Private _slPayloadLCL As New SortedList(Of Integer, clsPayload)
        ''' <summary>
        ''' CRC16 results. Only their low two bytes are serialized and printed.
        ''' </summary>
        Private _intMftCrc As Integer
        Private _intOverallCRC As Integer

#End Region

#Region "Constructor"

        ''' <summary>
        ''' Only stores the hardware info. The collections stay empty until init or the test helpers
        ''' fill them.
        ''' </summary>
        Public Sub New(ByVal oHWInfo As Communication.Base.DataTypes.HardwareInfo)
            _oHWInfo = oHWInfo
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property MagicNumber() As Integer
            Get
                Return _intMagicNumber
            End Get
        End Property

        ''' <summary>
        ''' Total image size including the two trailing CRC bytes, which getFreeSpace subtracts.
        ''' </summary>
        Public ReadOnly Property ImageSize() As Integer
            Get
                Return Me.HardwareInfo.MaxEpromImageSize
            End Get
        End Property

        ''' <summary>
        ''' Serialized form of the overall CRC: the low-order two bytes of the stored value, as
        ''' produced by getLastTwoBytesFromInt.
        ''' </summary>
        Public ReadOnly Property OverAllCRC() As Byte()
            Get
                Return getLastTwoBytesFromInt(_intOverallCRC)
            End Get
        End Property

        Public ReadOnly Property MFTCRC() As Byte()
            Get
                Return getLastTwoBytesFromInt(_intMftCrc)
            End Get
        End Property

        Public ReadOnly Property PointerToOverallCRC() As Integer
            Get
                Return _intPointerToOverallCRC
            End Get
        End Property


        Public ReadOnly Property Password() As Integer
            Get
                Return _intPassword
            End Get
        End Property

        ''' <summary>
        ''' Counts definitions rather than a stored number, so addParameterSet also raises it. The
        ''' header stores it in a single byte.
        ''' </summary>
        Public ReadOnly Property NumberOfParameterSets() As Integer
            Get
                Return _lstParamSetDefinition.Count()
            End Get
        End Property

        Private ReadOnly Property HardwareInfo() As Communication.Base.DataTypes.HardwareInfo
            Get
                Return _oHWInfo
            End Get
        End Property

#End Region

#Region "Methods"

        Public Sub init(ByVal oPSC As clsParameterSetCollection, ByVal oHwInfo As Communication.Base.DataTypes.HardwareInfo)
            ' Convenience overload that images every parameter set held by the collection.
            init(oPSC, oPSC.ParameterSetList, oHwInfo)
        End Sub

        ''' <summary>
        ''' Per set, in list order, creates its definition and MFT row, fills the definition's group
        ''' bytes with the set's position, and merges its values into the per-group payloads. Rows
        ''' and definitions are appended and never cleared here, while the payload lists restart
        ''' with the first set.
        ''' </summary>
        Public Sub init(ByVal oPSC As clsParameterSetCollection, ByVal lstParameterSet As List(Of clsParameterSet), ByVal oHwInfo As Communication.Base.DataTypes.HardwareInfo)
            _oParameterSetCollection = oPSC
            Dim oFirmware As clsFirmware = oPSC.Firmware

            _oHWInfo = oHwInfo

            Dim oParamSetDefinition As clsBasicSParamSetDefinition
            Dim btCount As Byte = 0

            'Reserve array for parameterset IDs
            ReDim _arParameterSetIds(lstParameterSet.Count - 1)

            ' Magic number, build number and branding are captured once for the header.
            _intMagicNumber = oFirmware.Magicnumber
            _intBuildNr = oPSC.BuildNr
            _intBranding = oPSC.Branding

            Dim i As Integer = 0
            For Each oParameterSet In lstParameterSet
                ' Overwrites each set's ID with its 0-based position on the caller's objects. As a
                ' result, the first set always has ID 0, which initPayLoad uses to reset the
                ' payload lists, and _arParameterSetIds reads 0, 1, 2, and so on.
                oParameterSet.ID = i
                i += 1

                'Store current parameterset ID
                _arParameterSetIds(btCount) = CByte(oParameterSet.ID)

                'Init parameterset definition
                oParamSetDefinition = New clsBasicSParamSetDefinition(oFirmware, oParameterSet)
                ' The definition is created before the row because the row keeps a reference to it
                ' for its pointer.
                _lstParamSetDefinition.Add(oParamSetDefinition)

                'Init MFT
                _lstMftRowElements.Add(New clsBasicSMftRowElement(oParameterSet, Me.HardwareInfo, oParamSetDefinition))

                'Init payload index with pointers to parameterset definitions
                initPayloadIndexOfParameterSetDefinition(oParamSetDefinition, btCount)

                'Init payload
                'First get all parameterset values for each parametergroup
                'Add them to the PayLoadObject for this parametergroup so that
                'it holds all parametersetvalues
                initPayLoad(oFirmware, oParameterSet, oHwInfo)
                ' btCount is a Byte. CByte throws OverflowException when the sum reaches 256, so
                ' only lists of up to 255 sets complete this loop.
                btCount = CByte(btCount + 1)
            Next

        End Sub

        ''' <summary>
        ''' Produces a human-readable dump in the same section order as buildMft, using the
        ''' addresses and CRCs from the last setPointer and buildMft runs.
        ''' </summary>
        Public Function printImage() As String
            Dim builder As StringBuilder = New StringBuilder()

            builder.AppendLine("========================= Eprom Image Start =========================")
            builder.AppendLine("========================= MFT Tabelle Start =========================")
            builder.AppendLine("MagicNumber: " & _intMagicNumber.ToString())
            builder.AppendLine("Zeiger auf Gesamt-CRC: " & getIntByteFormatedAsString(_intPointerToOverallCRC, 2))
            builder.AppendLine("Passwort: " & getIntByteFormatedAsString(_intPassword, 2))
            builder.AppendLine("Anzahl der PST Einträge: " & getIntByteFormatedAsString(Me.NumberOfParameterSets, 1))

            builder.AppendLine(printMftElements)

            builder.AppendLine("MFT CRC: " & getIntByteFormatedAsString(_intMftCrc, 2))
            builder.AppendLine("========================= MFT Tabelle Ende =========================")
            builder.AppendLine(printPayloadIndex())
            builder.AppendLine(printParameterSetDefinition())
            builder.AppendLine(printPayloadData())
            builder.AppendLine(printPayloadDataLCL())

            'Get size of empty bytes
            Dim intFreeSpace As Integer = 0

            ' getFreeSpace assigns its ByRef argument before it may throw, so an oversized image
            ' still prints its zero or negative free-byte count instead of failing the dump.
            Try
                getFreeSpace(intFreeSpace)
            Catch ex As exEpromSizeException
                'do nothing
            End Try

            builder.AppendLine("Anzahl der leeren Bytes: " & intFreeSpace.ToString())

            builder.AppendLine("Gesamt CRC: " & getIntByteFormatedAsString(_intOverallCRC, 2))
            builder.AppendLine("========================= Eprom Image Ende =========================")

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Lists rows 1-based. The pointer shown is the definition start address last assigned by
        ''' setPointer, or zero before it runs.
        ''' </summary>
        Public Function printMftElements() As String
            Dim builder As New StringBuilder
            Dim i As Integer = 1

            For Each oMftRowElement In _lstMftRowElements
                builder.AppendLine("========================= MFT Element " & i.ToString & " Start =========================")
                builder.AppendLine("Handset Nr: " & oMftRowElement.HandsetNumber.ToString)
                builder.AppendLine("User Stick : " & oMftRowElement.UserStick.ToString)
                builder.AppendLine("PSGN : " & oMftRowElement.ParameterSetGroupNumber.ToString)
                builder.AppendLine("Pointer auf Parameterset : " & oMftRowElement.PointerToParamSetDefinition.ToString)
                builder.AppendLine("========================= MFT Element " & i.ToString & " Ende ==========================")
                i = i + 1

            Next

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' The printed group number is the position in the main payload list, not the Order key.
        ''' LCL payloads are not listed.
        ''' </summary>
        Public Function printPayloadIndex() As String
            Dim builder As New StringBuilder
            Dim i As Integer = 0

            builder.AppendLine("========================= Payload Index Start =========================")
            For Each oPayLoad In _slPayload.Values
                builder.AppendLine("Pointer zu Gruppe: " & i.ToString() & vbTab & getIntByteFormatedAsString(oPayLoad.StartAddress, 2))
                i = i + 1
            Next

            builder.AppendLine("========================= Payload Index Ende ==========================")

            Return builder.ToString()
        End Function

        Public Function printParameterSetDefinition() As String
            Dim builder As New StringBuilder
            Dim i As Integer = 1

            builder.AppendLine("==================== Parametersatz Definitionen Start =====================")
            For Each oParamSetDef In _lstParamSetDefinition
                builder.AppendLine("=============================== Start " & i.ToString & " ===============================")
                builder.AppendLine(oParamSetDef.printParametersetDefintionen())
                builder.AppendLine("=============================== Ende " & i.ToString & " ================================")
                i = i + 1
            Next
            builder.AppendLine("==================== Parametersatz Definitionen Ende ======================")

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Each payload holds one data element per parameter set. The array position is mapped to a
        ''' set ID through _arParameterSetIds, which init fills so that position n maps to ID n.
        ''' </summary>
        Public Function printPayloadData() As String
            Dim builder As New StringBuilder
            Dim intArrayCount As Integer = 0
            Dim intParamGroupCount As Integer = 0
            Dim strValue As String

            builder.AppendLine("========================= Payload Data Start =========================")
            For Each oPayLoad In _slPayload.Values

                'alle Arrays werden durchlaufen

                For intArrayCount = 0 To oPayLoad.ArraySize - 1
                    'der Inhalt der Payload einer Gruppe; Registerwert; wird als string formatiert

                    strValue = getStringFromByteArray(oPayLoad.getDataElement(getParameterSetId(intArrayCount)))

                    builder.AppendLine("Gruppe: " & intParamGroupCount.ToString() & vbTab & "StartAdr: " & oPayLoad.StartAddress.ToString() & vbTab & "Length: " & oPayLoad.Length.ToString() & vbTab & _
                                    "Array: " & intArrayCount.ToString() & vbTab & "Wert: " & strValue)
                Next

                ' Counts groups by position, matching printPayloadIndex.
                intParamGroupCount = intParamGroupCount + 1
            Next
            builder.AppendLine("========================= Payload Data Ende ==========================")

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Same dump over the local-group payloads. Their StartAddress is whatever the payload
        ''' objects carry, since setPointer assigns addresses only in the main list.
        ''' </summary>
        Public Function printPayloadDataLCL() As String
            Dim builder As New StringBuilder
            Dim intArrayCount As Integer = 0
            Dim intParamGroupCount As Integer = 0
            Dim strValue As String

            builder.AppendLine("======================= LCL Payload Data Start =======================")
            For Each oPayLoad In _slPayloadLCL.Values

                'alle Arrays werden durchlaufen

                For intArrayCount = 0 To oPayLoad.ArraySize - 1
                    'der Inhalt der Payload einer Gruppe; Registerwert; wird als string formatiert

                    strValue = getStringFromByteArray(oPayLoad.getDataElement(getParameterSetId(intArrayCount)))

                    builder.AppendLine("LCL Gruppe: " & intParamGroupCount.ToString() & vbTab & "StartAdr: " & oPayLoad.StartAddress.ToString() & vbTab & "Length: " & oPayLoad.Length.ToString() & vbTab & _
                                    "Array: " & intArrayCount.ToString() & vbTab & "Wert: " & strValue)
                Next

                intParamGroupCount = intParamGroupCount + 1
            Next
            builder.AppendLine("======================= LCL Payload Data Ende ========================")

            Return builder.ToString()
        End Function

        ''' <summary>
        ''' Concatenates the image pieces in fixed order and computes two CRC16 values on the way.
        ''' Call it after setPointer so that the header pointer, row pointers and free-space size
        ''' match the layout. The result length is then ImageSize, provided every piece serializes
        ''' to the length setPointer counted.
        ''' </summary>
        Public Function buildMft() As Byte()

            Dim lstMFT As List(Of Byte())

            'EcclesImageHead
            'MFT_Rows
            '   MagicNumber
            '   ZeigerAufGesamt-CRC
            '   Passwort
            '   AnzahlPST
            '   MFT-Elemente

            'mft
            'Payload Idx
            'MFT-CRC

            'EpromData
            '   PayloadIdx
            '   MetaData . . .
            '   ParsmaetseDefinitionen
            '   Payload
            '   FreeSpace
            'Ende EpromData

            'Overall CRC
            'EcclesImageHead Ende


            lstMFT = New List(Of Byte())

            'Insert MFT Info

            lstMFT.Add(getMftHeader())
            ' Rows serialize in set order, each reading its definition's current StartAddress.
            lstMFT.Add(getMftRowElements())
            lstMFT.Add(getPayloadIndex())

            'MFT CRC : this can be next cause mftcrc can be calculated now
            _intMftCrc = calcCRC(lstMFT)
            ' The MFT CRC covers header, rows and payload index only, and is inserted immediately
            ' after them.
            lstMFT.Add(Me.MFTCRC)


            ' Metadata is optional. A Nothing result adds no bytes, matching getMetaDataLength's
            ' zero in setPointer.
            Dim metaMetaData As Byte() = getMetadata()

            If metaMetaData IsNot Nothing Then
                lstMFT.Add(metaMetaData)
            End If

            'Insert ParameterSetDefintion

            lstMFT.Add(getParamSetDefinition())

            'Insert Payload Data

            lstMFT.Add(getPayloadElements())

            'Insert FreeSpace

            Dim i As Integer = 0
            ' Fills the gap between the last payload byte and the overall CRC with zero bytes. It
            ' throws exEpromSizeException when the data leave no room, which aborts the build.
            lstMFT.Add(getFreeSpace(i))

            'Calc CRC

            _intOverallCRC = calcCRC(lstMFT)

            'Insert overall crc

            lstMFT.Add(Me.OverAllCRC)

            ' Flattens the ordered pieces into the final image.
            Return clsConvert.convertListOfByteArraysToByteArray(lstMFT)
        End Function

        ''' <summary>
        ''' Recomputes the layout by adding up the serialized piece lengths in buildMft order. It
        ''' stores start addresses into definitions and main payloads, then the required data size
        ''' and the CRC pointer. It returns False without setting the CRC pointer when the data do
        ''' not fit, leaving intFreeSpace with the zero or negative remainder.
        ''' </summary>
        Friend Function setPointer(ByRef intFreeSpace As Integer) As Boolean

            Dim intPointer As Integer = 0
            Dim btImage() As Byte

            'Get StartAddress for parameterset definitions
            btImage = getMftHeader()
            ' The header is 10 bytes: 2 each for magic number, CRC pointer, password and branding,
            ' plus 1 each for build number and set count.
            intPointer = intPointer + btImage.Length
            For Each oMftRowElement In _lstMftRowElements
                btImage = oMftRowElement.getMftRowElementAsByteArray
                ' Row lengths come from actual serialization, so the alignment padding byte is
                ' counted when enabled.
                intPointer = intPointer + btImage.Length
            Next

            'payload index
            intPointer = intPointer + getPayloadIndex.Length

            'mft crc
            intPointer = intPointer + 2


            'insert metadata length into pointer 
            intPointer = intPointer + getMetaDataLength()

            'Set startAddress for parametersetDefinitions
            For Each oParamSetDef In _lstParamSetDefinition
                ' Definitions are laid back to back. For example, if the first starts at 30 and is
                ' 8 bytes long, the second starts at 38.
                oParamSetDef.StartAddress = intPointer
                intPointer = intPointer + oParamSetDef.Length
            Next

            'Set startAddress for payload annd payload elements
            'Start address of group zero = end address of last parameterset definiton
            For Each oPayLoad In _slPayload.Values

                If HardwareInfo.UseAlignment Then
                    Dim pointerOldValue = intPointer
                    ' Moves the group start to the payload's alignment boundary. For example, if
                    ' 37 becomes 40, the payload records 3 padding bytes in front of it.
                    intPointer = clsConvert.getAlignedOffsetForByte(intPointer, oPayLoad.MaxAlignment)

                    If Not pointerOldValue = intPointer Then
                        'Inserted byte into freeSpace because alignment was neccessary
                        oPayLoad.PreGroupPaddingBytes = intPointer - pointerOldValue
                    End If
                End If

                ' Only main-list payloads get addresses here, in ascending group order, matching
                ' getPayloadElements.
                oPayLoad.StartAddress = intPointer

                intPointer = intPointer + oPayLoad.Length()
            Next

            'Insert data size needed for overallcrc inside mft structure
            _intRequiredEpromDataSize = intPointer

            'Set free space and overallcrc pointer

            Try
                ' Sets intFreeSpace to ImageSize minus required size minus 2. For example, 1024 -
                ' 1000 - 2 gives 22.
                getFreeSpace(intFreeSpace)
            Catch ex As exEpromSizeException
                Return False
            End Try

            intPointer = intPointer + intFreeSpace

            ' Required size plus free space equals ImageSize minus 2. For example, with a
            ' 1024-byte image the overall CRC sits at offset 1022.
            _intPointerToOverallCRC = intPointer

            Return True
        End Function

        ''' <summary>
        ''' Maps group number to byte length. LCL reads the local-group list; every other type
        ''' reads the main list.
        ''' </summary>
        Friend Function getFWGroupLengths(Optional ByVal oFWGroupType As Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType = Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL _
                                          ) As SortedList(Of Integer, Integer)

            ' Local groups are read from the LCL list. GLOBAL and every other type read the main
            ' list.
            Dim slLengths As New SortedList(Of Integer, Integer)
            Dim slPayload As SortedList(Of Integer, clsPayload) = _slPayload

            Select Case oFWGroupType
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.LCL
                    slPayload = _slPayloadLCL
                Case Communication.Base.DataTypes.HardwareInfo.EFWParameterGroupType.GLOBAL
                    slPayload = _slPayload
                Case Else
                    slPayload = _slPayload
            End Select

            For Each oPayload As clsPayload In slPayload.Values
                If slLengths.ContainsKey(oPayload.GroupNumber) Then
                    ' The duplicate is logged first. SortedList.Add then throws ArgumentException
                    ' for the repeated key, so the mapping is never returned with a duplicate.
                    clsHandledExceptionReport.logLog(Of clsLog)("Wrong/duplicate FW group order in config: " & CStr(oPayload.GroupNumber))
                End If
                slLengths.Add(oPayload.GroupNumber, oPayload.Length)
            Next

            Return slLengths
        End Function

        ''' <summary>
        ''' Flattens the pieces and runs CRC16 over all their bytes from offset 0.
        ''' </summary>
        Private Function calcCRC(ByVal lstBytes As List(Of Byte())) As Integer
            Dim arData As Byte() = clsConvert.convertListOfByteArraysToByteArray(lstBytes)

            Return Tools.Utilities.clsCRC.calcCrc16(arData, 0, arData.Length)
        End Function

        ''' <summary>
        ''' Builds one payload per firmware group for this set and puts local groups into the LCL
        ''' list. Both lists are created anew for the first set, and the payload index is repointed
        ''' to the current instances.
        ''' </summary>
        Private Sub initPayLoad(ByVal oFirmware As clsFirmware, ByVal oParameterSet As clsParameterSet, ByVal oHwInfo As Communication.Base.DataTypes.HardwareInfo)
            Dim oPayLoad As clsPayload = Nothing

            ' The first set (ID 0 after init renumbers) starts fresh lists, so a repeated init
            ' does not merge into payloads from an earlier run.
            If oParameterSet.ID = 0 Then
                _slPayload = New SortedList(Of Integer, clsPayload)
                _slPayloadLCL = New SortedList(Of Integer, clsPayload)
            End If

            ' Each firmware group yields one payload for this set. Groups flagged as local go to
            ' the LCL list and all others to the main list, both keyed by the group's Order.
            For Each oFWParameterGroup As clsFWParametergroup In oFirmware.FWParameterGroupList(True)
                If oFWParameterGroup.IsLocalGroup = False Then
                    oPayLoad = New clsPayload(oFirmware, oParameterSet, oFWParameterGroup, oHwInfo)

                    If _slPayload.ContainsKey(oFWParameterGroup.Order) Then
                        ' When a later set meets an existing group, only this set's data element
                        ' is copied into the stored payload under the set's ID, and the temporary
                        ' payload is dropped.
                        _slPayload(oFWParameterGroup.Order).addDataElement(oParameterSet.ID, oPayLoad.getDataElement(oParameterSet.ID))
                    Else
                        _slPayload.Add(oFWParameterGroup.Order, oPayLoad)
                    End If

                    ' This assignment reaches the stored payload only when the group was newly
                    ' added. An existing payload already carries the same Order from the first
                    ' set.
                    oPayLoad.GroupNumber = oFWParameterGroup.Order
                Else
                    oPayLoad = New clsPayload(oFirmware, oParameterSet, oFWParameterGroup, oHwInfo)

                    If _slPayloadLCL.ContainsKey(oFWParameterGroup.Order) Then
                        _slPayloadLCL(oFWParameterGroup.Order).addDataElement(oParameterSet.ID, oPayLoad.getDataElement(oParameterSet.ID))
                    Else
                        _slPayloadLCL.Add(oFWParameterGroup.Order, oPayLoad)
                    End If

                    oPayLoad.GroupNumber = oFWParameterGroup.Order
                End If
            Next

            ' The payload index is given the current list instances, because the lists are
            ' replaced whenever a first set is processed.
            _oPayloadIndex.PayloadObjects = _slPayload
            _oPayloadIndex.LCLPayloadObjects = _slPayloadLCL
        End Sub

        Public Function getMftHeader() As Byte()

            Dim lstBtImage As New List(Of Byte())

            ' The size constants are bit counts, so integer division by 8 gives byte widths. For
            ' example, 16 \ 8 gives 2 bytes for the magic number.
            lstBtImage.Add(clsConvert.convertInteger2ByteArray(_intMagicNumber, C_MAGICNUMBER \ 8)) 'Magicnumber
            lstBtImage.Add(clsConvert.convertInteger2ByteArray(_intPointerToOverallCRC, C_OVERALL_CRC \ 8)) 'Zeiger auf Gesamt-CRC
            lstBtImage.Add(clsConvert.convertInteger2ByteArray(_intPassword, C_PASSWORD \ 8)) 'Passwort
            lstBtImage.Add(clsConvert.convertInteger2ByteArray(_intBranding, C_BRANDING_CUSTOMERID \ 8)) 'Branding
            lstBtImage.Add(clsConvert.convertInteger2ByteArray(_intBuildNr, C_BUILD_NR \ 8)) 'Build Number
            lstBtImage.Add(clsConvert.convertInteger2ByteArray(Me.NumberOfParameterSets, C_PST_COUNT \ 8)) 'countPST

            Return clsConvert.convertListOfByteArraysToByteArray(lstBtImage)
        End Function

        Public Function getMftRowElements() As Byte()

            Dim lstBtMFTRowImages As New List(Of Byte())

            For Each oMftRowElement In _lstMftRowElements
                lstBtMFTRowImages.Add(oMftRowElement.getMftRowElementAsByteArray())
            Next

            Return clsConvert.convertListOfByteArraysToByteArray(lstBtMFTRowImages)
        End Function

        Public Function getPayloadIndex() As Byte()
            Return _oPayloadIndex.getPayloadIndexAsBytearray()
        End Function


        ''' <summary>
        ''' Serializes only main-list payloads, in ascending group Order. This is the same order in
        ''' which setPointer assigned their start addresses.
        ''' </summary>
        Public Function getPayloadElements() As Byte()

            Dim lstPayLoadElements As New List(Of Byte())

            For Each oPayLoad In _slPayload.Values
                lstPayLoadElements.Add(oPayLoad.getPayloadObjectAsByteArray)
            Next

            Return clsConvert.convertListOfByteArraysToByteArray(lstPayLoadElements)
        End Function

        Public Function getParamSetDefinition() As Byte()

            Dim lstPSD As List(Of Byte()) = New List(Of Byte())

            For Each oParamSetDef In _lstParamSetDefinition
                lstPSD.Add(oParamSetDef.getParamSetDefinitionAsByteArray)
            Next

            Return clsConvert.convertListOfByteArraysToByteArray(lstPSD)
        End Function

        Public Function getMetadata() As Byte()

            ' Serializes the collection-level metadata list. The result may be Nothing, which
            ' callers treat as no bytes.
            Return clsMetadataElement.getByteArrayFromMetadataArrayList(_oParameterSetCollection.Metadata.MetadataList)
        End Function

        ''' <summary>
        ''' Returns zero when serialization yields Nothing, so setPointer and buildMft agree on
        ''' metadata size.
        ''' </summary>
        Public Function getMetaDataLength() As Integer
            Dim stLength As Integer = 0

            Dim btMetadata As Byte() = getMetadata()

            If btMetadata Is Nothing Then
                stLength = 0
            Else
                stLength = btMetadata.Length
            End If

            Return stLength
        End Function

        ''' <summary>
        ''' Returns a zero-filled block sized ImageSize minus required data minus the 2 CRC bytes. A
        ''' result of zero or less throws, so an image whose data exactly fill the space also counts
        ''' as too large.
        ''' </summary>
        Public Function getFreeSpace(ByRef intFreeSpace As Integer) As Byte()
            Dim iLength As Integer = Me.ImageSize - _intRequiredEpromDataSize - 2 ' Subtract 2 bytes for CRC

            intFreeSpace = iLength

            If iLength <= 0 Then
                Throw New exEpromSizeException("There is not enough place in the eprom for parametersetcollection", "clsMft", "getFreeSpace")
            End If

            Return New Byte(iLength - 1) {}
        End Function

        ''' <summary>
        ''' BitConverter returns the Long's 8 bytes in host order. On little-endian hosts, bytes 0
        ''' and 1 are the low 16 bits, so 0x1234 yields {&amp;H34, &amp;H12}.
        ''' </summary>
        Private Function getLastTwoBytesFromInt(ByVal lngNumber As Long) As Byte()
            Dim btBytes(1) As Byte
            Dim btImage As Byte()
            btImage = System.BitConverter.GetBytes(lngNumber)

            btBytes(0) = btImage(0)
            btBytes(1) = btImage(1)

            Return btBytes
        End Function

        ''' <summary>
        ''' Lists the first intBytes host-order bytes as "index:value" pairs, capped at 8 bytes. For
        ''' example, 258 with 2 bytes gives "0:2 1:1 ".
        ''' </summary>
        Private Function getIntByteFormatedAsString(ByVal lngNumber As Long, ByVal intBytes As Integer) As String
            Dim strValue As String = String.Empty

            Dim btImage() As Byte = System.BitConverter.GetBytes(lngNumber)

            If intBytes > btImage.Length Then
                intBytes = btImage.Length
            End If

            For i As Integer = 0 To intBytes - 1
                strValue = strValue & i.ToString() & ":" & btImage(i).ToString() & " "
            Next

            Return strValue
        End Function

        ''' <summary>
        ''' Sets every group slot of the definition to the set's position. Set 2 with three groups
        ''' therefore stores bytes 2, 2, 2.
        ''' </summary>
        Private Sub initPayloadIndexOfParameterSetDefinition(ByVal oParameterSetDef As clsBasicSParamSetDefinition, ByVal btIndex As Byte)
            For i As Integer = 0 To oParameterSetDef.CountParameterGroups - 1
                oParameterSetDef.setPayloadArrayIndex(i, btIndex)
            Next
        End Sub

        Private Function getStringFromByteArray(ByVal oByteArray As Byte()) As String
            Dim strValue As New StringBuilder

            For i As Integer = 0 To oByteArray.Length - 1
                strValue.Append(i.ToString() & ":" & oByteArray(i).ToString() & " ")
            Next

            Return strValue.ToString()
        End Function

        ''' <summary>
        ''' Maps a payload array position to the set ID stored at that position during init.
        ''' </summary>
        Private Function getParameterSetId(ByVal intPosition As Integer) As Integer
            Return CInt(_arParameterSetIds(intPosition))
        End Function

        ''' <summary>
        ''' Despite its name, computes no CRC: it only places the magic number into a 16-bit
        ''' BitArray via the helper.
        ''' </summary>
        Public Function calcMftCrc() As System.Collections.BitArray

            Dim oBitArray As New BitArray(C_MAGICNUMBER)

            Return clsEpromImageHelper.insertIntValueIntoBitArray(_intMagicNumber, oBitArray)
        End Function

        ''' <summary>
        ''' Reinterprets the low two host-order bytes as a signed Int16. For example, 0xFFFF returns
        ''' -1 after widening.
        ''' </summary>
        Private Function getLastTwoBytesAsIntValue(ByVal lNumber As Long) As Integer
            Dim btTemp As Byte() = System.BitConverter.GetBytes(lNumber)

            Return System.BitConverter.ToInt16(btTemp, 0)
        End Function

#End Region

#Region "Testing stuff"

        ''' <summary>
        ''' Appends directly, without the payload or index setup that init performs.
        ''' NumberOfParameterSets still grows with each call.
        ''' </summary>
        Public Sub addParameterSet(ByVal oParamSetDefinition As clsBasicSParamSetDefinition)
            _lstParamSetDefinition.Add(oParamSetDefinition)
        End Sub

        ''' <summary>
        ''' Appends a row without a matching definition or payload. getMftRowElements and setPointer
        ''' include it in their lengths.
        ''' </summary>
        Public Sub addMftRowElement(ByVal oMftRowElement As clsBasicSMftRowElement)
            _lstMftRowElements.Add(oMftRowElement)
        End Sub

#End Region

    End Class
End Namespace
