' Turns the values a parameter set holds for one firmware parameter group into a flat byte array.
' getFWParamGroupAsByteArray drives the work. getParameterBitArrays walks the group's parameters
' in ascending Order, recursing into COMPLEX blocks, and asks getBitArrayContainer to encode each
' parameter's detail values as bit arrays. processBitFields then packs neighbouring BITVECTOR and
' GENERAL entries that share a container into one word, wraps each result in a clsBitArrayHelper,
' and the helpers' bytes are concatenated. Integers reach bit arrays through
' insertIntValueIntoBitArray, least significant bit first; every member is Shared and keeps no
' state between calls.
Imports System.Text
Imports Garrovik.Tools
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports Garrovik.Tools.Logging
Imports Garrovik.Logging

Namespace EpromImage
Public Class clsEpromImageHelper

#Region "Methods"
    ''' <summary>
    ''' Each overload serialises the value with BitConverter.GetBytes (machine byte order,
    ''' little-endian on common platforms) and copies its bits into oBitArray from index 0, so the
    ''' target's length decides how many low bits survive: an Int64 of 300 (bytes 2C 01 ...) written
    ''' into an 8-bit array keeps only 2C. Negative values arrive in two's complement and are cut
    ''' the same way.
    ''' </summary>
    Public Shared Function insertIntValueIntoBitArray(iFirmwareValue As Int64, oBitArray As BitArray) As BitArray
        Return insertByteIntoBitArray(BitConverter.GetBytes(iFirmwareValue), oBitArray)
    End Function

    ''' <summary>
    ''' Two source bytes, so any target bits beyond 16 become False.
    ''' </summary>
    Public Shared Function insertIntValueIntoBitArray(iFirmwareValue As UInt16, oBitArray As BitArray) As BitArray
        Return insertByteIntoBitArray(BitConverter.GetBytes(iFirmwareValue), oBitArray)
    End Function

    ''' <summary>
    ''' Four source bytes, so any target bits beyond 32 become False.
    ''' </summary>
    Public Shared Function insertIntValueIntoBitArray(iFirmwareValue As Int32, oBitArray As BitArray) As BitArray
        Return insertByteIntoBitArray(BitConverter.GetBytes(iFirmwareValue), oBitArray)
    End Function

    ''' <summary>
    ''' Wraps the single byte in a one-element array; target bits beyond 8 become False.
    ''' </summary>
    Public Shared Function insertByteIntoBitArray(oByte As Byte, oBitArray As BitArray) As BitArray
        Return insertByteIntoBitArray({oByte}, oBitArray)
    End Function

    ''' <summary>
    ''' Overwrites oBitArray in place and returns the same instance. Target bit i takes source bit
    ''' i, where new BitArray(bytes) puts bit 0 of byte 0 first and bit 0 of byte 1 at index 8.
    ''' Target positions past the source length are cleared and surplus source bits are dropped.
    ''' Example: source {&amp;H05} into a 4-bit target gives True, False, True, False; into a 12-bit
    ''' target the last 8 positions become False.
    ''' </summary>
    Public Shared Function insertByteIntoBitArray(oByteArray As Byte(), oBitArray As BitArray) As BitArray
        Dim iBitArrayCount As Integer = oBitArray.Length
        Dim i As Integer = 0
        Dim bBitValue As Boolean
        Dim oTempByteArray As Byte()
        Dim iByteCount As Integer = CInt(oBitArray.Length / 8)

        ReDim oTempByteArray(iByteCount - 1)

        If oBitArray.Length Mod 8 > 0 Then
            iByteCount += 1
        End If

        Dim oTempFirmwareValueBitArray As New BitArray(oByteArray)

        ' The loop runs over the target's length, not the source's, so each target position is
        ' written exactly once.
        For i = 0 To iBitArrayCount - 1
            If i <= oTempFirmwareValueBitArray.Length - 1 Then
                bBitValue = oTempFirmwareValueBitArray.Item(i)
            Else
                bBitValue = False
            End If

            oBitArray.Set(i, bBitValue)
        Next

        Return oBitArray
    End Function

    ''' <summary>
    ''' Output order follows processing order: parameters sorted by Order, expanded into containers,
    ''' grouped into helpers, then each helper's bytes appended in turn. Encoding errors such as a
    ''' missing generic parameter, missing details, a bad Container_Size or a value too wide for its
    ''' bit count reach the caller as exceptions.
    ''' </summary>
    Public Shared Function getFWParamGroupAsByteArray(oFirmware As clsFirmware,
                                                      oParameterSet As clsParameterSet,
                                                      oFwGroup As clsFWParametergroup,
                                                      oHardwareInfo As Communication.Base.DataTypes.HardwareInfo) As Byte()
        Dim alParameterBitArrays As New List(Of clsBitArrayContainer)
        Dim alBitFields As New List(Of clsBitArrayHelper)

        ' Containers come back in ascending Order of the group's parameter list, with COMPLEX
        ' parameters as Block containers.
        alParameterBitArrays = getParameterGroupBitArrays(oFirmware, oFwGroup, oParameterSet, oHardwareInfo)
        ' Merges neighbouring bit-packed parameters so that each clsBitArrayHelper stands for one
        ' unit of output.
        alBitFields = processBitFields(oFirmware, alParameterBitArrays, oHardwareInfo)

        Dim alReturn As New List(Of Byte)
        For Each oBitField As clsBitArrayHelper In alBitFields
            alReturn.AddRange(oBitField.getBytes)
        Next

        Dim iSize As Int32 = alReturn.Count

        Return alReturn.ToArray
    End Function

    ''' <summary>
    ''' Walks the containers once and carries state across iterations. oTempFWParamCommon is the
    ''' previous entry's parameter, and oTempBitArray is the word being filled by BITVECTOR or
    ''' GENERAL entries. oBitfieldStartParameterBitArray is the last such container since a
    ''' non-packed entry, and bField means the open word must be emitted before a new one starts.
    ''' Example: two GENERAL parameters with Container_Size 16, one at Bitoffset 0 with Bitcount 4
    ''' and one at Bitoffset 4 with Bitcount 8, become one 16-bit helper because 4 + 8 &lt;= 16.
    ''' </summary>
    Private Shared Function processBitFields(oFirmware As clsFirmware, alParameterBitArrays As List(Of clsBitArrayContainer), oHardwareInfo As Communication.Base.DataTypes.HardwareInfo) As List(Of clsBitArrayHelper)
        Dim oFWParamCommon As clsFWParamCommon = Nothing
        Dim oTempFWParamCommon As clsFWParamCommon = Nothing
        Dim oBitfieldStartFWParamCommon As clsFWParamCommon = Nothing
        Dim oBitfieldStartParameterBitArray As clsBitArrayContainer = Nothing
        Dim alBitFields As New List(Of clsBitArrayHelper)
        Dim bField As Boolean = False
        Dim oBitArray As BitArray = Nothing
        Dim oTempBitArray As BitArray = Nothing
        Dim iStep As Integer = 0

        For Each oBitArraycontainer As clsBitArrayContainer In alParameterBitArrays
            oFWParamCommon = oBitArraycontainer.FWParamCommon

            Select Case oBitArraycontainer.DataType
                Case enParameterDataType.BITFIELD
                    oBitArray = oBitArraycontainer.BitStream
                Case enParameterDataType.BITVECTOR, enParameterDataType.GENERAL
                    'Bitfield bearbeiten
                    If oTempFWParamCommon Is Nothing = False Then
                        ' Packing into the open word needs the previous parameter's
                        ' ParameterTypeEn to equal this container's DataType and both to have the
                        ' same Container_Size; otherwise bField closes the word.
                        If oTempFWParamCommon.ParameterTypeEn = oBitArraycontainer.DataType Then
                            If oTempFWParamCommon.Container_Size = oFWParamCommon.Container_Size Then
                                ' The field must end inside the container: Bitoffset 12 with
                                ' Bitcount 8 in a 16-bit container gives 20 > 16, so it starts a
                                ' new word instead of being merged.
                                If oFWParamCommon.Bitoffset + oFWParamCommon.Bitcount <= oFWParamCommon.Container_Size Then
                                    oBitArray = oBitArraycontainer.BitStream
                                    ' Only the low Bitcount bits of this parameter's stream are
                                    ' taken and written at its Bitoffset into the open word, which
                                    ' then serves as this entry's result.
                                    Dim oTempParameterPartOfValue As BitArray = clsConvert.getDataPartOfBitArray(oBitArray, 0, oFWParamCommon.Bitcount)

                                    clsConvert.insertBitArrayIntoContainer(oTempBitArray, oTempParameterPartOfValue, oFWParamCommon.Bitoffset)
                                    oBitArray = oTempBitArray
                                Else
                                    bField = True
                                    oBitArray = oBitArraycontainer.BitStream
                                End If
                            Else
                                bField = True
                                oBitArray = oBitArraycontainer.BitStream
                            End If
                        Else
                            ' A type change closes the open word only when the previous entry was
                            ' itself packed; after a BITFIELD, String or Block entry the start
                            ' reference is Nothing and no word is pending.
                            bField = oBitfieldStartParameterBitArray IsNot Nothing
                            oBitArray = oBitArraycontainer.BitStream
                        End If
                    Else
                        oBitArray = oBitArraycontainer.BitStream
                    End If

                    ' While no flush is pending, the open word follows the current result. When
                    ' bField is set, oTempBitArray still holds the previous word so the block
                    ' below can emit it first.
                    If Not bField Then oTempBitArray = oBitArray
                Case enParameterDataType.[String]
                    oBitArray = oBitArraycontainer.BitStream
                Case enParameterDataType.Block
                    oBitArray = oBitArraycontainer.BitStream
            End Select

            If oBitArraycontainer.DataType = enParameterDataType.BITVECTOR Or oBitArraycontainer.DataType = enParameterDataType.GENERAL Then
                ' On a flush the finished word is emitted, and then this entry's own stream
                ' becomes the new open word.
                If bField Then
                    Dim useAlignment As Boolean = oHardwareInfo.UseAlignment
                    bField = False
                    alBitFields.Add(New clsBitArrayHelper(oTempBitArray))
                    oTempBitArray = oBitArray
                    oBitfieldStartFWParamCommon = Nothing
                End If
                oBitfieldStartParameterBitArray = oBitArraycontainer
            Else
                ' Before a non-packed entry is emitted, a word left open by a preceding BITVECTOR
                ' or GENERAL entry goes out first, so output order matches parameter order.
                If oBitfieldStartParameterBitArray Is Nothing = False AndAlso (oBitfieldStartParameterBitArray.DataType = enParameterDataType.BITVECTOR Or oBitfieldStartParameterBitArray.DataType = enParameterDataType.GENERAL) Then
                    'Last command had no bitfield and bitfield active
                    If oTempFWParamCommon Is Nothing = False Then
                        If Not oTempFWParamCommon.Equals(oBitfieldStartFWParamCommon) Then
                            alBitFields.Add(New clsBitArrayHelper(oTempBitArray))
                        End If
                    End If
                End If

                ' Whatever the array size, the entry's bits are added unchanged as one helper.
                If oFirmware.getArraySizeForParameter(oFWParamCommon) > 1 Then
                    alBitFields.Add(New clsBitArrayHelper(oBitArray))
                Else
                    alBitFields.Add(New clsBitArrayHelper(oBitArray))
                End If

                ' Clearing the start reference tells the next packed entry that nothing is pending
                ' from before this entry.
                oBitfieldStartParameterBitArray = Nothing
                oTempFWParamCommon = oBitArraycontainer.FWParamCommon
            End If

            oTempFWParamCommon = oBitArraycontainer.FWParamCommon

            ' An open word is otherwise emitted only on a flush or at a later non-packed entry. A
            ' packed entry in last place therefore emits its current result here; for a merged
            ' entry that result is the whole shared word.
            If (oBitArraycontainer.DataType = enParameterDataType.BITVECTOR Or oBitArraycontainer.DataType = enParameterDataType.GENERAL) And oBitfieldStartFWParamCommon IsNot oFWParamCommon Then
                If iStep = alParameterBitArrays.Count - 1 Then
                    alBitFields.Add(New clsBitArrayHelper(oBitArray))
                End If
            ElseIf (oBitArraycontainer.DataType = enParameterDataType.BITVECTOR Or oBitArraycontainer.DataType = enParameterDataType.GENERAL) And oBitfieldStartFWParamCommon Is oFWParamCommon Then

            End If
            iStep += 1
        Next

        Return alBitFields
    End Function

    ''' <summary>
    ''' Return list of bitarrays
    ''' </summary>
    ''' <param name="oFirmware"></param>
    ''' <param name="oFWParameterGroup"></param>
    ''' <param name="oParameterSet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Shared Function getParameterGroupBitArrays(oFirmware As clsFirmware,
                                                       oFWParameterGroup As clsFWParametergroup,
                                                       oParameterSet As clsParameterSet,
                                                       oHardwareInfo As Communication.Base.DataTypes.HardwareInfo) As List(Of clsBitArrayContainer)
        ' Recursion starts with no parent, so top-level parameters that are not COMPLEX take their
        ' array size from themselves.
        Return getParameterBitArrays(oFirmware, Nothing, oFWParameterGroup.FWParameterList, oParameterSet, oHardwareInfo)
    End Function

    ''' <summary>
    ''' Returns one container per parameter of lstBaseFWParamList, in ascending Order. A COMPLEX
    ''' parameter becomes a single Block container wrapping its children's containers.
    ''' oFWParamParent is the enclosing block, or Nothing at the top, and decides whose array size
    ''' the children use.
    ''' </summary>
    Private Shared Function getParameterBitArrays(oFirmware As clsFirmware,
                                                  oFWParamParent As clsFWParamCommon,
                                                  lstBaseFWParamList As List(Of clsFWParamCommon),
                                                  oParameterSet As clsParameterSet,
                                                  oHardwareInfo As Communication.Base.DataTypes.HardwareInfo) As List(Of clsBitArrayContainer)
        Dim alParameterBitArrays As New List(Of clsBitArrayContainer)
        Dim oParameterBitArrayContainer As clsBitArrayContainer = Nothing
        Dim iCount As Integer

        '-----------------------------------------------------------------------------------------------------
        ' sort parameter order to use hringt order pasing for creating bistream in proper order
        '-----------------------------------------------------------------------------------------------------
        Dim oFWParamSortList As New SortedList(Of Integer, clsFWParamCommon)
        For Each oFwParamCom As clsFWParamCommon In lstBaseFWParamList
            ' A duplicate Order is logged first; SortedList.Add then throws ArgumentException for
            ' the repeated key, so a duplicate stops the whole image.
            If oFWParamSortList.ContainsKey(oFwParamCom.Order) Then
                clsHandledExceptionReport.logLog(Of clsLog)("getParameterBitArrays -> FWPCom/Order " & oFwParamCom.ID & "/" & oFwParamCom.Order & vbNewLine & "FW parameter order not unique")
            End If
            oFWParamSortList.Add(oFwParamCom.Order, oFwParamCom)
        Next

        '-----------------------------------------------------------------------------------------------------
        ' loop thru parameter list and extract bitstream
        '-----------------------------------------------------------------------------------------------------
        For Each oFWParamplain As clsFWParamCommon In oFWParamSortList.Values

            'create entry for bitarray collection
            If oFWParamplain.DatatypeEn = enFWParameterType.COMPLEX Then

                '-----------------------------------------------------------------------------------------------------
                ' block creation handling
                '-----------------------------------------------------------------------------------------------------

                Dim lstBitArrayBlockParameterContainerList As New List(Of clsBitArrayContainer)

                ' Children are visited in their list order; only lists passed into this method are
                ' sorted by Order.
                For Each oChildFWParam As clsFWParamCommon In oFWParamplain.FWParamCommonList
                    If oChildFWParam.DatatypeEn = enFWParameterType.COMPLEX Then
                        'child is another block -> recursive call
                        If Not oFWParamParent Is Nothing AndAlso oFWParamParent.DatatypeEn = enFWParameterType.COMPLEX Then
                            'current block is also part of an bockparent (multdim)
                            lstBitArrayBlockParameterContainerList.AddRange(getParameterBitArrays(oFirmware, oFWParamParent, oChildFWParam.FWParamCommonList, oParameterSet, oHardwareInfo))
                        Else
                            'current block is not part of bockparent
                            Dim oOneParamList As New List(Of clsFWParamCommon)
                            oOneParamList.Add(oChildFWParam)
                            lstBitArrayBlockParameterContainerList.AddRange(getParameterBitArrays(oFirmware, oFWParamplain, oOneParamList, oParameterSet, oHardwareInfo))
                        End If
                    Else
                        '-----------------------------------------------------------------------------------------------------
                        ' block child is not a block
                        '-----------------------------------------------------------------------------------------------------
                        Try

                            Dim oContainer As clsBitArrayContainer
                            ' Plain children take the outer COMPLEX parent when there is one, else
                            ' the current block. getBitArrayContainer uses that parent's array
                            ' size for every type except GENERAL.
                            If Not oFWParamParent Is Nothing AndAlso oFWParamParent.DatatypeEn = enFWParameterType.COMPLEX Then
                                oContainer = getBitArrayContainer(oFirmware, oParameterSet, oChildFWParam, oFWParamParent, oHardwareInfo)
                            Else
                                oContainer = getBitArrayContainer(oFirmware, oParameterSet, oChildFWParam, oFWParamplain, oHardwareInfo)
                            End If

                            'Debugcode
                            If Not oContainer.Values Is Nothing Then
                                For i As Integer = 0 To oContainer.Values.Length - 1
                                Next
                            End If

                            lstBitArrayBlockParameterContainerList.Add(oContainer)
                        Catch e As exConfigurationException
                            ' The new exception names only the block's ID; the child's message is
                            ' not carried over.
                            Throw New exConfigurationException("Error: during occured processing child of parameter id " & oFWParamplain.ID.ToString())
                        End Try
                    End If
                Next

                ' The block's count follows the same choice of parent as its children.
                If Not oFWParamParent Is Nothing AndAlso oFWParamParent.DatatypeEn = enFWParameterType.COMPLEX Then
                    iCount = oFirmware.getArraySizeForParameter(oFWParamParent) ''' !!arraycount!
                Else
                    iCount = oFirmware.getArraySizeForParameter(oFWParamplain) ''' !!arraycount!
                End If

                oParameterBitArrayContainer = New clsBitArrayContainer(oFirmware, oFWParamplain, enParameterDataType.Block, iCount, lstBitArrayBlockParameterContainerList, oHardwareInfo)
            Else
                Try
                    ' oFWParamParent may be Nothing here, in which case getBitArrayContainer sizes
                    ' the parameter from itself.
                    oParameterBitArrayContainer = getBitArrayContainer(oFirmware, oParameterSet, oFWParamplain, oFWParamParent, oHardwareInfo)
                Catch exConfig As exConfigurationException
                    Throw New exConfigurationException("Error: during occured processing parameter id " & oFWParamplain.ID.ToString())
                End Try
            End If

            'Debugcode
            If Not oParameterBitArrayContainer.Values Is Nothing Then
                For i As Integer = 0 To oParameterBitArrayContainer.Values.Length - 1
                Next
            End If

            alParameterBitArrays.Add(oParameterBitArrayContainer)
        Next

        Return alParameterBitArrays
    End Function

    ''' <summary>
    ''' Encodes one parameter's values from the parameter set into a clsBitArrayContainer whose
    ''' Values holds the bit arrays. Details sit in a three-dimensional array indexed by array
    ''' element i and by x, y positions for multidimensional parameters. A ParameterTypeEn other
    ''' than BITFIELD, BITVECTOR, GENERAL or String matches no branch and returns Nothing.
    ''' </summary>
    Private Shared Function getBitArrayContainer(oFirmware As clsFirmware,
                                                 oParameterSet As clsParameterSet,
                                                 oParameterCommon As clsFWParamCommon,
                                                 oParameterParent As clsFWParamCommon,
                                                 oHardwareInfo As Communication.Base.DataTypes.HardwareInfo) As clsBitArrayContainer
        Dim iArraySize As Integer = 1
        Dim iArraySizeDetails As Integer = 0
        Dim iValue As Int64 = 0
        Dim oParameterGeneric As clsFirmwareParameterGeneric = Nothing
        Dim oBitArrayContainer As clsBitArrayContainer = Nothing

        ' A parameter with no generic entry in the set is treated as a configuration error.
        oParameterGeneric = oParameterSet.get_FW_FWParameterGenericHT(oParameterCommon.ID)

        If oParameterGeneric Is Nothing Then
            Throw New exConfigurationException("There FWParameterGeneric for FWParameterCommon id" & oParameterCommon.ID.ToString,
                                               "clsEpromImage",
                                               "getBitArrayContainer")
        End If

        ' The first dimension counts array elements. It must be at least 1 because every branch
        ' reads index 0.
        iArraySizeDetails = oParameterGeneric.ParameterSetDetailList3D.GetLength(0)

        If iArraySizeDetails < 1 Then
            Throw New exParameterdetailNotFoundException("Error: There are no parametersetdetails for parameter: " & oParameterCommon.ID.ToString)
        End If

        Dim iBitOffset As Integer = oParameterCommon.Bitoffset
        Dim iBitCount As Integer = clsFirmwareParameterGeneric.getBitCountFromParameterDescription(oParameterCommon, True)

        ' A top-level parameter or a GENERAL one uses its own array size; any other type inside a
        ' block uses the parent's.
        If oParameterParent Is Nothing Then
            iArraySize = oFirmware.getArraySizeForParameter(oParameterCommon)
        Else
            If oParameterCommon.ParameterTypeEn = enParameterDataType.GENERAL Then
                iArraySize = oFirmware.getArraySizeForParameter(oParameterCommon)
            Else
                iArraySize = oFirmware.getArraySizeForParameter(oParameterParent)
            End If
        End If

        ' A mismatch between the configured size and the available details is only logged. The
        ' loops below run over the details actually present.
        If Not iArraySize = iArraySizeDetails Then
            clsHandledExceptionReport.logLog(Of clsLog)("getBitArrayContainer -> FWPCommon (PSD-Arr/FWC-Arr) " & oParameterCommon.ID & " (" & iArraySizeDetails & "<>" & iArraySize & ")" & vbNewLine & "ArraySize of PC/FW-Parameter not correct")
        End If

        'Create parameterBitArrayContainer
        If oParameterCommon.ParameterTypeEn = enParameterDataType.BITFIELD Then
            Dim oTempBitArray(0) As BitArray

            oTempBitArray(0) = New BitArray(iArraySizeDetails)

            For i As Integer = 0 To iArraySizeDetails - 1
                If oParameterGeneric.ParameterSetDetailList3D.GetLength(0) <= i Then
                    Throw New exParameterdetailNotFoundException("There is no ParameterSetDetail for parameter id: " & oParameterCommon.ID.ToString & " at index: " & i.ToString)
                End If

                Dim oDetail As clsParameterSetDetail = CType(oParameterGeneric.ParameterSetDetailList3D.GetValue(i, 0, 0), clsParameterSetDetail)
                iValue = 0
                If oDetail IsNot Nothing Then iValue = oDetail.FirmwareValue

                If iValue < 2 Then
                    oTempBitArray(0).Set(i, iValue <> 0)
                Else
                    'ungueltiger Wert für Boolschen Parameterparameter
                End If
            Next

            ' The count is 1 because all elements share one bit array.
            oBitArrayContainer = New clsBitArrayContainer(oFirmware, oParameterCommon, enParameterDataType.BITFIELD, 1, oHardwareInfo)
            oBitArrayContainer.Values = oTempBitArray
        Else
            If oParameterCommon.ParameterTypeEn = enParameterDataType.BITVECTOR Then
                ' Without a parent only detail (0, 0, 0) is encoded, into a single
                ' Container_Size-bit array; other elements are not read.
                If oParameterParent Is Nothing Then
                    Dim oTempBitArray(0) As BitArray

                    iValue = getFirmwareValueFromParameterSetDetail(CType(oParameterGeneric.ParameterSetDetailList3D.GetValue(0, 0, 0), clsParameterSetDetail),
                                                                    oParameterCommon)

                    ' A Container_Size below 1 is rejected before a BitArray of that size is
                    ' created.
                    If oParameterCommon.Container_Size < 1 Then
                        Throw New exConfigurationException("Configuration Error: Container_Size for Parameter ID: " &
                                                           oParameterCommon.ID.ToString & " is lower then 1!")
                    End If

                    Dim oTempValueBitArray As BitArray = New BitArray(oParameterCommon.Container_Size)

                    ' Writes the value least significant bit first: bits above Container_Size are
                    ' dropped and shorter values are zero-padded.
                    clsEpromImageHelper.insertIntValueIntoBitArray(iValue, oTempValueBitArray)

                    oBitArrayContainer = New clsBitArrayContainer(oFirmware, oParameterCommon, enParameterDataType.BITVECTOR, iArraySize, oHardwareInfo)

                    oTempBitArray(0) = oTempValueBitArray
                    oBitArrayContainer.Values = oTempBitArray
                Else
                    'Bitfields
                    Dim oTempBitArray(iArraySizeDetails - 1) As BitArray
                    Dim oTempValueBitArray As BitArray

                    For i As Integer = 0 To iArraySizeDetails - 1
                        iValue = getFirmwareValueFromParameterSetDetail(CType(oParameterGeneric.ParameterSetDetailList3D.GetValue(i, 0, 0), clsParameterSetDetail),
                                                                        oParameterCommon)

                        If oParameterCommon.Container_Size < 1 Then
                            Throw New exConfigurationException("Configuration Error: Container_Size fo Parameter ID:" & oParameterCommon.ID.ToString & " is lower then 1!")
                        End If

                        oTempValueBitArray = New BitArray(oParameterCommon.Container_Size)

                        clsEpromImageHelper.insertIntValueIntoBitArray(iValue, oTempValueBitArray)
                        ' A container is built on every pass with the same arguments, but only the
                        ' one from the last pass receives Values.
                        oBitArrayContainer = New clsBitArrayContainer(oFirmware, oParameterCommon, enParameterDataType.BITVECTOR, iArraySize, oHardwareInfo)

                        oTempBitArray(i) = oTempValueBitArray
                    Next

                    oBitArrayContainer.Values = oTempBitArray
                End If
            Else
                ' Packs each value of each element and each x, y position into one
                ' Container_Size-bit array. Packing starts at Bitoffset and advances by Bitcount
                ' per value. Example: Bitoffset 2 and Bitcount 4, with one element, ArraySize_X 2
                ' and ArraySize_Y 1, put the first value in bits 2 to 5 and the second in bits 6
                ' to 9.
                If oParameterCommon.ParameterTypeEn = enParameterDataType.GENERAL Then
                    If oParameterCommon.Container_Size < 1 Then
                        Throw New exConfigurationException("Configuration Error: Container_Size for Parameter ID: " &
                                                           oParameterCommon.ID.ToString & " is lower then 1!")
                    End If

                    Dim oReturnBitArray(0) As BitArray
                    Dim oTempValueBitArray As BitArray
                    Dim iBitCountOfSingleParameter As Integer = oParameterCommon.Bitcount
                    Dim iMultiDimensionalBitCountOfSingleParameter As Integer

                    If oParameterCommon.IsMultiDimensional Then
                        iMultiDimensionalBitCountOfSingleParameter = iBitCountOfSingleParameter * oParameterCommon.ArraySize_X * oParameterCommon.ArraySize_Y
                    End If

                    oTempValueBitArray = New BitArray(iBitCountOfSingleParameter)
                    Dim iTempBitOffset As Integer = oParameterCommon.Bitoffset

                    Dim bTempParameterBitValue(iArraySizeDetails - 1) As BitArray
                    Dim oTempParameterBitArray As New BitArray(oParameterCommon.Container_Size)
                    For i As Integer = 0 To iArraySizeDetails - 1
                        'Single parameter
                        For x As Integer = 0 To oParameterCommon.ArraySize_X - 1
                            For y As Integer = 0 To oParameterCommon.ArraySize_Y - 1

                                iValue = getFirmwareValueFromParameterSetDetail(CType(oParameterGeneric.ParameterSetDetailList3D.GetValue(i, x, y), clsParameterSetDetail), oParameterCommon)

                                If oParameterCommon.Container_Size < 1 Then
                                    Throw New exConfigurationException("Configuration Error: Container_Size fo Parameter ID:" & oParameterCommon.ID.ToString & " is lower then 1!")
                                End If

                                If clsFirmwareParameterGeneric.isValueFittingBitcount(oParameterCommon, iValue, False) Then
                                    ' A fresh Bitcount-bit array for each value keeps bits of the
                                    ' previous value from leaking into this one.
                                    oTempValueBitArray = New BitArray(iBitCountOfSingleParameter)
                                    clsEpromImageHelper.insertIntValueIntoBitArray(iValue, oTempValueBitArray)
                                Else
                                    Throw New exValueIsNotFittingBitcountException("Error: Firmwareparameter ID: " & oParameterCommon.ID.ToString & " Firmwarevalue: " & iValue.ToString & " doesn't fit bitcount!")
                                End If

                                ' Advancing the offset makes the next value follow directly after
                                ' this one in the shared container.
                                clsConvert.insertBitArrayIntoContainer(oTempParameterBitArray, oTempValueBitArray, iTempBitOffset)
                                iTempBitOffset += iBitCountOfSingleParameter
                            Next

                        Next
                    Next

                    oReturnBitArray(0) = oTempParameterBitArray
                    oBitArrayContainer = New clsBitArrayContainer(oFirmware, oParameterCommon, enParameterDataType.GENERAL, iArraySize, oHardwareInfo)
                    oBitArrayContainer.Values = oReturnBitArray
                Else
                    ' Each array element gets its own BitArray, and each x, y value takes Size
                    ' bits, the bit count rounded up to whole bytes. Example: Bitcount 12 gives
                    ' Size 16. A multidimensional parameter with ArraySize_X 3 and ArraySize_Y 1
                    ' then gets 48 bits per element, with values at offsets 0, 16 and 32.
                    If oParameterCommon.ParameterTypeEn = enParameterDataType.[String] Then
                        Dim Size As Integer = getBitArraySizeForSingleParameter(oParameterCommon, True)

                        Dim iStringChars As Integer = Size
                        Dim bInsertBitsIntoBitArray As Boolean = False

                        ' Values go to rising offsets when the parameter is inside a block, is
                        ' top-level with exactly one element, or is multidimensional; otherwise
                        ' each value is written at offset 0 over the one before it.
                        If Not oParameterParent Is Nothing Then
                            bInsertBitsIntoBitArray = True
                        End If

                        If oParameterParent Is Nothing And iArraySizeDetails = 1 Then
                            bInsertBitsIntoBitArray = True
                        End If

                        If oParameterCommon.IsMultiDimensional Then
                            iStringChars = Size * oParameterCommon.ArraySize_X * oParameterCommon.ArraySize_Y
                            bInsertBitsIntoBitArray = True
                        End If

                        Dim oTempValueBitArray As New BitArray(Size)
                        Dim iTempBitOffset As Integer = 0
                        Dim oreturnBitArray(iArraySizeDetails - 1) As BitArray
                        Dim oTempParameterBitArray As New BitArray(iStringChars)

                        For i As Integer = 0 To iArraySizeDetails - 1
                            iTempBitOffset = 0
                            ' A fresh array and offset per element keep elements from sharing
                            ' bits.
                            oTempParameterBitArray = New BitArray(iStringChars)

                            'Single parameter
                            For x As Integer = 0 To oParameterCommon.ArraySize_X - 1
                                For y As Integer = 0 To oParameterCommon.ArraySize_Y - 1

                                    iValue = getFirmwareValueFromParameterSetDetail(CType(oParameterGeneric.ParameterSetDetailList3D.GetValue(i, x, y), clsParameterSetDetail), oParameterCommon)

                                    If clsFirmwareParameterGeneric.isValueFittingBitcount(oParameterCommon, iValue, False) Then
                                        oTempValueBitArray = New BitArray(Size)
                                        clsEpromImageHelper.insertIntValueIntoBitArray(iValue, oTempValueBitArray)
                                    Else
                                        Throw New exValueIsNotFittingBitcountException("Error: Firmwareparameter ID: " & oParameterCommon.ID.ToString & " Firmwarevalue: " & iValue.ToString & " doesn't fit bitcount!")
                                    End If

                                    ' IIf evaluates both arguments and returns Object, hence the
                                    ' CInt around the chosen offset.
                                    clsConvert.insertBitArrayIntoContainer(oTempParameterBitArray, oTempValueBitArray, CInt(IIf(bInsertBitsIntoBitArray, iTempBitOffset, 0)))
                                    iTempBitOffset += Size
                                Next

                            Next

                            oreturnBitArray(i) = oTempParameterBitArray
                        Next

                        oBitArrayContainer = New clsBitArrayContainer(oFirmware, oParameterCommon, enParameterDataType.[String], iArraySize, oHardwareInfo)
                        oBitArrayContainer.Values = oreturnBitArray
                    End If
                End If
            End If
        End If

        Return oBitArrayContainer
    End Function

    ''' <summary>
    ''' Reads a detail's FirmwareValue and checks it against the parameter's bit count. A Nothing
    ''' detail yields 0 without any check, so absent details encode as zero bits.
    ''' </summary>
    Private Shared Function getFirmwareValueFromParameterSetDetail(oParameterSetDetail As clsParameterSetDetail,
                                                                   oParameterCommon As clsFWParamCommon) As Int64
        Dim Value As Int64 = 0
        If Not oParameterSetDetail Is Nothing Then
            Value = oParameterSetDetail.FirmwareValue

            If Not clsFirmwareParameterGeneric.isValueFittingBitcount(oParameterCommon, Value, False) Then
                Throw New exValueIsNotFittingBitcountException("Error: Firmwareparameter ID: " & oParameterCommon.ID.ToString &
                                                               " Firmwarevalue: " & Value.ToString & " doesn't fit bitcount!")
            End If
        End If

        Return Value
    End Function

#Region "intern"
    ''' <summary>
    ''' Packs bits least significant first into Count / 8 bytes, rounded up, and formats them with
    ''' BitConverter.ToString as hyphen-separated hex pairs. Example: a 12-bit array with bits 2, 3,
    ''' 5 and 8 set gives bytes 2C and 01, so the text is 2C-01.
    ''' </summary>
    Private Shared Function getBitArrayAsByteString(oBitArray As BitArray) As String
        Try
            Dim bytes() As Byte

            If oBitArray.Count Mod 8 = 0 Then
                ReDim bytes((oBitArray.Count >> 3) - 1)
            Else
                ReDim bytes(oBitArray.Count >> 3)
            End If

            Dim tempByteIndex As Integer = 0
            Dim tempPosition As Integer = 0

            For Each bit As Boolean In oBitArray
                ' Each bit position within a byte is added once, so the sum stays between 0 and
                ' 255 and CByte cannot overflow.
                bytes(tempByteIndex) += CByte(IIf(bit, 1 << tempPosition, 0))

                If tempPosition = 7 Then
                    tempPosition = 0
                    tempByteIndex += 1
                Else
                    tempPosition += 1
                End If
            Next

            getBitArrayAsByteString = BitConverter.ToString(bytes)
        Catch exArgument As Exception
            Throw New ArgumentException(exArgument.Message)
        End Try
    End Function

    ''' <summary>
    ''' When bWholeBytes is set, rounds the parameter's bit count up to the next multiple of 8: 12
    ''' becomes 16, while 16 stays 16.
    ''' </summary>
    Private Shared Function getBitArraySizeForSingleParameter(oParameterCommon As clsFWParamCommon,
                                                              bWholeBytes As Boolean) As Integer
        getBitArraySizeForSingleParameter = clsFirmwareParameterGeneric.getBitCountFromParameterDescription(oParameterCommon, True)

        If bWholeBytes Then
            Dim iRest As Integer = getBitArraySizeForSingleParameter Mod 8

            If iRest > 0 Then
                getBitArraySizeForSingleParameter = getBitArraySizeForSingleParameter + 8 - iRest
            End If
        End If
    End Function

    Public Shared Sub printBitArrayToString(oBitArray As BitArray)
        For i As Integer = 0 To oBitArray.Length - 1
            oBitArray.Get(i)
        Next
    End Sub

    ''' <summary>
    ''' Lists the bits in index order as True or False, each followed by a space, so True, False,
    ''' True gives "True False True " with a trailing space.
    ''' </summary>
    Public Shared Function getBitArrayAsString(oBitArray As BitArray) As String
        Dim oStringBuilder As New System.Text.StringBuilder

        For i As Integer = 0 To oBitArray.Length - 1
            oBitArray.Get(i)
            oStringBuilder.Append(oBitArray.Get(i).ToString + " ")
        Next

        Return oStringBuilder.ToString
    End Function
#End Region

#End Region
End Class
End Namespace
