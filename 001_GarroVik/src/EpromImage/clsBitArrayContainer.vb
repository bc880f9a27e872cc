' Builds the bit stream for one firmware parameter from per-element value BitArrays and, for
' complex parameters, from child containers. Setting Values recomputes the stream; otherwise
' BitStream computes it lazily. Simple types are concatenated element by element, with alignment
' padding in front of the elements the parameter marks. CPhysCalHlpComplex walks the children once
' per array index and merges adjacent integer or register fields that share a container into one
' segment at their bit offsets. It collects the segments as clsBitArrayHelper objects, which are
' finally copied end to end into one BitArray; register-array children are instead combined into a
' single container.
Imports Garrovik.ObjectData
Imports Garrovik.Tools
Imports Garrovik.Tools.Utilities
Imports System.Collections.Generic


Namespace EpromImage

    Public Class clsBitArrayContainer

        Private _oFW As clsFirmware = Nothing
        ''' <summary>
        ''' Cached result of calculateBitStream; stays Nothing until Values is set or BitStream is
        ''' first read.
        ''' </summary>
        Private _aBitArray As BitArray = Nothing
        ''' <summary>
        ''' One BitArray per array element; elements are indexed from 0 here, while padding lookups
        ''' on the parameter use index plus 1.
        ''' </summary>
        Private _oValueArray As BitArray()
        Private _oDataType As enParameterDataType
        Private _oFwParameterCommon As clsFWParamCommon
        ''' <summary>
        ''' Child containers of a complex parameter, walked in list order; for register arrays the
        ''' child at position n is paired with the nth entry of FWParamCommonList, so both lists
        ''' must line up.
        ''' </summary>
        Private _lstChildrenBitArrayContainer As List(Of clsBitArrayContainer)
        ''' <summary>
        ''' Supplies the UseAlignment switch and the padding bits inserted before aligned elements.
        ''' </summary>
        Private _oHardwareInfo As Communication.Base.DataTypes.HardwareInfo
        'SHZ-96
        Private _intArraySize As Integer

        'SHZ-96
        Public Sub New(ByVal oFirmware As clsFirmware, ByVal oFwParameterCommon As clsFWParamCommon, ByVal oParamDataType As enParameterDataType, ByVal intArraySize As Integer, ByVal oHardwareInfo As Communication.Base.DataTypes.HardwareInfo)
            ' Children stay Nothing with this constructor, so a CPhysCalHlpComplex container needs
            ' Children assigned before its stream is computed.
            _oFW = oFirmware
            _oDataType = oParamDataType
            _oFwParameterCommon = oFwParameterCommon
            _oHardwareInfo = oHardwareInfo
            _intArraySize = intArraySize
        End Sub
        Public Sub New(ByVal oFirmware As clsFirmware, ByVal oFwParameterCommon As clsFWParamCommon, ByVal oParamDataType As enParameterDataType, ByVal intArraySize As Integer, ByVal lstChildrenBitArrayContainer As List(Of clsBitArrayContainer), ByVal oHardwareInfo As Communication.Base.DataTypes.HardwareInfo)
            _oFW = oFirmware
            _oDataType = oParamDataType
            _lstChildrenBitArrayContainer = lstChildrenBitArrayContainer
            _oFwParameterCommon = oFwParameterCommon
            _oHardwareInfo = oHardwareInfo
            _intArraySize = intArraySize
        End Sub


        ReadOnly Property FWParamCommon() As clsFWParamCommon
            Get
                Return _oFwParameterCommon
            End Get
        End Property

        ReadOnly Property DataType() As enParameterDataType
            Get
                Return _oDataType
            End Get
        End Property

        Public Property Values() As BitArray()
            Get
                Return _oValueArray
            End Get
            Set(ByVal value As BitArray())
                _oValueArray = value
                ' Recomputing on every assignment keeps BitStream in step with Values; for a
                ' complex container the children must already be set, since that path reads them
                ' rather than these values.
                calculateBitStream()
            End Set
        End Property

        ReadOnly Property ValuesCount() As Integer
            Get
                ' Throws if Values has never been assigned.
                Return _oValueArray.Length
            End Get
        End Property

        Public Property Children() As List(Of clsBitArrayContainer)
            Get
                Return _lstChildrenBitArrayContainer
            End Get
            Set(ByVal value As List(Of clsBitArrayContainer))
                _lstChildrenBitArrayContainer = value
            End Set
        End Property

        ReadOnly Property BitStream() As BitArray
            Get
                ' Lazy build for containers whose Values were never assigned, such as complex
                ' containers built only from children.
                If _aBitArray Is Nothing Then
                    calculateBitStream()
                End If
                Return _aBitArray
            End Get
        End Property

        Private Sub calculateBitStream()
            ' Only CPhysCalHlpComplex uses the child walk; every other data type, register arrays
            ' included, is treated as a flat list of element values.
            If _oDataType = enParameterDataType.CPhysCalHlpComplex Then
                _aBitArray = getBitArrayFromBitHelper()
            Else
                _aBitArray = getCombinedAlignedSimpleParameterBitArray()
            End If
        End Sub

        Private Function getCombinedAlignedSimpleParameterBitArray() As BitArray
            Return getCombinedAlignedSimpleParameterBitArray(_oFwParameterCommon, Me.Values)
        End Function

        Private Function getCombinedAlignedSimpleParameterBitArray(ByVal oFWParameter As clsFWParamCommon, ByVal oValues() As BitArray) As BitArray
            'CONDITION: This function has to be called only for simple data types!
            Dim lBitArray As New List(Of BitArray)
            ' Padding goes ahead of the element whose 1-based index reports it. Example: three
            ' 16-bit values with padding reported only for index 2 give v0, padding, v1, v2.
            ' Without UseAlignment no padding is added.
            For i As Integer = 0 To oValues.Length - 1
                If _oHardwareInfo.UseAlignment AndAlso oFWParameter.hasPaddingBytes(i + 1) Then
                    Dim iPaddingBytes As Integer = oFWParameter.getPaddingNumberOfBytes(i + 1)
                    lBitArray.Add(New BitArray(_oHardwareInfo.getPaddingBytes(iPaddingBytes)))
                End If
                lBitArray.Add(oValues(i))
            Next
            Return clsConvert.convertListOfBitarraysToBitarray(lBitArray)
        End Function

        ''' <summary>
        ''' Single-element form of the loop above; iArrayIndex is already 1-based here.
        ''' </summary>
        Private Function getAlignedSimpleParameterBitArray(ByVal oFWParameter As clsFWParamCommon, ByVal oValue As BitArray, ByVal iArrayIndex As Integer) As BitArray
            'CONDITION: This function has to be called only for simple data types!
            Dim lBitArray As New List(Of BitArray)
            If _oHardwareInfo.UseAlignment AndAlso oFWParameter.hasPaddingBytes(iArrayIndex) Then
                Dim iPaddingBytes As Integer = oFWParameter.getPaddingNumberOfBytes(iArrayIndex)
                lBitArray.Add(New BitArray(_oHardwareInfo.getPaddingBytes(iPaddingBytes)))
            End If
            lBitArray.Add(oValue)
            Return clsConvert.convertListOfBitarraysToBitarray(lBitArray)
        End Function

        Private Function getBitArrayFromBitHelper() As BitArray
            Dim oBitHelperList As List(Of clsBitArrayHelper) = getBitArrayArrayListComplexParameter()
            Return getBitArrayFromBitHelper(oBitHelperList)
        End Function

        Private Function getBitArrayArrayListComplexParameter() As List(Of clsBitArrayHelper)
            Dim lBitHelper As New List(Of clsBitArrayHelper)
            Dim found As Boolean = False
            Dim RegFwParameterCommonPreveousParameter As Boolean = False
            Dim ArrayRegFwParameterCommonContainerSize As Integer = 0
            ' Have one single container for all fields.
            '
            If DataType = enParameterDataType.CPhysCalHlpComplex Then
                ' Validation pass: once a register-array field has been seen the flag stays set,
                ' so the check throws unless every field is cArrayRegisterFwParameterCommon or
                ' none is. The container size comes from the last register field.
                For Each I As clsFWParamCommon In FWParamCommon.FWParamCommonList()
                    If found Then
                        If (I.ParameterTypeEn = enParameterDataType.cArrayRegisterFwParameterCommon And RegFwParameterCommonPreveousParameter = False) Or (Not (I.ParameterTypeEn = enParameterDataType.cArrayRegisterFwParameterCommon) And RegFwParameterCommonPreveousParameter = True) Then
                            Throw New exConfigurationException("Error: wrong field type for child of parameter id " & Me.FWParamCommon.ID.ToString())
                        End If
                    End If
                    If (I.ParameterTypeEn = enParameterDataType.cArrayRegisterFwParameterCommon) Then
                        ArrayRegFwParameterCommonContainerSize = I.Container_Size
                        RegFwParameterCommonPreveousParameter = True
                    End If
                    found = True
                Next
            End If
            ' If field is cFwArrayRegister, recall this function for each field and tie them together 
            '
            If RegFwParameterCommonPreveousParameter Then
                Dim index As Integer = 0
                Dim CpmbinedValue As New BitArray(ArrayRegFwParameterCommonContainerSize)
                For Each J As clsFWParamCommon In FWParamCommon.FWParamCommonList()
                    Dim Tempchildrens As New List(Of clsBitArrayContainer)
                    ' Throws if there are fewer children than fields.
                    Tempchildrens.Add(_lstChildrenBitArrayContainer(index))
                    Dim RegbitArrayList As List(Of clsBitArrayHelper) = getBitArrayComplexParameterRecursivly(0, Tempchildrens)
                    Dim RegbitArrayreDataBitArray As BitArray = getBitArrayFromBitHelper(RegbitArrayList)
                    Dim Operandbitarray As BitArray = clsConvert.getDataPartOfBitArray(RegbitArrayreDataBitArray, J.Bitoffset, J.Bitcount * J.ArraySize(_oFW) * J.ArraySize_X * J.ArraySize_Y)
                    clsConvert.insertBitArrayIntoContainer(CpmbinedValue, Operandbitarray, J.Bitoffset)
                    index += 1
                Next
                lBitHelper.Add(New clsBitArrayHelper(CpmbinedValue))
            Else
                ' Non-register case: one segment per array element, each holding every child's
                ' value for that element index.
                For i As Integer = 0 To _intArraySize - 1
                    Dim lBitHelperList As List(Of clsBitArrayHelper) = getBitArrayComplexParameterRecursivly(i, _lstChildrenBitArrayContainer)
                    Dim oBitArray As BitArray = getBitArrayFromBitHelper(lBitHelperList)
                    lBitHelper.Add(New clsBitArrayHelper(oBitArray))
                Next
            End If

            Return lBitHelper
        End Function

        ''' <summary>
        ''' Collects the segments for one array element. ValueOld holds the integer container being
        ''' filled, and oPrevBitArrayContainer marks it as pending. A pending container is flushed
        ''' before any float, double or complex child, and at the end. Example: int A (container 16,
        ''' offset 0, count 4), int B (container 16, offset 4, count 4), then float C give two
        ''' segments: A with B's low 4 bits written at bit 4, then C.
        ''' </summary>
        Private Function getBitArrayComplexParameterRecursivly(ByVal iCounter As Integer, ByVal alChildrenBitArrayContainer As List(Of clsBitArrayContainer)) As List(Of clsBitArrayHelper)
            Dim lBitHelper As New List(Of clsBitArrayHelper)
            Dim oFWParamCommon As clsFWParamCommon = Nothing
            Dim oFWParamCommonPrevious As clsFWParamCommon = Nothing
            Dim bitSetWithOffset As Boolean = False
            '
            Dim Value As BitArray = Nothing
            Dim ValueOld As BitArray = Nothing
            Dim oPrevBitArrayContainer As clsBitArrayContainer = Nothing

            ' If UseAlignment add padding
            '
            Dim iPaddingBytes As Integer
            ' Padding is looked up on this container's own parameter, also when recursing into a
            ' nested child list.
            If _oHardwareInfo.UseAlignment AndAlso _oFwParameterCommon.hasPaddingBytes(iCounter + 1) Then
                iPaddingBytes = _oFwParameterCommon.getPaddingNumberOfBytes(iCounter + 1)
                lBitHelper.Add(New clsBitArrayHelper(New BitArray(_oHardwareInfo.getPaddingBytes(iPaddingBytes))))
            End If

            ' Set Values
            '
            For Each oBitContainer As clsBitArrayContainer In alChildrenBitArrayContainer
                oFWParamCommon = oBitContainer.FWParamCommon
                Select Case oBitContainer.DataType
                    Case enParameterDataType.CPhysCalHlpSimpleDouble
                        Value = oBitContainer.Values(iCounter)
                        Value = getAlignedSimpleParameterBitArray(oFWParamCommon, oBitContainer.Values(iCounter), iCounter + 1)


                    Case enParameterDataType.CPhysCalHlpSimpleInt, enParameterDataType.cArrayRegisterFwParameterCommon
                        ' perform Bitoffset
                        If oFWParamCommonPrevious IsNot Nothing Then
                            ' Merges into the open container only when the previous field has the
                            ' same type and container size and this field ends inside the
                            ' container; any other case starts a new container.
                            If (oFWParamCommonPrevious.ParameterTypeEn = oBitContainer.DataType) Then
                                If (oFWParamCommonPrevious.Container_Size = oFWParamCommon.Container_Size) Then
                                    If ((oFWParamCommon.Bitoffset + oFWParamCommon.Bitcount) <= oFWParamCommon.Container_Size) Then
                                        Value = oBitContainer.Values(iCounter)
                                        Dim data As BitArray = clsConvert.getDataPartOfBitArray(Value, 0, oFWParamCommon.Bitcount)
                                        clsConvert.insertBitArrayIntoContainer(ValueOld, data, oFWParamCommon.Bitoffset)
                                        Value = ValueOld
                                    Else
                                        bitSetWithOffset = True
                                    End If
                                Else
                                    bitSetWithOffset = True
                                End If
                            Else
                                bitSetWithOffset = True
                            End If
                        Else
                            ' First field of the list: starts a new container from the aligned
                            ' element value.
                            Dim ccc2 As Integer = oBitContainer.ValuesCount
                            Dim counterTest2 As Integer = iCounter + 1
                            Value = oBitContainer.Values(iCounter)
                            Value = getAlignedSimpleParameterBitArray(oFWParamCommon, oBitContainer.Values(iCounter), iCounter + 1)
                        End If

                        If bitSetWithOffset Then
                            ' Flushes the previous container before starting a new one, so it is
                            ' not lost when ValueOld is overwritten below.
                            If oPrevBitArrayContainer IsNot Nothing Then
                                lBitHelper.Add(New clsBitArrayHelper(ValueOld))
                            End If
                            bitSetWithOffset = False
                            Value = getAlignedSimpleParameterBitArray(oFWParamCommon, oBitContainer.Values(iCounter), iCounter + 1)
                        End If
                        ' ValueOld becomes the container that later fields may merge into.
                        ValueOld = Value
                    Case enParameterDataType.CPhysCalHlpSimpleFloat
                        Value = oBitContainer.Values(iCounter)
                        Value = getAlignedSimpleParameterBitArray(oFWParamCommon, oBitContainer.Values(iCounter), iCounter + 1)

                    Case enParameterDataType.CPhysCalHlpComplex
                        ' A pending integer container is emitted before the nested child's
                        ' segments, so field order in the stream is preserved.
                        If oPrevBitArrayContainer IsNot Nothing Then
                            lBitHelper.Add(New clsBitArrayHelper(ValueOld))
                            oPrevBitArrayContainer = Nothing
                        End If
                        ' The recursion appends the nested children's segments for the same
                        ' element index in place.
                        lBitHelper.AddRange(getBitArrayComplexParameterRecursivly(iCounter, oBitContainer.Children))
                End Select

                If Not oBitContainer.DataType = enParameterDataType.CPhysCalHlpComplex Then
                    If oBitContainer.DataType = enParameterDataType.CPhysCalHlpSimpleInt Or oBitContainer.DataType = enParameterDataType.cArrayRegisterFwParameterCommon Then
                        If bitSetWithOffset Then
                            Dim hasPadding As Boolean
                            If _oHardwareInfo.UseAlignment Then
                                hasPadding = True
                            Else
                                hasPadding = False
                            End If
                            bitSetWithOffset = False
                            lBitHelper.Add(New clsBitArrayHelper(ValueOld))
                        End If
                        oPrevBitArrayContainer = oBitContainer
                    Else
                        ' Float or double field: any pending integer container is closed first,
                        ' then this value is emitted as its own segment.
                        If oPrevBitArrayContainer IsNot Nothing Then
                            If oPrevBitArrayContainer.DataType = enParameterDataType.CPhysCalHlpSimpleInt Or oPrevBitArrayContainer.DataType = enParameterDataType.cArrayRegisterFwParameterCommon Then
                                lBitHelper.Add(New clsBitArrayHelper(ValueOld))
                            End If
                        End If

                        Dim iArraySize As Integer = _oFW.getArraySizeForParameter(oFWParamCommon)
                        If (iArraySize > 1) Then
                            lBitHelper.Add(New clsBitArrayHelper(Value))
                        Else
                            lBitHelper.Add(New clsBitArrayHelper(Value))
                        End If
                        oPrevBitArrayContainer = Nothing
                    End If
                End If

                ' Tracked for every field type, so an integer after a float or complex field fails
                ' the type check and opens a new container.
                oFWParamCommonPrevious = oFWParamCommon
            Next

            ' Add last Parameter
            '
            If oPrevBitArrayContainer IsNot Nothing Then
                If oPrevBitArrayContainer.DataType = enParameterDataType.CPhysCalHlpSimpleInt Or oPrevBitArrayContainer.DataType = enParameterDataType.cArrayRegisterFwParameterCommon Then
                    lBitHelper.Add(New clsBitArrayHelper(Value))
                End If
            End If

            Return lBitHelper
        End Function

        ''' <summary>
        ''' Works in two passes: sum the helper sizes, then copy each helper at a running offset.
        ''' Example: segments of 8, 16 and 32 bits give a 56-bit array, with copies at bits 0, 8 and
        ''' 24. An empty list gives an empty BitArray.
        ''' </summary>
        Private Function getBitArrayFromBitHelper(ByVal alBitHelper As List(Of clsBitArrayHelper)) As BitArray
            Dim iBitsize As Integer = 0
            Dim oPrevBitArray As BitArray
            Dim oNewBitArray As BitArray
            Dim iTargetPos As Integer = 0

            ' calculate required length
            For Each oHelper As clsBitArrayHelper In alBitHelper
                iBitsize += oHelper.Size
            Next

            oPrevBitArray = New BitArray(iBitsize)

            ' build bit array
            For Each oHelper As clsBitArrayHelper In alBitHelper
                oNewBitArray = oHelper.BitArray
                clsConvert.insertBitArrayIntoContainer(oPrevBitArray, oNewBitArray, iTargetPos)
                iTargetPos += oNewBitArray.Length
            Next

            Return oPrevBitArray
        End Function

        ''' <summary>
        ''' Reads the cached field rather than BitStream, so the stream must be computed first; each
        ''' bit is rendered as True or False with no separator.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim toRetuenString As String = String.Empty
            For i As Integer = 0 To _aBitArray.Length - 1
                Dim testBit As Boolean = _aBitArray.Get(i)
                toRetuenString &= _aBitArray.Get(i).ToString()
            Next

            Return toRetuenString
        End Function

    End Class



End Namespace
