Imports GarroVik.Tools.Logging

Namespace ObjectData

    ''' <summary>
    ''' The firmware-side twin of clsPCParameterGeneric: the parameter set details of one PC/FW
    ''' relation, held 3-D by array index, X and Y (all 1-based as the details store them), and
    ''' the bit-level helpers that read and check firmware values.
    ''' </summary>
    <Serializable()>
    Public Class clsFirmwareParameterGeneric

        Private arParameterSetDetail3D As clsParameterSetDetail(,,)

        Public Property PCParameterCommonID As Integer = -1
        Public Property FWParameterCommonID As Integer = -1
        Public Property Relationtype As enPCFWRelationtype = enPCFWRelationtype.NOT_SPECIFIED

        Public Sub New(ByVal intArraySize As Integer, ByVal intArraySize_X As Integer, ByVal intArraySize_Y As Integer)
            arParameterSetDetail3D = New clsParameterSetDetail(Math.Max(intArraySize, 1) - 1, Math.Max(intArraySize_X, 1) - 1, Math.Max(intArraySize_Y, 1) - 1) {}
        End Sub

        Public ReadOnly Property ParameterSetDetailList3D() As clsParameterSetDetail(,,)
            Get
                Return arParameterSetDetail3D
            End Get
        End Property

        Public ReadOnly Property Current_ArraySize() As Integer
            Get
                Return arParameterSetDetail3D.GetLength(0)
            End Get
        End Property

        Public ReadOnly Property Current_ArraySize_X() As Integer
            Get
                Return arParameterSetDetail3D.GetLength(1)
            End Get
        End Property

        Public ReadOnly Property Current_ArraySize_Y() As Integer
            Get
                Return arParameterSetDetail3D.GetLength(2)
            End Get
        End Property

        Public ReadOnly Property IsMultiDimensional() As Boolean
            Get
                Return Current_ArraySize_X > 1 OrElse Current_ArraySize_Y > 1
            End Get
        End Property

        ''' <summary>
        ''' Puts the detail at its array position (index 0 or -1 counts as the first slot); a
        ''' position past the size grows the holder.
        ''' </summary>
        Public Sub addParameterSetDetail3D(ByVal oPSD As clsParameterSetDetail)
            Dim i As Integer = Math.Max(oPSD.ArrayIndex, 1) - 1
            Dim x As Integer = Math.Max(oPSD.ArrayIndex_X, 1) - 1
            Dim y As Integer = Math.Max(oPSD.ArrayIndex_Y, 1) - 1
            If i >= Current_ArraySize OrElse x >= Current_ArraySize_X OrElse y >= Current_ArraySize_Y Then
                Dim arNew As clsParameterSetDetail(,,) = New clsParameterSetDetail(Math.Max(i + 1, Current_ArraySize) - 1, Math.Max(x + 1, Current_ArraySize_X) - 1, Math.Max(y + 1, Current_ArraySize_Y) - 1) {}
                For a As Integer = 0 To Current_ArraySize - 1
                    For b As Integer = 0 To Current_ArraySize_X - 1
                        For c As Integer = 0 To Current_ArraySize_Y - 1
                            arNew(a, b, c) = arParameterSetDetail3D(a, b, c)
                        Next
                    Next
                Next
                arParameterSetDetail3D = arNew
            End If
            arParameterSetDetail3D(i, x, y) = oPSD
        End Sub

        Public Function getParametersetDetail(ByVal intIndex As Integer) As clsParameterSetDetail
            Return getParametersetDetail(intIndex, 1, 1)
        End Function

        ''' <summary>Indices are 1-based; a position outside the holder gives Nothing.</summary>
        Public Function getParametersetDetail(ByVal intIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer) As clsParameterSetDetail
            Dim i As Integer = Math.Max(intIndex, 1) - 1
            Dim x As Integer = Math.Max(intArrayIndex_X, 1) - 1
            Dim y As Integer = Math.Max(intArrayIndex_Y, 1) - 1
            If i >= Current_ArraySize OrElse x >= Current_ArraySize_X OrElse y >= Current_ArraySize_Y Then Return Nothing
            Return arParameterSetDetail3D(i, x, y)
        End Function

        Public Property ChangeLog As IChangeLogInterface.enChangeLog = IChangeLogInterface.enChangeLog.NotChanged

        Private dicVisibleState As New Dictionary(Of String, Boolean)

        ''' <summary>Keeps whether the visibility rules show the element at the 1-based position.</summary>
        Public Sub setVisibleState(ByVal bVisible As Boolean, ByVal intIndex As Integer, ByVal intArrayIndex_X As Integer, ByVal intArrayIndex_Y As Integer)
            dicVisibleState(intIndex & "/" & intArrayIndex_X & "/" & intArrayIndex_Y) = bVisible
        End Sub

        ''' <summary>
        ''' Limits the 1-based indices to the holder's sizes, as clsPCParameterGeneric does; True
        ''' when one had to be limited.
        ''' </summary>
        Public Function getSafeReadIndices(ByRef intIndex As Integer, ByRef intArrayIndex_X As Integer, ByRef intArrayIndex_Y As Integer) As Boolean
            Dim bIndex As Boolean = False
            If intIndex > Current_ArraySize Then intIndex = Current_ArraySize : bIndex = True
            If intArrayIndex_X > Current_ArraySize_X Then intArrayIndex_X = Current_ArraySize_X : bIndex = True
            If intArrayIndex_Y > Current_ArraySize_Y Then intArrayIndex_Y = Current_ArraySize_Y : bIndex = True
            Return bIndex
        End Function

        ''' <summary>The details, one element each, as the comparer file stores them.</summary>
        Public Function toXML() As String
            Return SQLDBXMLStore.clsXmlHelper.getXmlStringFromObjectArray(Of clsParameterSetDetail)(arParameterSetDetail3D)
        End Function

        Public Function getXMLString(ByRef strArgument As String) As String
            Return toXML()
        End Function

#Region "Firmware value helpers"
        ''' <summary>
        ''' The bits the parameter takes in the image; bUseStruct takes the count of an attached
        ''' struct, as clsFWParamCommon.Bitcount does, otherwise the count stored on the parameter.
        ''' </summary>
        Public Shared Function getBitCountFromParameterDescription(ByVal oParamCommon As clsFWParamCommon, ByVal bUseStruct As Boolean) As Integer
            Return oParamCommon.Bitcount
        End Function

        Public Shared Function isValueFittingBitcount(ByVal oParamCommon As clsFWParamCommon, ByVal lngValue As Long, ByVal bShowMessage As Boolean) As Boolean
            Dim lngFitted As Long = 0
            Dim lngBitcount As Long = 0
            Return isValueFittingBitcount(oParamCommon, lngValue, lngFitted, lngBitcount, bShowMessage)
        End Function

        ''' <summary>
        ''' True when the value lies in the range of the parameter's bits (signed or unsigned);
        ''' lngFittedValue gets the value limited to that range, lngBitcount the bit count.
        ''' </summary>
        Public Shared Function isValueFittingBitcount(ByVal oParamCommon As clsFWParamCommon, ByVal lngValue As Long, ByRef lngFittedValue As Long, ByRef lngBitcount As Long, ByVal bShowMessage As Boolean) As Boolean
            lngBitcount = getBitCountFromParameterDescription(oParamCommon, True)
            Dim lngMin As Long
            Dim lngMax As Long
            Dim iBits As Integer = CInt(Math.Min(Math.Max(lngBitcount, 1), 64))
            If oParamCommon.SignedEn = enSigned.SIGNED Then
                lngMin = If(iBits = 64, Long.MinValue, -(1L << (iBits - 1)))
                lngMax = If(iBits = 64, Long.MaxValue, (1L << (iBits - 1)) - 1)
            Else
                lngMin = 0
                lngMax = If(iBits >= 63, Long.MaxValue, (1L << iBits) - 1)
            End If
            lngFittedValue = Math.Min(Math.Max(lngValue, lngMin), lngMax)
            Dim bFits As Boolean = lngValue >= lngMin AndAlso lngValue <= lngMax
            If Not bFits AndAlso bShowMessage Then
                clsHandledExceptionReport.logLog(Of Logging.clsLog)("Value " & lngValue & " does not fit into " & lngBitcount & " bits of FW parameter " & oParamCommon.ID)
            End If
            Return bFits
        End Function

        Public Shared Function getExtractedFirmwareValue(ByVal btarData() As Byte, ByVal intOffsetInByte As Integer, ByVal oParamCommon As clsFWParamCommon) As Integer
            Return CInt(getExtractedFirmwareValue64(btarData, intOffsetInByte, oParamCommon))
        End Function

        ''' <summary>
        ''' Reads the parameter's bits (Bitoffset within the byte at the offset, Bitcount long) in
        ''' the firmware's byte order (little endian unless it is big endian) and sign-extends a
        ''' signed parameter.
        ''' </summary>
        Public Shared Function getExtractedFirmwareValue64(ByVal btarData() As Byte, ByVal intOffsetInByte As Integer, ByVal oParamCommon As clsFWParamCommon) As Long
            Dim iBitcount As Integer = Math.Min(getBitCountFromParameterDescription(oParamCommon, True), 64)
            Dim iBitoffset As Integer = Math.Max(oParamCommon.Bitoffset, 0)
            Dim iByteCount As Integer = CInt(Math.Ceiling((iBitoffset + iBitcount) / 8.0))
            Dim bBigEndian As Boolean = oParamCommon.Firmware IsNot Nothing AndAlso oParamCommon.Firmware.EndianEn = enEndian.BIG_ENDIAN

            Dim ulRaw As Decimal = 0
            For i As Integer = 0 To iByteCount - 1
                Dim iIndex As Integer = intOffsetInByte + If(bBigEndian, iByteCount - 1 - i, i)
                Dim btValue As Byte = If(iIndex < btarData.Length, btarData(iIndex), CByte(0))
                ulRaw += CDec(btValue) * CDec(Math.Pow(2, 8 * i))
            Next
            Dim ulValue As Decimal = Decimal.Truncate(ulRaw / CDec(Math.Pow(2, iBitoffset)))
            Dim decRange As Decimal = CDec(Math.Pow(2, iBitcount))
            ulValue = ulValue - decRange * Decimal.Truncate(ulValue / decRange)
            If oParamCommon.SignedEn = enSigned.SIGNED AndAlso iBitcount > 0 AndAlso ulValue >= decRange / 2 Then
                ulValue -= decRange
            End If
            Return CLng(ulValue)
        End Function
#End Region

    End Class

End Namespace
