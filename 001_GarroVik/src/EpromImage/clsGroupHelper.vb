' Lays out one firmware parameter group as a bit-level image and records every parameter's
' position in it. The constructor sorts the parameters by Order and walks them, recursing into
' COMPLEX (structure) parameters. Each parameter gets a clsFwParamHelper, kept in a dictionary by
' ID, that holds the bit offset of each of its elements. initOffset and regardPrecursor decide
' whether a bitfield or PCC parameter shares its precursor's container or starts at a new byte-
' and type-aligned position, and initFwParamHelper then writes the element offsets. When the
' hardware uses alignment, calcAlignmentParameter derives alignments up to the hardware limit and
' raises MaxAlignment, and padding bytes are stored on the parameters. The group length is fixed
' once the constructor returns.
Option Strict On

Imports GarroVik.Communication.Base.DataTypes
Imports GarroVik.ObjectData
Imports GarroVik.Tools.Utilities
Imports GarroVik.Tools.FastReflection
Imports GarroVik.Tools.Logging
Imports GarroVik.Tools
Imports GarroVik.CommHigh
Imports GarroVik.CommHigh.User

Namespace EpromImage
Public Class clsGroupHelper
    Private oFW As clsFirmware
    ''' <summary>
    ''' Its UseAlignment flag switches every alignment and padding step on or off, and its
    ''' AlignmentLimit caps derived alignments.
    ''' </summary>
    Private oHWInfo As HardwareInfo
    Private oFwParamGroup As clsFWParametergroup
    ''' <summary>
    ''' Last non-complex parameter laid out, across all recursion levels. The end of each recursive
    ''' pass uses it to decide whether to pad to MaxAlignment.
    ''' </summary>
    Private oLastParameter As clsFWParamCommon
    ''' <summary>
    ''' Starts at 1 and only grows, through calcAlignmentParameter. It is written back to the group
    ''' at the end of the calculation.
    ''' </summary>
    Private iMaxAlignment As Integer = 1
    ''' <summary>
    ''' Keyed by parameter ID. When a child of a structure array is met again for a later element,
    ''' its existing helper is reused, so each element's offset lands in the same helper.
    ''' </summary>
    Private dicOffset As New Dictionary(Of Integer, clsFwParamHelper)
    'Die Länge der Gruppe in bits soll nicht aus der letzten Position bestimmt werden, 
    'da noch Padding berücksichtigt wird welches aus der Offsetangabe nicht hervor geht.
    Private iBitcountForGroup As Integer = 0
    ''' <summary>
    ''' Set only while the first parameter is handled with a positive absolute start offset. It is
    ''' added, in bits, to the group length.
    ''' </summary>
    Private _StartPaddingByte As Integer = 0

    ''' <summary>
    ''' Konstruktur für eine Gruppenhelper-Objekt. Dabei wird in einer WHILE-Schleife über alle Parameter 
    ''' der Offset und das Alignment berechnet. 
    ''' </summary>
    ''' <param name="oFwGroup">Parametergruppe</param>
    ''' <param name="oFirmware">Firmware für das Parameter bestimmt werden</param>
    ''' <param name="oHardwareInfo">Eigenschaften der Hardware</param>
    ''' <param name="iAbsoluteStartOffset">Offset der Gruppe</param>
    Public Sub New(ByVal oFwGroup As clsFWParametergroup, ByVal oFirmware As clsFirmware, ByVal oHardwareInfo As HardwareInfo, Optional ByVal iAbsoluteStartOffset As Integer = 0)
        ' All layout work happens here. The properties only report results computed by this call.
        oFwParamGroup = oFwGroup
        oFW = oFirmware
        oHWInfo = oHardwareInfo
        calcFwParameterOffset(iAbsoluteStartOffset)
    End Sub

    Public ReadOnly Property FwParamHelper As Dictionary(Of Integer, clsFwParamHelper)
        Get
            Return dicOffset
        End Get
    End Property

    Public ReadOnly Property FwParameterGroup As clsFWParametergroup
        Get
            Return oFwParamGroup
        End Get
    End Property

    Public Property MaxAlignment As Integer
        Get
            Return iMaxAlignment
        End Get
        Set(value As Integer)
            iMaxAlignment = value
        End Set
    End Property

    Public ReadOnly Property LastParameter As clsFWParamCommon
        Get
            Return oLastParameter
        End Get
    End Property

    Public Property StartPaddingByte As Integer
        Get
            Return _StartPaddingByte
        End Get
        Set(value As Integer)
            _StartPaddingByte = value
        End Set
    End Property

    Public ReadOnly Property GroupLengthBitCount As Integer
        Get
            Return iBitcountForGroup
        End Get
    End Property

    ''' <summary>
    ''' Rounds the bit length up to whole bytes. Example: 13 bits gives 2.
    ''' </summary>
    Public ReadOnly Property GroupLength As Integer
        Get
            Return CInt(Math.Ceiling(GroupLengthBitCount / 8))
        End Get
    End Property

    ''' <summary>
    ''' Ermittelt die Länge der Gruppe und den Offset zu den jeweiligen Parametern.
    ''' </summary>
    ''' <param name="iAbsoluteStartOffset">Offset der Gruppe in der Zielgruppe (bei Umrechnung für eine Gruppe kann die Parameter einer Gruppe von den Offsetwerten der Couterpart profitieren</param>
    ''' <remarks>I-19133</remarks>
    Private Sub calcFwParameterOffset(Optional ByVal iAbsoluteStartOffset As Integer = 0)
        'Der Startwert muss 0 sein, da jeder parameter in Bit ausgerichtet seinen Offset hat und noch ggf. mit Padding-
        'byets aufgefüllte wird. 
        iBitcountForGroup = calcFWParameterStructureOffsetRecursivly(FwParameterGroup.FWParameterList, 0, iAbsoluteStartOffset) + (StartPaddingByte * 8)

        'Hier wurde aus der Gruppe heraus das Alignment des Kindes über die Eigenschaft zum übergeordneten
        'Objekt weitergegeben.
        If Me.oHWInfo.UseAlignment Then
            ' Stores the alignment on the group object. A later calculation for the same group
            ' with an absolute start offset reads it back there to derive the start padding.
            FwParameterGroup.MaxAlignment = MaxAlignment
        Else
            FwParameterGroup.MaxAlignment = 1
        End If
    End Sub

    'Aus stGREXML_Calculated wurde die private Methode getFWParameterStructureOffsetRecursivly kopiert.
    ''' <summary>
    ''' Besraget den Achtungstext der Routine getFWParameterStructureOffsetRecursivly.
    ''' </summary>
    ''' <param name="lstFWParameter">Liste der Parameter für dessen Offset berechnet werden soll.</param>
    ''' <param name="intStartOffset">Der Startoffset der Parameterliste. Der Startoffset kann bei rekursiven Aufruf auch ein Bitwert sein.</param>
    ''' <param name="oParent">Das übergeordnete Parameterobjekt.</param>
    ''' <returns>Liefert den Offset nach Abarbeitung der Parameterliste </returns>
    ''' <remarks>Iss: 6015</remarks>
    Private Function calcFWParameterStructureOffsetRecursivly(ByVal lstFWParameter As List(Of clsFWParamCommon), ByVal intStartOffset As Integer, _
                                                              Optional ByVal iAbsoluteStartOffset As Integer = 0, _
                                                              Optional ByVal oParent As clsFWParamCommon = Nothing, _
                                                              Optional ByVal intActArrayIndexRecursivly As Integer = -1) As Integer
        ' Running position in bits. It starts at intStartOffset when that is positive and is
        ' returned byte-aligned.
        Dim intOffset As Integer = 0
        ' Layout follows Order, not list order. A duplicate Order raises exGeneralException with
        ' ParameterOrderNotUnique.
        Dim lstSorted As New SortedList(Of Integer, clsFWParamCommon)
        Dim lstChildSorted As SortedList(Of Integer, clsFWParamCommon) = Nothing
        Dim oLastParameter As clsFWParamCommon = Nothing
        Dim lLastParameter As clsFWParamCommon = Nothing

        'Start der Addition des Bitoffsets
        If intStartOffset > 0 Then
            intOffset += intStartOffset
        End If

        'Sortieren der Parameterliste.
        For Each oPC As clsFWParamCommon In lstFWParameter
            'Iss: 6015
            'In der rekursiven Funktion werden die Werte für Padding-Byte doppelt hinzugefügt, 
            'deshalb wird das Objekt mit den Werten von Paddingbyte vor jeden Durchlauf gereinigt.
            oPC.clearPaddingByteTable()
            If Not lstSorted.ContainsKey(oPC.Order) Then
                lstSorted.Add(oPC.Order, oPC)
            Else
                Throw New exGeneralException("Order of parameter common is not unique for PCCommonID: " & oPC.ID.ToString & " and order: " & oPC.Order.ToString, enCommunicationErrors.ParameterOrderNotUnique)
            End If
        Next

        ' Alignment of the preceding COMPLEX parameter. Non-complex parameters reset it to 1, so
        ' extra padding is added only directly after a structure.
        Dim iLastParameterAlignment As Integer = 1
        Dim iLastParameterBitcount As Integer = 0

        For i As Integer = 0 To lstSorted.Count - 1
            Dim oPC As clsFWParamCommon = lstSorted.Values(i)
            'I-19133
            'Start Offset bei Gruppenumrechnung
            If Me.oHWInfo.UseAlignment AndAlso i = 0 AndAlso iAbsoluteStartOffset > 0 Then
                'I-6592
                If Me.FwParameterGroup.MaxAlignment > 1 Then
                    ' The group already has an alignment from an earlier calculation, so the start
                    ' padding is the absolute byte offset modulo it. Example: offset 6 with
                    ' MaxAlignment 4 gives 2.
                    Me.StartPaddingByte = iAbsoluteStartOffset Mod Me.FwParameterGroup.MaxAlignment
                Else
                    ' With no group alignment yet, the first parameter's alignment positions the
                    ' absolute offset, taken here in bytes and scaled to bits. The remainder of
                    ' that aligned bit position over the start bits, plus the current offset, is
                    ' converted to padding bytes.
                    Dim iOffsetMulHw As Integer = 0
                    If oPC.ParameterTypeEn = enParameterDataType.COMPLEX Then
                        If oPC.Alignment > 0 Then
                            iOffsetMulHw = oPC.Alignment
                        Else
                            iOffsetMulHw = calcAlignmentParameter(oPC)
                        End If
                    Else
                        Dim iBitcount As Integer = oPC.Bitcount
                        If oPC.ParameterTypeEn = enParameterDataType.BITFIELDCOMPOUND Or oPC.ParameterType = enParameterDataType.PCC Or oPC.ParameterType = enParameterDataType.FW_Para Then
                            ' Container-based types are aligned by their container size instead of
                            ' their bit count when they declare no alignment.
                            iBitcount = oPC.Container_Size
                        End If
                        iOffsetMulHw = clsConvert.getAlignedOffset((iAbsoluteStartOffset * 8), CInt(IIf(oPC.Alignment > 0, oPC.Alignment, iBitcount / 8)))
                    End If
                    Dim iPadding As Integer = iOffsetMulHw Mod (iAbsoluteStartOffset * 8)
                    If iPadding > 0 Then
                        Dim iIterationVal As Integer = (intOffset + iPadding)
                        Dim iPaddingByte As Integer = iIterationVal \ 8
                        StartPaddingByte = iPaddingByte
                    Else
                        StartPaddingByte = 0
                    End If
                End If
            End If

            ' This local shadows the field of the same name and holds the precursor in sorted
            ' order within this list only.
            If i > 0 Then
                oLastParameter = lstSorted.Values(i - 1)
            Else
                oLastParameter = Nothing
            End If

            If oPC.ParameterTypeEn = enParameterDataType.COMPLEX Then
                Dim iAlignmentPadding As Integer = 0
                'Iss: 2698
                If Me.oHWInfo.UseAlignment Then
                    ' When a structure follows another structure with alignment above 1, the
                    ' offset is first brought to the previous structure's alignment. The bytes
                    ' added are kept so they can be folded into this structure's padding entry.
                    If iLastParameterAlignment > 1 Then
                        If oLastParameter IsNot Nothing AndAlso oLastParameter.ParameterTypeEn = enParameterDataType.COMPLEX Then
                            Dim iDbLastOffset As Integer = intOffset
                            intOffset = clsConvert.getAlignedOffset(intOffset, iLastParameterAlignment)
                            If iDbLastOffset <> intOffset Then
                                iAlignmentPadding = ((intOffset - iDbLastOffset) \ 8)
                            End If
                        End If
                    End If
                End If

                Dim iOffsetBeforeAlignment As Integer = intOffset
                'Iss: 2382
                intOffset = getAlignedAddressForComplexParameter(oLastParameter, intOffset)

                ' Also raises MaxAlignment as a side effect.
                Dim iAlignment As Integer = calcAlignmentParameter(oPC)
                iLastParameterAlignment = iAlignment
                intOffset = clsConvert.getAlignedOffset(intOffset, iAlignment)

                If Me.oHWInfo.UseAlignment Then
                    If iOffsetBeforeAlignment <> intOffset Then
                        Dim iPadding As Integer = (intOffset - iOffsetBeforeAlignment) \ 8
                        'Iss: 6685 
                        If iAlignmentPadding > 0 Then
                            iPadding += iAlignmentPadding
                        End If
                        ' Padding before the structure is stored under element index 1, the first
                        ' element. Without alignment the table is cleared instead, so no stale
                        ' padding remains.
                        oPC.setPaddingBytes(1, iPadding)

                    Else
                        'Iss: 6685 
                        If iAlignmentPadding > 0 Then
                            oPC.setPaddingBytes(1, iAlignmentPadding)
                        End If
                    End If
                Else
                    oPC.clearPaddingByteTable()
                End If

                'Arraypadding Byte wird nicht für die einzelnen Strukturelemente berechnet,
                'sondern wird als größter Wert einer Struktureinheit angesehen.

                'Sort count of parameter
                lstChildSorted = New SortedList(Of Integer, clsFWParamCommon)
                ' Children are laid out in Order. A duplicate Order here makes SortedList.Add
                ' raise ArgumentException rather than the custom exception above.
                For Each childOfPc As clsFWParamCommon In oPC.FWParamCommonList
                    childOfPc.clearPaddingByteTable()
                    lstChildSorted.Add(childOfPc.Order, childOfPc)
                Next

                ' The children are laid out once per array element, so each child helper receives
                ' one offset per element under the zero-based element index.
                For iArraySizeIndex As Integer = 1 To oFW.getArraySizeForParameter(oPC)
                    Dim iActArrayIndexRecursivly As Integer = iArraySizeIndex - 1
                    ' Every element after the first is re-aligned to the structure's alignment.
                    ' Its padding is recorded under element index + 1, except for structures of
                    ' bitfields.
                    If iActArrayIndexRecursivly > 0 Then
                        iOffsetBeforeAlignment = intOffset
                        intOffset = clsConvert.getAlignedOffset(intOffset, iAlignment)
                        If Me.oHWInfo.UseAlignment Then
                            If iOffsetBeforeAlignment <> intOffset Then
                                If oPC.IsStructOfBitField = False Then
                                    Dim iPadding As Integer = (intOffset - iOffsetBeforeAlignment) \ 8
                                    oPC.setPaddingBytes(iActArrayIndexRecursivly + 1, iPadding)
                                End If
                            End If
                        End If
                    End If
                    ' Keeps the container size of the last child, which fixes the minimum extent
                    ' of one element.
                    Dim iLastContainerSize As Integer = -1

                    'intStruktDataBitcount speichert die Bytelänge des letzten Bitfelds in der Struktur
                    'da nach einem Bitfeld das Alignment gebildet wird bei dem auch byte-padding berücksichtigt wird.
                    'Ist leider nicht so möglich. Siehe Iss.: 1094
                    Dim iStruktDataBitcount As Integer = intOffset

                    ' Nested structures recurse with this structure as parent. Other children go
                    ' through initOffset.
                    For k As Integer = 0 To lstChildSorted.Count - 1
                        'Recursion für Structure.
                        Dim oPC_child = lstChildSorted.Values(k)
                        If k > 0 Then
                            lLastParameter = lstChildSorted.Values(k - 1)
                        Else
                            lLastParameter = Nothing
                        End If

                        If oPC_child.ParameterTypeEn = enParameterDataType.COMPLEX Then
                            ' The nested list starts at the current offset and receives this
                            ' structure's element index, so its children store their offsets under
                            ' the same element.
                            intOffset = calcFWParameterStructureOffsetRecursivly(oPC_child.FWParamCommonList, intOffset, iAbsoluteStartOffset, oPC, iActArrayIndexRecursivly)

                        Else
                            'Iss: 3454
                            Dim iDbLastOffset As Integer = intOffset
                            iOffsetBeforeAlignment = intOffset
                            ' initOffset returns the offset after the child and, through
                            ' iDbLastOffset, the aligned start it chose. The gap between that
                            ' start and the offset before alignment is the padding.
                            intOffset = initOffset(intOffset, lLastParameter, oPC_child, oPC, iActArrayIndexRecursivly, iDbLastOffset)

                            'I-3986
                            If oPC_child.ParameterTypeEn <> enParameterDataType.BITFIELDCOMPOUND And oPC_child.ParameterTypeEn <> enParameterDataType.PCC Then
                                If Me.oHWInfo.UseAlignment Then
                                    If iDbLastOffset <> iOffsetBeforeAlignment Then
                                        'Bei Änderungswert wird der Offset nur um die Anzahle der Array_Index erhöht.
                                        oPC_child.setPaddingBytes(iActArrayIndexRecursivly + 1, ((iDbLastOffset - iOffsetBeforeAlignment) \ 8))
                                    End If
                                End If
                            End If
                            ' The class field is updated here, not the local precursor, so the
                            ' end-of-list check sees the last leaf of any depth.
                            Me.oLastParameter = oPC_child
                        End If

                        iLastContainerSize = oPC_child.Container_Size

                    Next

                    'Setzt den Idex auf das Starteiner neuen Struktureinheit wenn mehrere vorhande sind.
                    'Im obiegen Zyklus wird intStruktBitcount auch um Paddingbytes erhöht, 
                    'die sich erst nach einem Bitfeld ergeben.
                    If intOffset < iStruktDataBitcount + iLastContainerSize Then
                        ' Makes each element extend at least one full container past its start.
                        ' Example: the element starts at bit 64, the last child has a 32-bit
                        ' container, and the children ended at bit 80, so the offset becomes 96.
                        intOffset = iStruktDataBitcount + iLastContainerSize
                    End If

                    ' Each element starts on a byte boundary.
                    intOffset = clsConvert.getByteAlignedAddress(intOffset)

                Next

            Else

                ' A non-complex parameter directly after an aligned structure first gets the same
                ' trailing alignment as in the COMPLEX branch.
                Dim iPadding As Integer = 0
                'I-3340
                If Me.oHWInfo.UseAlignment Then
                    If iLastParameterAlignment > 1 Then
                        If oLastParameter IsNot Nothing AndAlso oLastParameter.ParameterTypeEn = enParameterDataType.COMPLEX Then
                            Dim iDbLastOffset As Integer = intOffset
                            intOffset = clsConvert.getAlignedOffset(intOffset, iLastParameterAlignment)
                            If iDbLastOffset <> intOffset Then
                                iPadding = (intOffset - iDbLastOffset) \ 8
                            End If
                        End If
                    End If
                End If

                'Iss: 2467
                Dim iDbOffset As Integer = intOffset
                clsConvert.getByteAlignedAddress(iDbOffset)
                Dim iCorrectedBaseOffset As Integer = intOffset
                'Iss: 6015
                If (oParent Is Nothing) Then
                    intOffset = initOffset(intOffset, oLastParameter, oPC, Nothing, 0, iCorrectedBaseOffset)
                Else
                    intOffset = initOffset(intOffset, oLastParameter, oPC, oParent, intActArrayIndexRecursivly, iCorrectedBaseOffset)
                End If
                ' Padding is the gap between the byte-aligned offset and the aligned start that
                ' initOffset reported, plus any trailing-structure padding. It is stored under
                ' index 1.
                If Me.oHWInfo.UseAlignment Then
                    If iDbOffset <> iCorrectedBaseOffset Then
                        Dim ipadding1 As Integer = (iCorrectedBaseOffset - iDbOffset) \ 8
                        If iPadding > 0 Then
                            ipadding1 += iPadding
                        End If
                        If ipadding1 > 0 Then
                            oPC.setPaddingBytes(1, ipadding1)
                        End If
                    Else
                        'Falls kein Offsetunterschied, aber ein Padding vorhanden ist muss dieses hinzugefügt werden.
                        If iPadding > 0 Then
                            oPC.setPaddingBytes(1, iPadding)
                        End If
                    End If
                End If

                'Iss: 2783
                'Der letzte Parameter wird unabhängig vom parameteroffset für jeden Parameter gesetzt.
                clsConvert.getByteAlignedAddress(intOffset)
                Me.oLastParameter = oPC

                'Optimal wäre es die Statics des letzten bytes in einem Array zu sammeln und den letzten Padding einzuspeisen.
                iLastParameterAlignment = 1
            End If
            ' Updated after every item, including inside recursive calls. The constructor finally
            ' overwrites it with the top-level return value plus the start padding.
            iBitcountForGroup = clsConvert.getByteAlignedAddress(intOffset)
        Next

        ' At the end of the top-level list, or of a nested list whose last leaf belongs directly
        ' to oParent, the offset is padded to the group's MaxAlignment.
        If Me.oHWInfo.UseAlignment Then
            intOffset = clsConvert.getByteAlignedAddress(intOffset)
            Dim intBase As Integer = intOffset
            If oParent Is Nothing OrElse Me.oLastParameter Is Nothing OrElse oParent.ID = Me.oLastParameter.ParentID Then
                intOffset = clsConvert.getAlignedOffset(intOffset, Me.MaxAlignment)
            End If
            If intBase <> intOffset Then
                'I-3340
                'Eine doppelte Addition des Paddings kann nicht mehr nachvollzogen werden.
                Dim iPadding As Integer = (intOffset - intBase) \ 8
            End If
        End If

        ' The result is always byte-aligned, so every caller continues from a whole byte.
        Return clsConvert.getByteAlignedAddress(intOffset)

    End Function

    ''' <summary>
    ''' Returns the offset after oFwParam's elements and writes, through iCorrectedBaseOffset, where
    ''' the parameter actually starts. Without regardPrecursor that start is byte-aligned and then
    ''' type-aligned. With it, the offset stays unchanged so the parameter packs into its
    ''' precursor's container.
    ''' </summary>
    Private Function initOffset(ByVal iOffset As Integer, ByVal oPrecursor As clsFWParamCommon, ByVal oFwParam As clsFWParamCommon, ByVal oParent As clsFWParamCommon, ByVal iArrayIndex As Integer, ByRef iCorrectedBaseOffset As Integer) As Integer
        Dim oFwComHlp As clsFwParamHelper = Nothing
        Dim iLastStartPoint As Integer = 0
        iCorrectedBaseOffset = iOffset

        ' Reusing the helper keeps all element offsets of one parameter ID together when the same
        ' child is visited once per parent element.
        If dicOffset.ContainsKey(oFwParam.ID) Then
            'Iss 6302
            oFwComHlp = dicOffset(oFwParam.ID)
        Else
            oFwComHlp = New clsFwParamHelper(oFW, oFwParam, oParent) With {.FwParametergroup = FwParameterGroup}
        End If

        If regardPrecursor(oPrecursor, oFwParam) Then
            ' regardPrecursor returns True only when the precursor's ID is in dicOffset, so this
            ' lookup cannot miss.
            iLastStartPoint = dicOffset(oPrecursor.ID).LastStructStartPoint
            oFwComHlp.LastStructStartPoint = iLastStartPoint
        Else
            iLastStartPoint = iOffset
            iOffset = clsConvert.getByteAlignedAddress(iOffset)
            Dim iAlignment As Integer = calcAlignmentParameter(oFwParam)
            iOffset = clsConvert.getAlignedOffset(iOffset, iAlignment)
            iCorrectedBaseOffset = iOffset
            oFwComHlp.LastStructStartPoint = iOffset
        End If

        Return initFwParamHelper(oFwComHlp, iOffset, iArrayIndex, oParent)

    End Function

    'I-19133
    'Errechnet das Alignment von FW-Parameter und berücksichtigt un STructur die jeweiligen FWParameter.
    Private Function calcAlignmentParameter(ByVal oFwParam As clsFWParamCommon) As Integer
        Dim iAlignmentParameter As Integer = 1
        Dim iparentAlignment As Integer = 1

        'I-3340
        If Me.oHWInfo.UseAlignment Then

            ' A structure's own declared alignment is kept separately in iparentAlignment, so it
            ' still applies after the hardware cap.
            If oFwParam.ParameterTypeEn = enParameterDataType.COMPLEX AndAlso oFwParam.HasAlignment Then

                If oFwParam.Alignment > iAlignmentParameter Then
                    iAlignmentParameter = oFwParam.Alignment
                End If
                If oFwParam.Alignment > iparentAlignment Then
                    iparentAlignment = oFwParam.Alignment
                End If
            End If

            Dim lstFwParamCommon As New List(Of clsFWParamCommon)
            ' A non-complex parameter is checked as a one-item list so the same rules cover both
            ' cases.
            If oFwParam.ParameterTypeEn = enParameterDataType.COMPLEX Then
                lstFwParamCommon = oFwParam.FWParamCommonList
            Else
                lstFwParamCommon.Add(oFwParam)
            End If

            For Each oFWParamCommon As clsFWParamCommon In lstFwParamCommon
                If oFWParamCommon.HasAlignment AndAlso oFWParamCommon.Alignment > iAlignmentParameter Then
                    iAlignmentParameter = oFWParamCommon.Alignment
                End If
                Select Case oFWParamCommon.ParameterTypeEn
                    Case enParameterDataType.COMPLEX
                        ' Nested structures contribute their full recursive alignment, and that
                        ' recursion also updates MaxAlignment.
                        Dim iAlignment As Integer = calcAlignmentParameter(oFWParamCommon)
                        If iAlignment > iAlignmentParameter Then
                            iAlignmentParameter = iAlignment
                        End If
                    Case enParameterDataType.BITFIELD
                        'Iss: 2698
                        Dim iContainerSize As Integer = clsConvert.calcNumberOfBytesFromBitCount(oFWParamCommon.Bitcount)
                        If iContainerSize > iAlignmentParameter Then
                            iAlignmentParameter = iContainerSize
                        End If

                    Case enParameterDataType.FW_Para
                        If oFWParamCommon.Container_Size > 0 Then
                            Dim iContainerSize As Integer = clsConvert.calcNumberOfBytesFromBitCount(oFWParamCommon.Container_Size)
                            If iContainerSize > iAlignmentParameter Then
                                iAlignmentParameter = iContainerSize
                            End If
                        End If
                        ' The array size from the firmware is passed through the same byte
                        ' conversion and can raise the alignment too.
                        Dim iBitcount As Integer = clsConvert.calcNumberOfBytesFromBitCount(oFWParamCommon.ArraySize(oFW))
                        If iBitcount > iAlignmentParameter Then
                            iAlignmentParameter = iBitcount
                        End If

                    Case enParameterDataType.BITFIELDCOMPOUND, enParameterDataType.PCC 'Iss: 5485
                        'Iss: 2592
                        'Änderung des Alignments wenn Parameterbit größer als Containerbit
                        If oFWParamCommon.Container_Size > 0 Then
                            Dim iContainerSize As Integer = clsConvert.calcNumberOfBytesFromBitCount(oFWParamCommon.Container_Size)
                            If iContainerSize > iAlignmentParameter Then
                                iAlignmentParameter = iContainerSize
                            End If
                        End If
                        Dim iBitcount As Integer = clsConvert.calcNumberOfBytesFromBitCount(oFWParamCommon.Bitcount)
                        If iBitcount > iAlignmentParameter Then
                            iAlignmentParameter = iBitcount
                        End If
                    Case Else
                        ' An unknown type is only logged and adds nothing to the alignment.
                        clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("Wrong parameter type defined for FWCommID: " & oFWParamCommon.ID)

                End Select
            Next
            'AlignmentLimit
            If iAlignmentParameter > Me.oHWInfo.AlignmentLimit Then
                iAlignmentParameter = Me.oHWInfo.AlignmentLimit
            End If

            If iparentAlignment > iAlignmentParameter Then
                iAlignmentParameter = iparentAlignment
            End If

            If Me.MaxAlignment < iAlignmentParameter Then
                Me.MaxAlignment = iAlignmentParameter
            End If
        End If

        Return iAlignmentParameter
    End Function

    ''' <summary>
    ''' Registers the helper if it is new, chooses how many elements to write, and stores their bit
    ''' offsets starting at iOffset. It returns the offset after the last written element.
    ''' </summary>
    Private Function initFwParamHelper(ByVal oFwComHlp As clsFwParamHelper, ByVal iOffset As Integer, _
                                       ByVal iArrayIndex As Integer, ByVal oParent As clsFWParamCommon, _
                                       Optional ByVal iStartPaddingByte As Integer = 0) As Integer

        Dim intFwArraySize As Integer = 0

        If Not dicOffset.ContainsKey(oFwComHlp.FwParameterCommon.ID) Then
            dicOffset.Add(oFwComHlp.FwParameterCommon.ID, oFwComHlp)
        End If

        Dim iSuccessorOffset As Integer

        iSuccessorOffset = oFwComHlp.getSuccessorOffset()

        Dim bAsArrayIndex As Boolean = False
        ' Top-level and PCC parameters write all their own elements. A bitfield compound from
        ' another parent, and a FW_Para inside a structure, write one slot at the caller's element
        ' index. Everything else writes one element.
        If oParent Is Nothing Then
            'Erste Aufrufrunde - Hier wird jeder Parameter ab Ebene 0 berücksichtigt
            intFwArraySize = oFwComHlp.ArraySize
        ElseIf oFwComHlp.FwParameterCommon.ParameterTypeEn = enParameterDataType.PCC Then
            'C-Logic Bearbeitung
            intFwArraySize = oFwComHlp.ArraySize
        ElseIf (oFwComHlp.FwParameterCommon.ParentID <> oParent.ID) AndAlso (oFwComHlp.FwParameterCommon.ParameterTypeEn = enParameterDataType.BITFIELDCOMPOUND) Then
            'Strukur notwandig wegen Bitfield
            bAsArrayIndex = True
            intFwArraySize = 1
        ElseIf oFwComHlp.FwParameterCommon.ParentID > 0 AndAlso oFwComHlp.FwParameterCommon.ParameterTypeEn = enParameterDataType.FW_Para Then
            'FW_Parameter einer Struktur müssen im ArrayIndex geführt werden obwohl sie keinen Arraysize_X oder y größer 0 enthalten.
            bAsArrayIndex = True
            intFwArraySize = 1
        Else
            intFwArraySize = 1

        End If

        Dim iOffsetCopy As Integer = iOffset
        If intFwArraySize >= 1 Then
            Select Case oFwComHlp.FwParameterCommon.ParameterTypeEn
                ' FW_Para elements move the running offset on by one per element, not by their bit
                ' count.
                Case enParameterDataType.FW_Para
                    If bAsArrayIndex Then
                        oFwComHlp.setOffset(iArrayIndex, 0, 0, iOffsetCopy)
                        iOffsetCopy += 1
                    Else
                        For arrayIndex As Integer = 0 To intFwArraySize - 1
                            oFwComHlp.setOffset(arrayIndex, 0, 0, iOffsetCopy)
                            iOffsetCopy += 1
                        Next
                    End If
                Case enParameterDataType.BITFIELDCOMPOUND
                    If bAsArrayIndex Then
                        'FW Parameter der struktur müssen immer als ArrayIndex geführt werden. Sind nur die größten Werte als X und Y im parameter enthalten.
                        oFwComHlp.setOffset(iArrayIndex, 0, 0, iOffsetCopy)
                        iOffsetCopy += 1
                    Else
                        For arrayIndex As Integer = 0 To intFwArraySize - 1
                            ' Top-level bitfield structs store each array element in its own slot.
                            If oParent Is Nothing Then
                                iArrayIndex = arrayIndex
                            End If
                            oFwComHlp.setOffset(iArrayIndex, 0, 0, iOffsetCopy)
                            iOffsetCopy += oFwComHlp.Bitcount
                        Next
                    End If

                Case enParameterDataType.PCC
                    For arrayIndex As Integer = 0 To intFwArraySize - 1
                        ' Top-level PCC parameters store each array element in its own slot.
                        If oParent Is Nothing Then
                            iArrayIndex = arrayIndex
                        End If
                        'Falls multidimensional Parameter.

                        If oFwComHlp.FwParameterCommon.ArraySize_X > 0 Then
                            For iMulIndex As Integer = 0 To oFwComHlp.FwParameterCommon.ArraySize_X - 1
                                If oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                                    For iMulIndexY As Integer = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                        oFwComHlp.setOffset(iArrayIndex, iMulIndex, iMulIndexY, iOffsetCopy)
                                        iOffsetCopy += oFwComHlp.Bitcount
                                    Next
                                Else
                                    oFwComHlp.setOffset(iArrayIndex, iMulIndex, 0, iOffsetCopy)
                                    iOffsetCopy += oFwComHlp.Bitcount
                                End If
                            Next
                        ElseIf oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                            For iCol As Integer = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                oFwComHlp.setOffset(iArrayIndex, 0, iCol, iOffsetCopy + oFwComHlp.Bitcount)
                                iOffsetCopy += oFwComHlp.Bitcount
                            Next
                        Else
                            oFwComHlp.setOffset(iArrayIndex, 0, 0, iOffsetCopy)
                            iOffsetCopy += oFwComHlp.Bitcount

                        End If

                    Next


                Case enParameterDataType.BITFIELD

                    For arrayIndex As Integer = 0 To intFwArraySize - 1
                        If oParent Is Nothing Then
                            'V-Logic Bearbeitung
                            iArrayIndex = arrayIndex
                        End If
                        If oFwComHlp.FwParameterCommon.ArraySize_X > 0 Then
                            For iMulIndex As Integer = 0 To oFwComHlp.FwParameterCommon.ArraySize_X - 1
                                If oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                                    For iMulIndexY As Integer = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                        oFwComHlp.setOffset(iArrayIndex, iMulIndex, iMulIndexY, iOffsetCopy)
                                        iOffsetCopy += oFwComHlp.Bitcount
                                    Next
                                Else
                                    oFwComHlp.setOffset(iArrayIndex, iMulIndex, 0, iOffsetCopy)
                                    iOffsetCopy += oFwComHlp.Bitcount
                                End If
                            Next
                        ElseIf oFwComHlp.FwParameterCommon.ArraySize_Y > 0 Then
                            For iCol As Integer = 0 To oFwComHlp.FwParameterCommon.ArraySize_Y - 1
                                oFwComHlp.setOffset(iArrayIndex, 0, iCol, iOffsetCopy + oFwComHlp.Bitcount)
                                iOffsetCopy += oFwComHlp.Bitcount
                            Next
                        Else
                            oFwComHlp.setOffset(iArrayIndex, 0, 0, iOffsetCopy)
                            iOffsetCopy += oFwComHlp.Bitcount

                        End If
                    Next

                ' COMPLEX and other types write no offsets and return iOffset unchanged.
                Case Else

            End Select
        End If
        Return iOffsetCopy
    End Function

    ''' <summary>
    ''' Passt den Startoffsetwert an falls der oFwComHlp-Parameter noch an keinen Punkt gestartet wurde.
    ''' </summary>
    ''' <param name="oPrecursor">Vorgänger-Parameter</param>
    ''' <param name="oFwParam">FW-Parameter-Objekt</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function regardPrecursor(ByVal oPrecursor As clsFWParamCommon, ByVal oFwParam As clsFWParamCommon) As Boolean
        Dim bRet As Boolean = False
        Dim oFwComHlp As clsFwParamHelper = Nothing
        If oPrecursor IsNot Nothing Then
            If dicOffset.ContainsKey(oPrecursor.ID) Then
                oFwComHlp = dicOffset(oPrecursor.ID)

                'Prüfung der Größe des Containers.
                If ((oFwComHlp.ParameterType = enParameterDataType.BITFIELDCOMPOUND And oFwParam.ParameterTypeEn = enParameterDataType.BITFIELDCOMPOUND) Or _
                    (oFwComHlp.ParameterType = enParameterDataType.PCC And oFwParam.ParameterTypeEn = enParameterDataType.PCC)) AndAlso _
                    oFwComHlp.ContainerSize = oFwParam.Container_Size Then

                    ' An overlap with the precursor's bits is only logged and does not change the
                    ' result.
                    If (oFwComHlp.ContainerOffset + oFwComHlp.Bitcount) > oFwParam.Bitoffset Then
                        clsHandledExceptionReport.logLog(Of GarroVik.Logging.clsLog)("clsGroupHelper->initOffset->Offset of parameter " & oFwParam.ID.ToString & " is wrong, because it is lower than bitoffset of precursor")
                    End If
                    'Check to bitcount
                    If (oFwParam.Bitoffset + oFwParam.Bitcount) <= oFwParam.Container_Size Then
                        bRet = True
                    End If
                End If
            Else
                bRet = False
            End If
        Else
            bRet = False
        End If

        Return bRet
    End Function

    ''' <summary>
    ''' After a bitfield or PCC precursor, the offset moves from the end of its bits to the end of
    ''' its container, and then up to the next whole byte. Example: offset 36, precursor Bitoffset
    ''' 0, Bitcount 4, container 16 gives 36 - 4 - 0 + 16 = 48, which stays 48. An offset of 37 with
    ''' no precursor becomes 40.
    ''' </summary>
    Private Function getAlignedAddressForComplexParameter(ByVal oPrecursor As clsFWParamCommon, ByVal iOffset As Integer) As Integer
        Dim iRetOffset As Integer = 0
        'I-15185
        'The "ContainerBitcountDiff" is if a precursor struct begins not from the beginning, 
        'then the start position is the actual offset+ContainerStartAddress+containerBitSize.

        If oPrecursor IsNot Nothing Then
            If oPrecursor.ParameterTypeEn = enParameterDataType.BITFIELDCOMPOUND Or oPrecursor.ParameterTypeEn = enParameterDataType.PCC Then
                Dim oFwComHlp As clsFwParamHelper = dicOffset(oPrecursor.ID)
                iOffset = iOffset - oPrecursor.Bitcount - oPrecursor.Bitoffset + oPrecursor.Container_Size
            End If
        End If

        Dim iBitoffset As Integer = (iOffset Mod 8)
        If iBitoffset > 0 Then
            iRetOffset = (iOffset + 8 - iBitoffset)
        Else
            iRetOffset = iOffset
        End If

        Return iRetOffset
    End Function
End Class
End Namespace
