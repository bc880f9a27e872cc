' Lays out one firmware parameter group by computing a bit offset for every parameter, struct
' member and array element, and keeps them in clsFwParamHelper objects keyed by parameter ID. The
' constructor runs the whole layout: calcFWParameterStructureOffsetRecursivly walks each level in
' ascending Order and recurses into structs. Each leaf parameter goes to initOffset, which either
' shares the precursor's container or picks an aligned start, and then to initFwParamHelper, which
' fills the helper's offset table and returns the offset after the parameter. When the hardware
' info enables alignment, calcAlignmentParameter supplies alignments, raises MaxAlignment as a
' side effect, and the padding bytes inserted are recorded on the parameters.
Imports Garrovik.ObjectData
Imports Garrovik.Tools
Imports Garrovik.Tools.Logging
Imports Garrovik.EEPHandler
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports Garrovik.Tools.Utilities
Imports Garrovik.CommHigh

Namespace EpromImage

    Public Class clsGroupHelper
        Private oFW As clsFirmware
        Private oHWInfo As clsHardwareInfo

        Private oFwParamGroup As clsFWParametergroup
        Private oLastParameter As clsFWParamCommon
        ''' <summary>
        ''' Largest alignment in bytes seen during layout; starts at 1, raised only by
        ''' calcAlignmentParameter, and copied to the group at the end of layout.
        ''' </summary>
        Private iMaxAlignment As Integer = 1

        ''' <summary>
        ''' One helper per parameter ID. initOffset creates helpers and initFwParamHelper adds them;
        ''' regardPrecursor, initOffset and getAlignedAddressForComplexParameter look up a
        ''' precursor's helper here, so a parameter must be laid out before its successor.
        ''' </summary>
        Private dicOffset As Dictionary(Of Integer, clsFwParamHelper) = New Dictionary(Of Integer, clsFwParamHelper)
        ''' <summary>
        ''' Written at every loop step of the layout, nested struct levels included, and finally
        ''' overwritten in calcFwParameterOffset with the outer call's return value.
        ''' </summary>
        Private iBitcountForGroup As Integer = 0

        Public Sub New(ByVal oFwGroup As clsFWParametergroup, oFirmware As clsFirmware, oHardwareInfo As clsHardwareInfo)
            oFwParamGroup = oFwGroup
            oFW = oFirmware
            oHWInfo = oHardwareInfo
            ' Layout runs during construction, so every property reflects a complete layout as
            ' soon as the object exists; a duplicate Order value makes construction throw.
            Me.calcFwParameterOffset()
        End Sub

        ''' <summary>
        ''' Returns the live dictionary, not a copy, so callers see and can change the helpers
        ''' themselves.
        ''' </summary>
        Public ReadOnly Property FwParamHelper As Dictionary(Of Integer, clsFwParamHelper)
            Get
                Return Me.dicOffset
            End Get
        End Property

        Public ReadOnly Property FwParameterGroup As clsFWParametergroup
            Get
                Return Me.oFwParamGroup
            End Get
        End Property

        ''' <summary>
        ''' Setting this after construction does not rerun the layout or update the group's
        ''' MaxAlignment.
        ''' </summary>
        Public Property MaxAlignment As Integer
            Get
                Return Me.iMaxAlignment
            End Get
            Set(value As Integer)
                Me.iMaxAlignment = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing when no leaf parameter was placed; getFwGroupSize depends on it being set.
        ''' </summary>
        Public ReadOnly Property LastParameter As clsFWParamCommon
            Get
                Return Me.oLastParameter
            End Get
        End Property

        Public ReadOnly Property GroupLengthBitCount As Integer
            Get
                Return Me.iBitcountForGroup
            End Get
        End Property

        Public ReadOnly Property GroupLength As Integer
            Get
                ' Bits rounded up to whole bytes, e.g. 41 bits gives Ceiling(5.125) = 6.
                Return CType(Math.Ceiling(Me.GroupLengthBitCount / 8), Integer)
            End Get
        End Property

        Private Sub calcFwParameterOffset()
            ' The top-level call starts at bit 0 with no parent and entry index -1.
            Me.iBitcountForGroup = Me.calcFWParameterStructureOffsetRecursivly(FwParameterGroup.FWParameterList, 0)
            ' The group receives the collected maximum only when alignment is enabled; otherwise
            ' it is forced to 1.
            If oHWInfo.UseAlignment Then
                FwParameterGroup.MaxAlignment = Me.MaxAlignment
            Else
                FwParameterGroup.MaxAlignment = 1
            End If
        End Sub

        ''' <summary>
        ''' Berechnet rekursiv den Offset in Bits für jeden Parameter 
        ''' und hält die Informationen in Membervariablen fest.
        ''' </summary>
        ''' <remarks>
        ''' Struktur sind auszurichten mit dem größten größten Kriterium für die Ausrichtung.
        ''' Wenn keine Ausrichtung des Parameters gegeben ist, 
        ''' so wird der Offset bei Bedarf auf das nächste Byte angehoben.
        ''' </remarks>
        Private Function calcFWParameterStructureOffsetRecursivly(ByVal lstFWParameter As List(Of clsFWParamCommon), _
                                                                 ByVal intStartOffset As Integer, _
                                                                 Optional oParent As clsFWParamCommon = Nothing, _
                                                                 Optional intActArrayIndexRecursivly As Integer = -1) As Integer

            ' Parameters are laid out by ascending Order, not by list position; the SortedList
            ' provides that order.
            Dim lsOrderedParameter As SortedList(Of Integer, clsFWParamCommon) = New SortedList(Of Integer, clsFWParamCommon)
            ' Alignment in bytes of the most recent struct. It is reset to 1 after each non-struct
            ' parameter, so only the parameter directly after a struct is padded to that struct's
            ' alignment.
            Dim intAlign As Integer = 1
            Dim intOffset As Integer = 0
            Dim lsStrucOrderedParameter As SortedList(Of Integer, clsFWParamCommon) = Nothing
            Dim oFwParamComm, onext As clsFWParamCommon
            Dim oPrecursor As clsFWParamCommon = Nothing
            Dim oStructPrecursor As clsFWParamCommon = Nothing

            'z.B. Byte level startes every new level at 0,
            'but signature field start at n*8
            If intStartOffset > 0 Then
                intOffset = intOffset + intStartOffset
            End If

            For Each oFwParamComm In lstFWParameter
                oFwParamComm.clearPaddingByteTable()

                ' Duplicate Order values at one level abort the whole layout with
                ' exGeneralException naming the parameter ID and order.
                If Not lsOrderedParameter.ContainsKey(oFwParamComm.Order) Then
                    lsOrderedParameter.Add(oFwParamComm.Order, oFwParamComm)
                Else
                    Throw New exGeneralException("Order of parameter common is not unique for PCCommonID: " & oFwParamComm.ID.ToString() & " and order: " & oFwParamComm.Order.ToString, CType(-178, enCommunicationErrors))
                End If
            Next

            intAlign = 1

            ' oPrecursor is the previous parameter in Order at this level, Nothing for the first;
            ' it drives both container sharing in initOffset and post-struct padding.
            For i As Integer = 0 To lsOrderedParameter.Count - 1
                oFwParamComm = lsOrderedParameter.Values(i)

                If i > 0 Then
                    oPrecursor = lsOrderedParameter.Values(i - 1)
                Else
                    oPrecursor = Nothing
                End If

                ' A struct is placed as a whole: its start is aligned, then its members are laid
                ' out once per array entry of the struct, recursing into nested structs.
                If oFwParamComm.ParameterTypeEn = enParameterDataType.Struct Then
                    Dim intNewOffset As Integer = 0
                    Dim intFirstOffset As Integer
                    lsStrucOrderedParameter = New SortedList(Of Integer, clsFWParamCommon)

                    intNewOffset = 0

                    ' When the previous parameter was also a struct and its alignment is still
                    ' pending, the offset is padded first; intNewOffset keeps the inserted bytes
                    ' so they can be added to this struct's padding. E.g. if getAlignedOffset
                    ' moves 72 to 96, intNewOffset is (96 - 72) \ 8 = 3.
                    If oHWInfo.UseAlignment AndAlso intAlign > 1 _
                        AndAlso Not oPrecursor Is Nothing AndAlso oPrecursor.ParameterTypeEn = enParameterDataType.Struct Then

                        intFirstOffset = intOffset
                        intOffset = getAlignedOffset(intOffset, intAlign)
                        If intFirstOffset <> intOffset Then
                            intNewOffset = intOffset - intFirstOffset
                            intNewOffset = intNewOffset \ 8
                        End If
                    End If
                    intFirstOffset = intOffset

                    ' After a complex precursor, the offset moves to the end of that precursor's
                    ' container and then up to a multiple of 8.
                    intOffset = getAlignedAddressForComplexParameter(oPrecursor, intOffset)
                    ' Computing the struct's alignment here also raises MaxAlignment for the
                    ' group.
                    intAlign = Me.calcAlignmentParameter(oFwParamComm)

                    intOffset = getAlignedOffset(intOffset, intAlign)
                    ' Padding before the first entry goes into slot 1 of the struct's padding
                    ' table, combined with any post-struct padding from above.
                    If oHWInfo.UseAlignment Then
                        If intFirstOffset <> intOffset Then
                            Dim suppByteToPadd = (intOffset - intFirstOffset) \ 8
                            If intNewOffset > 0 Then
                                suppByteToPadd = suppByteToPadd + intNewOffset
                            End If
                            oFwParamComm.setPaddingBytes(1, suppByteToPadd)
                        ElseIf intNewOffset > 0 Then
                            oFwParamComm.setPaddingBytes(1, intNewOffset)
                        End If
                    Else
                        oFwParamComm.clearPaddingByteTable()
                    End If

                    ' Members are sorted by Order; a duplicate Order among struct members makes
                    ' SortedList.Add throw ArgumentException.
                    For Each onext In oFwParamComm.FWParamCommonList
                        onext.clearPaddingByteTable()
                        lsStrucOrderedParameter.Add(onext.Order, onext)
                    Next

                    ' Entries are counted from 1; iArrayIndex - 1 is the zero-based slot passed to
                    ' member helpers. An array size of 0 skips the members entirely and leaves
                    ' intOffset unchanged.
                    For iArrayIndex As Integer = 1 To oFW.getArraySizeForParameter(oFwParamComm)
                        Dim intSize As Integer = -1
                        Dim intBlockOffset As Integer = -1
                        Dim intNewArrayOffset As Integer

                        ' Entries after the first are realigned to the struct's alignment; padding
                        ' for entry k (counted from 1) goes into padding slot k, matching slot 1
                        ' used for the first entry.
                        If iArrayIndex - 1 > 0 Then
                            intFirstOffset = intOffset
                            intOffset = getAlignedOffset(intOffset, intAlign)

                            'falls die alignierung dafür gesorgt hat, dass die Struktur nun auf ein neues Offset
                            'gestartet wird, werden diese Daten dem Struct hinzugefügt, sodass dieser auswerten
                            'kann, dass und in wie weit die Struktur alignmentbedingt ausgerichtet wird.
                            If oHWInfo.UseAlignment Then
                                ' Structs of bit fields are still realigned but record no padding
                                ' for later entries.
                                If intFirstOffset <> intOffset AndAlso oFwParamComm.IsStructOfBitField = False Then
                                    intNewArrayOffset = (intOffset - intFirstOffset) \ 8
                                    oFwParamComm.setPaddingBytes(iArrayIndex - 1 + 1, intNewArrayOffset)
                                End If
                            End If
                        End If

                        ' Start of the current entry, used below to stretch the entry to at least
                        ' the last member's container size.
                        intBlockOffset = intOffset

                        For i2 As Integer = 0 To lsStrucOrderedParameter.Count - 1
                            onext = lsStrucOrderedParameter.Values(i2)
                            If i2 > 0 Then
                                oStructPrecursor = lsStrucOrderedParameter.Values(i2 - 1)
                            Else
                                oStructPrecursor = Nothing
                            End If
                            If onext.ParameterTypeEn = enParameterDataType.Struct Then
                                ' A nested struct recurses with this struct as parent and the
                                ' current zero-based entry, and the call returns the offset after
                                ' the nested struct.
                                intOffset = calcFWParameterStructureOffsetRecursivly(onext.FWParamCommonList, intOffset, oFwParamComm, iArrayIndex - 1)
                            Else
                                Dim intCorrectedBaseOffset As Integer
                                Dim intUncorrectedBaseOffset As Integer

                                intUncorrectedBaseOffset = intOffset
                                intFirstOffset = intOffset

                                ' initOffset returns the offset after the member and reports
                                ' through its ByRef argument the start it actually used, from
                                ' which the member's padding is derived.
                                intOffset = Me.initOffset(intUncorrectedBaseOffset, oStructPrecursor, onext, oFwParamComm, iArrayIndex - 1, intCorrectedBaseOffset)

                                'zaehle die Padding-Bytes durch die Ausrichtung, welche aus der Korrigierten Baseoffset resultieren raus
                                'im Vergleich zur unkorrigierten BaseOffset, falls Strukturen verwendet werden.
                                If (onext.ParameterTypeEn <> enParameterDataType.Complex_Parameter) And (onext.ParameterTypeEn <> enParameterDataType.ComplexArrayParameter) Then
                                    If oHWInfo.UseAlignment Then
                                        If intCorrectedBaseOffset <> intFirstOffset Then
                                            Dim intPaddingBytes As Integer

                                            intPaddingBytes = (intCorrectedBaseOffset - intFirstOffset) \ 8
                                            onext.setPaddingBytes(iArrayIndex - 1 + 1, intPaddingBytes)
                                        End If
                                    End If
                                End If
                                ' Remembers the most recently placed leaf parameter;
                                ' getFwGroupSize reads its helper.
                                oLastParameter = onext
                            End If

                            'letzes Structelement
                            intSize = onext.Container_Size
                        Next

                        ' intSize holds the container size of the member last in Order, and the
                        ' entry is stretched to at least that size; e.g. an entry starting at 64
                        ' whose members end at 72 with a last container size of 16 ends at 80.
                        ' With no members intSize stays -1 and nothing changes.
                        If intOffset < intBlockOffset + intSize Then
                            intOffset = intBlockOffset + intSize
                        End If

                        intOffset = getByteAlignedAddress(intOffset)
                    Next
                Else
                    ' A non-struct parameter pads after a preceding struct as above, is placed
                    ' through initOffset with this level's parent and entry index, and records the
                    ' resulting padding in slot 1.
                    Dim intNewOffset As Integer = 0
                    Dim intFirstOffset As Integer
                    Dim intCorrectedBaseOffset As Integer
                    Dim intUncorrectedBaseOffset As Integer

                    If oHWInfo.UseAlignment AndAlso intAlign > 1 _
                        AndAlso Not oPrecursor Is Nothing AndAlso oPrecursor.ParameterTypeEn = enParameterDataType.Struct Then

                        intFirstOffset = intOffset
                        intOffset = getAlignedOffset(intOffset, intAlign)
                        If intFirstOffset <> intOffset Then
                            intNewOffset = intOffset - intFirstOffset
                            intNewOffset = intNewOffset \ 8
                        End If
                    End If

                    intUncorrectedBaseOffset = intOffset
                    getByteAlignedAddress(intUncorrectedBaseOffset)

                    intCorrectedBaseOffset = intOffset
                    ' At the top level slot 0 and no parent are used; inside a struct the caller's
                    ' parent and entry index decide which slot of the member's table is written.
                    If oParent Is Nothing Then
                        intOffset = Me.initOffset(intOffset, oPrecursor, oFwParamComm, Nothing, 0, intCorrectedBaseOffset)
                    Else
                        intOffset = Me.initOffset(intOffset, oPrecursor, oFwParamComm, oParent, intActArrayIndexRecursivly, intCorrectedBaseOffset)
                    End If

                    'zaehle die Padding-Bytes durch die Ausrichtung, welche aus der Korrigierten Baseoffset resultieren raus
                    'im Vergleich zur unkorrigierten BaseOffset, falls Strukturen verwendet werden.
                    If oHWInfo.UseAlignment Then
                        ' The padding is the distance in whole bytes from the offset before
                        ' initOffset to the start it chose, plus any post-struct padding; e.g. 40
                        ' to 64 bits gives (64 - 40) \ 8 = 3 bytes.
                        If intUncorrectedBaseOffset <> intCorrectedBaseOffset Then
                            Dim intPaddingBytes As Integer

                            intPaddingBytes = (intCorrectedBaseOffset - intUncorrectedBaseOffset) \ 8
                            If intNewOffset > 0 Then
                                intPaddingBytes = intPaddingBytes + intNewOffset
                            End If
                            If intPaddingBytes > 0 Then
                                oFwParamComm.setPaddingBytes(1, intPaddingBytes)
                            End If
                        ElseIf intNewOffset > 0 Then
                            oFwParamComm.setPaddingBytes(1, intNewOffset)
                        End If
                    End If
                    getByteAlignedAddress(intOffset)
                    oLastParameter = oFwParamComm
                    intAlign = 1
                End If

                ' letztes endet, dass die Gruppe in Byte endet
                Me.iBitcountForGroup = getByteAlignedAddress(intOffset)
            Next
            ' With alignment enabled, the level's end is passed through getAlignedOffset with
            ' MaxAlignment, the group-wide maximum so far rather than one computed for this level
            ' alone.
            If oHWInfo.UseAlignment Then
                Dim intFirstOffset As Integer
                Dim intPadding As Integer

                intOffset = getByteAlignedAddress(intOffset)
                intFirstOffset = intOffset
                intOffset = getAlignedOffset(intOffset, Me.MaxAlignment)
                If intFirstOffset <> intOffset Then
                    intPadding = (intOffset - intFirstOffset) \ 8
                End If
            End If

            ' The caller uses the result as its next offset when this level is a nested struct,
            ' and as the group's bit count at the top level.
            Return getByteAlignedAddress(intOffset)
        End Function

        ''' <summary>
        ''' Chooses the start of one leaf parameter and fills its helper. If regardPrecursor allows
        ''' sharing, the parameter reuses the precursor's struct start point and keeps iOffset;
        ''' otherwise the offset passes through getByteAlignedAddress and then getAlignedOffset with
        ''' the parameter's own alignment, and that start is returned through iCorrectedBaseOffset.
        ''' An existing helper is reused, which happens for struct members laid out once per struct
        ''' entry.
        ''' </summary>
        Private Function initOffset(ByVal iOffset As Integer, _
                                    ByVal oPrecursor As clsFWParamCommon, _
                                    ByVal oFwParam As clsFWParamCommon, _
                                    ByVal oParent As clsFWParamCommon, _
                                    ByVal iArrayIndex As Integer, _
                                    ByRef iCorrectedBaseOffset As Integer) As Integer

            Dim oFwComHlp As clsFwParamHelper = Nothing
            Dim iStructOffset As Integer = 0
            iCorrectedBaseOffset = iOffset


            If Me.dicOffset.ContainsKey(oFwParam.ID) Then
                oFwComHlp = dicOffset(oFwParam.ID)
            Else
                ' A new helper is not yet in dicOffset; initFwParamHelper adds it.
                oFwComHlp = New clsFwParamHelper(oFW, _
                                                 oFwParam, _
                                                 oParent)
                oFwComHlp.FwParametergroup = Me.FwParameterGroup
            End If

            If regardPrecursor(oPrecursor, oFwParam) Then
                ' regardPrecursor only returns True when the precursor's helper is in dicOffset,
                ' so this lookup succeeds; the shared start point is copied to position 0 of this
                ' helper.
                iStructOffset = dicOffset(oPrecursor.ID).getStructStartPoint(0)
                oFwComHlp.setStructStartPoint(0, iStructOffset)
            Else
                Dim intAlign As Integer

                iStructOffset = iOffset
                iOffset = getByteAlignedAddress(iOffset)
                intAlign = Me.calcAlignmentParameter(oFwParam)
                iOffset = getAlignedOffset(iOffset, intAlign)

                iCorrectedBaseOffset = iOffset
                oFwComHlp.setStructStartPoint(0, iOffset)
            End If

            ' The value returned is the offset just after this parameter's last element.
            Return initFwParamHelper(oFwComHlp, iOffset, iArrayIndex, oParent)
        End Function

        ''' <summary>
        ''' Ermittelt das größte Alignment kriterium für den Parameter.
        ''' Das Ergebniss ist als Byte zu verstehen also z.B. 1 und 4 und NICHT 8 oder 32
        ''' </summary>
        ''' <param name="oFwParam"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function calcAlignmentParameter(ByVal oFwParam As clsFWParamCommon) As Integer
            Dim intMax As Integer = 1
            Dim intAlign As Integer = 1
            Dim lstFWParameter As List(Of clsFWParamCommon)

            ' Without hardware alignment the result is 1 and MaxAlignment is left unchanged.
            If Me.oHWInfo.UseAlignment Then
                ' Kriterien der Parametergruppe selbst mit waehlen
                If oFwParam.ParameterTypeEn = enParameterDataType.Struct Then
                    If oFwParam.HasAlignment AndAlso oFwParam.Alignment > intMax Then
                        intMax = oFwParam.Alignment
                    End If
                    If oFwParam.Alignment > intAlign Then
                        intAlign = oFwParam.Alignment
                    End If
                End If

                lstFWParameter = New List(Of clsFWParamCommon)

                ' map Struct auf die größe des größten Members 
                ' durch Aufruf von calcAlignmentParameter mit einem struct_parameter als Parameter
                ' wird rekursiv der Align-Parameter ermittelt.
                If oFwParam.ParameterTypeEn = enParameterDataType.Struct Then
                    lstFWParameter = oFwParam.FWParamCommonList
                Else
                    lstFWParameter.Add(oFwParam)
                End If

                ' Each member contributes its explicit alignment and a size-based one: the bit
                ' count in bytes for integers, the container size and ArraySize(oFW) for integer
                ' arrays, the container size and bit count for complex types; nested structs
                ' recurse. Any other type is only logged and contributes nothing.
                For Each oFwMember As clsFWParamCommon In lstFWParameter
                    If oFwMember.HasAlignment AndAlso oFwMember.Alignment > intMax Then
                        intMax = oFwMember.Alignment
                    End If

                    Select Case oFwMember.ParameterTypeEn
                        Case enParameterDataType.Struct
                            Dim intAlignStruct As Integer = Me.calcAlignmentParameter(oFwMember)
                            If intAlignStruct > intMax Then
                                intMax = intAlignStruct
                            End If
                        Case enParameterDataType.Integer_Parameter
                            Dim intAlignLocal As Integer
                            intAlignLocal = calcNumberOfBytesFromBitCount(oFwMember.Bitcount)
                            If intAlignLocal > intMax Then
                                intMax = intAlignLocal
                            End If
                        Case enParameterDataType.IntegerArrayParameter
                            Dim intAlignContainer As Integer
                            Dim intAlignLocal As Integer
                            If oFwMember.Container_Size > 0 Then
                                intAlignContainer = calcNumberOfBytesFromBitCount(oFwMember.Container_Size)
                                If intAlignContainer > intMax Then
                                    intMax = intAlignContainer
                                End If
                            End If
                            intAlignLocal = calcNumberOfBytesFromBitCount(oFwMember.ArraySize(oFW))
                            If intAlignLocal > intMax Then
                                intMax = intAlignLocal
                            End If
                        Case enParameterDataType.Complex_Parameter, enParameterDataType.ComplexArrayParameter
                            Dim intAlignContainer As Integer
                            Dim intAlignLocal As Integer
                            If oFwMember.Container_Size > 0 Then
                                intAlignContainer = calcNumberOfBytesFromBitCount(oFwMember.Container_Size)
                                If intAlignContainer > intMax Then
                                    intMax = intAlignContainer
                                End If
                            End If
                            intAlignLocal = calcNumberOfBytesFromBitCount(oFwMember.Bitcount)
                            If intAlignLocal > intMax Then
                                intMax = intAlignLocal
                            End If
                        Case Else
                            clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("Wrong parameter type defined for FWCommID: " & CStr(oFwMember.ID))
                    End Select
                Next

                ' E.g. members giving 8 with AlignmentLimit 4 yield 4, but a struct whose own
                ' Alignment is 8 still returns 8.
                If intMax > oHWInfo.AlignmentLimit Then
                    intMax = oHWInfo.AlignmentLimit
                End If

                If intAlign > intMax Then
                    intMax = intAlign
                End If

                ' The group-wide maximum is raised here as a side effect, which the end of the
                ' recursive layout and calcFwParameterOffset both read.
                If Me.MaxAlignment < intMax Then
                    Me.MaxAlignment = intMax
                End If
            End If

            Return intMax
        End Function

        Private Function calcAlignmentParameter_old(ByVal oFwParam As clsFWParamCommon) As Integer
            Dim intMax As Integer = 1
            Dim lstFWParameter As List(Of clsFWParamCommon)

            If Me.oHWInfo.UseAlignment Then
                ' Kriterien der Parametergruppe selbst mit waehlen
                If oFwParam.ParameterTypeEn = enParameterDataType.Struct AndAlso oFwParam.HasAlignment AndAlso oFwParam.Alignment > intMax Then
                    intMax = oFwParam.Alignment
                End If

                lstFWParameter = New List(Of clsFWParamCommon)

                ' map Struct auf die größe des größten Members 
                ' durch Aufruf von calcAlignmentParameter mit einem struct_parameter als Parameter
                ' wird rekursiv der Align-Parameter ermittelt.
                If oFwParam.ParameterTypeEn = enParameterDataType.Struct Then
                    lstFWParameter = oFwParam.FWParamCommonList
                Else
                    lstFWParameter.Add(oFwParam)
                End If

                For Each oFwMember As clsFWParamCommon In lstFWParameter
                    If oFwMember.HasAlignment AndAlso oFwMember.Alignment > intMax Then
                        intMax = oFwMember.Alignment
                    End If

                    Select Case oFwMember.ParameterTypeEn
                        Case enParameterDataType.Struct
                            Dim intAlignStruct As Integer = Me.calcAlignmentParameter(oFwParam)
                            If intAlignStruct > intMax Then
                                intMax = intAlignStruct
                            End If
                        Case enParameterDataType.Integer_Parameter
                            Dim intAlignLocal As Integer
                            intAlignLocal = calcNumberOfBytesFromBitCount(oFwMember.Bitcount)
                            If intAlignLocal > intMax Then
                                intMax = intAlignLocal
                            End If
                        Case enParameterDataType.IntegerArrayParameter
                            Dim intAlignContainer As Integer
                            Dim intAlignLocal As Integer
                            If oFwMember.Container_Size > 0 Then
                                intAlignContainer = calcNumberOfBytesFromBitCount(oFwMember.Container_Size)
                                If intAlignContainer > intMax Then
                                    intMax = intAlignContainer
                                End If
                            End If
                            intAlignLocal = calcNumberOfBytesFromBitCount(oFwMember.ArraySize(oFW))
                            If intAlignLocal > intMax Then
                                intMax = intAlignLocal
                            End If
                        Case enParameterDataType.Complex_Parameter, enParameterDataType.ComplexArrayParameter
                            Dim intAlignContainer As Integer
                            Dim intAlignLocal As Integer
                            If oFwMember.Container_Size > 0 Then
                                intAlignContainer = calcNumberOfBytesFromBitCount(oFwMember.Container_Size)
                                If intAlignContainer > intMax Then
                                    intMax = intAlignContainer
                                End If
                            End If
                            intAlignLocal = calcNumberOfBytesFromBitCount(oFwMember.Bitcount)
                            If intAlignLocal > intMax Then
                                intMax = intAlignLocal
                            End If
                        Case Else
                            clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("Wrong parameter type defined for FWCommID: " & CStr(oFwMember.ID))
                    End Select
                Next

                If Me.MaxAlignment < intMax Then
                    Me.MaxAlignment = intMax
                End If
            End If

            Return intMax
        End Function

        ''' <summary>
        ''' Registers the helper in dicOffset if new, then writes one offset per element into its
        ''' table starting at iOffset and advancing by the element width; returns the offset after
        ''' the last element written.
        ''' </summary>
        Private Function initFwParamHelper(ByVal oFwComHlp As clsFwParamHelper, ByVal iOffset As Integer, ByVal iArrayIndex As Integer, ByVal oParent As clsFWParamCommon) As Integer
            Dim iArrayEntrys As Integer = 0
            Dim iNewOffset As Integer
            Dim i As Integer

            ' DictionaryEintrag zum Parameter uebertragen
            If Not Me.dicOffset.ContainsKey(oFwComHlp.FwParameterCommon.ID) Then
                Me.dicOffset.Add(oFwComHlp.FwParameterCommon.ID, oFwComHlp)
            End If

            oFwComHlp.getSuccessorOffset()
            ' Berechne Arraygroesse fuer den Parameter
            If oParent Is Nothing Then
                iArrayEntrys = oFwComHlp.ArraySize
            Else
                If oFwComHlp.FwParameterCommon.ParameterTypeEn = enParameterDataType.ComplexArrayParameter Then
                    iArrayEntrys = oFwComHlp.ArraySize
                Else
                    iArrayEntrys = 1
                End If
            End If

            iNewOffset = iOffset
            ' With zero entries nothing is written and iOffset is returned unchanged.
            If iArrayEntrys >= 1 Then
                Select Case oFwComHlp.FwParameterCommon.ParameterTypeEn
                    ' Integer arrays advance by 1 per entry and write slot i at X and Y index 0,
                    ' regardless of iArrayIndex.
                    Case enParameterDataType.IntegerArrayParameter
                        For i = 0 To iArrayEntrys - 1
                            'Space at Level 1 between each parameter
                            oFwComHlp.setOffset(i, 0, 0, iNewOffset)
                            iNewOffset += 1
                        Next
                    ' Complex entries are packed back to back by Bitcount, e.g. start 32, Bitcount
                    ' 5 and 3 entries give 32, 37, 42 and return 47.
                    Case enParameterDataType.Complex_Parameter
                        For i = 0 To iArrayEntrys - 1
                            ' At the top level the loop counter is the array slot.
                            If oParent Is Nothing Then
                                iArrayIndex = i
                            End If
                            'no space at Level 1 between each parameter because of bitoffset
                            oFwComHlp.setOffset(iArrayIndex, 0, 0, iNewOffset)
                            iNewOffset += oFwComHlp.Bitcount
                        Next
                    ' Each entry fills its X and Y cells in X-major order, advancing by Bitcount
                    ' per cell, e.g. ArraySize_X 2, ArraySize_Y 3 and Bitcount 4 starting at 0
                    ' write six cells from 0 to 20 and return 24.
                    Case enParameterDataType.ComplexArrayParameter
                        'no space at Level 1 between each parameter because of bitoffset
                        For iX = 0 To iArrayEntrys - 1
                            ' At the top level the loop counter is the array slot.
                            If oParent Is Nothing Then
                                iArrayIndex = iX
                            End If

                            If oFwComHlp.FwParameterCommon.ArraySize_X > 0 Then

                                For iY = 0 To oFwComHlp.FwParameterCommon.ArraySize_X - 1
                                    If oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                                        For iZ = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                            oFwComHlp.setOffset(iArrayIndex, iY, iZ, iNewOffset)
                                            iNewOffset += oFwComHlp.Bitcount
                                        Next
                                    Else
                                        oFwComHlp.setOffset(iArrayIndex, iY, 0, iNewOffset + oFwComHlp.Bitcount)
                                        iNewOffset += oFwComHlp.Bitcount
                                    End If
                                Next
                            Else
                                If oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                                    For iZ = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                        oFwComHlp.setOffset(iArrayIndex, 0, iZ, iNewOffset + oFwComHlp.Bitcount)
                                        iNewOffset += oFwComHlp.Bitcount
                                    Next

                                Else
                                    oFwComHlp.setOffset(iArrayIndex, 0, 0, iNewOffset)
                                    iNewOffset += oFwComHlp.Bitcount
                                End If
                            End If
                        Next

                    ' Each entry's cells follow the previous entry's, e.g. 2 entries, ArraySize_X
                    ' 3, ArraySize_Y 0 and Bitcount 8 from 16 give entry 0 at 16, 24, 32 and entry
                    ' 1 at 40, 48, 56, returning 64.
                    Case enParameterDataType.Integer_Parameter
                        For j As Integer = 0 To iArrayEntrys - 1
                            ' Struktur, keine Eltern und mehrdimesionales Array
                            'Space at Level 0 between each parameter
                            If oParent Is Nothing Then
                                iArrayIndex = j
                            End If

                            If oFwComHlp.FwParameterCommon.ArraySize_X > 0 Then

                                For iX = 0 To oFwComHlp.FwParameterCommon.ArraySize_X - 1
                                    If oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                                        For iY = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                            oFwComHlp.setOffset(iArrayIndex, iX, iY, iNewOffset)
                                            iNewOffset += oFwComHlp.Bitcount
                                        Next
                                    Else
                                        oFwComHlp.setOffset(iArrayIndex, iX, 0, iNewOffset)
                                        iNewOffset += oFwComHlp.Bitcount
                                    End If
                                Next
                            Else
                                If oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                                    For iY = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                        oFwComHlp.setOffset(iArrayIndex, 0, iY, iNewOffset + oFwComHlp.Bitcount)
                                        iNewOffset += oFwComHlp.Bitcount
                                    Next

                                Else
                                    oFwComHlp.setOffset(iArrayIndex, 0, 0, iNewOffset)
                                    iNewOffset += oFwComHlp.Bitcount
                                End If

                            End If
                        Next
                End Select
            End If

            Return iNewOffset
        End Function

        ''' <summary>
        ''' Decides whether a complex parameter shares its precursor's container. It requires the
        ''' precursor's helper in dicOffset, matching kinds (helper type code 2 with
        ''' Complex_Parameter or 5 with ComplexArrayParameter), equal container sizes, and Bitoffset
        ''' + Bitcount within Container_Size. A bit offset overlapping the precursor is only logged,
        ''' not rejected. E.g. container 16, Bitoffset 8, Bitcount 8 fits; Bitcount 9 does not.
        ''' </summary>
        Private Function regardPrecursor(ByVal oPrecursor As clsFWParamCommon, _
                                         ByVal oFwParam As clsFWParamCommon) As Boolean

            Dim bolResult As Boolean = False
            Dim oFwComHlp As clsFwParamHelper = Nothing

            If Not oPrecursor Is Nothing Then
                If Me.dicOffset.ContainsKey(oPrecursor.ID) Then
                    oFwComHlp = Me.dicOffset(oPrecursor.ID)
                    'nur bei gleicher Parametertype und Containersize darf  ein precursor regarded werden
                    If (((oFwComHlp.ParameterType = 2) And ((oFwParam.ParameterTypeEn = enParameterDataType.Complex_Parameter))) Or ((oFwComHlp.ParameterType = 5) And (oFwParam.ParameterTypeEn = enParameterDataType.ComplexArrayParameter))) Then
                        If oFwComHlp.ContainerSize = oFwParam.Container_Size Then
                            If oFwComHlp.ContainerOffset + oFwComHlp.Bitcount > oFwParam.Bitoffset Then
                                'wrong offset
                                clsHandledExceptionReport.logLog(Of Garrovik.Logging.clsLog)("clsGroupHelper->initOffset->Offset of parameter " & oFwParam.ID.ToString & " is wrong, because it is lower than bitoffset of precursor")
                            End If
                            'andererseits, wenn ein Offset des Folgeparameters die Containersize erhält dann muss der Groupoffset um eine 
                            'containersize erhöht werden. Zusätzlich muss die Container-Offset bei Schleife = 0 bleiben
                            If oFwParam.Bitoffset + oFwParam.Bitcount <= oFwParam.Container_Size Then
                                bolResult = True
                            End If

                        End If

                    End If

                Else
                    bolResult = False
                End If

            Else
                bolResult = False
            End If

            Return bolResult
        End Function

        ''' <summary>
        ''' liefert für escape Seqence und bit_array Startaddress und EndAdress korrekt abgegrenzt (auf zulässige Wortgrenze)
        ''' </summary>
        ''' <returns></returns>
        Private Function getAlignedAddressForComplexParameter(oPrecursor As clsFWParamCommon, iOffset As Integer) As Integer
            Dim iModulus As Integer
            Dim iAlignedOffset As Integer = 0
            ' After a complex precursor, the offset goes back from the precursor's end to its
            ' container start and forward by one container: iOffset - Bitcount - Bitoffset +
            ' Container_Size, e.g. 40 - 4 - 4 + 16 = 48.
            If oPrecursor IsNot Nothing AndAlso (oPrecursor.ParameterTypeEn = enParameterDataType.Complex_Parameter Or oPrecursor.ParameterTypeEn = enParameterDataType.ComplexArrayParameter) Then
                Dim FwComHlpPrecursor As clsFwParamHelper = Me.dicOffset.Item(oPrecursor.ID)

                iOffset = iOffset - oPrecursor.Bitcount - oPrecursor.Bitoffset + oPrecursor.Container_Size
            End If

            ' Rounds up to a multiple of 8: 50 becomes 56, 48 stays 48.
            iModulus = (iOffset) Mod 8
            If iModulus > 0 Then
                iAlignedOffset = iOffset + 8 - iModulus
            Else
                iAlignedOffset = iOffset
            End If
            Return iAlignedOffset
        End Function

        ''' <summary>
        ''' Returns the successor offset in bits of the last placed leaf parameter; with
        ''' LastParameter Nothing the ID access raises NullReferenceException.
        ''' </summary>
        Public Function getFwGroupSize() As Integer
            Dim clsComHelper As clsFwParamHelper
            clsComHelper = Me.dicOffset.Item(Me.LastParameter.ID)
            Return clsComHelper.getSuccessorOffset
        End Function

        Private Function getOffset(ByVal oPreFwComHlp As clsFwParamHelper, ByVal oFwParam As clsFWParamCommon) As Integer
            Dim iAlignedOffset As Integer = 0 'wird mit abgelegt, falls die nächste parameter nicht mehr in den "Alignment-Bereich hineinfallen
            Dim iOffset As Integer = 0
            Dim iModulus As Integer
            If Not oPreFwComHlp Is Nothing Then
                iOffset = oPreFwComHlp.getSuccessorOffset()
                iModulus = iOffset Mod 8
                If iModulus > 0 Then
                    iAlignedOffset = iOffset + 8 - iModulus
                Else
                    iAlignedOffset = iOffset
                End If
            Else
                iAlignedOffset = 0
            End If

            Return iAlignedOffset
        End Function

    End Class

End Namespace
