' Collects the byte images of one firmware parameter group, one array per parameter-set ID, and
' joins them into a single payload buffer. When the hardware info asks for alignment, the total
' length is padded up to the group's MaxAlignment, and the buffer also reserves
' PreGroupPaddingBytes at the front. getPayloadLength works out the size and also sets
' GroupPaddingBytes, and getPayloadObjectAsByteArray writes the elements one after another into a
' buffer of that size. A separate sorted list holds per-index group data, which neither the length
' nor the serialized payload uses.
Imports GarroVik.ObjectData
Imports GarroVik.Communication
Imports GarroVik.Tools
Imports GarroVik.Tools.Utilities
Imports System.Math
Namespace EpromImage
Public Class clsPayload

#Region "member declaration"
    Private _oHWInfo As Communication.Base.DataTypes.HardwareInfo
    ''' <summary>
    ''' Keyed by parameter-set ID; each value is one serialized element of the payload.
    ''' </summary>
    Private _dicDataElements As New Dictionary(Of Integer, Byte())
    Private _intFwGroupID As Integer
    ''' <summary>
    ''' Sorted by index; kept apart from _dicDataElements and not part of the payload bytes.
    ''' </summary>
    Dim slGroupData As New SortedList(Of Integer, Byte())
    Private _MaxAlignment As Integer = 1
    ''' <summary>
    ''' Reserved zero bytes at the start of the serialized payload, applied only when alignment is
    ''' in use; it is not counted in Length.
    ''' </summary>
    Private _PreGroupPaddingBytes As Integer = 0
    Private _GroupPaddingBytes As Integer = 0
    Private _BlockSize As Integer
    Private _StartAddress As Integer
    Private _GroupNumber As Integer
#End Region

    Public Sub New()

    End Sub

    ''' <summary>
    ''' convert the group into byte array, insert group ID !!
    ''' </summary>
    ''' <param name="oFirmware"></param>
    ''' <param name="oParameterSet"></param>
    ''' <param name="oFwGroup"></param>
    ''' <param name="oHardwareInfo"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal oFirmware As clsFirmware, ByVal oParameterSet As clsParameterSet, ByVal oFwGroup As clsFWParametergroup, ByVal oHardwareInfo As Communication.Base.DataTypes.HardwareInfo)
        _oHWInfo = oHardwareInfo
        ' The alignment is taken from the group so that padding is worked out against the group's
        ' own boundary.
        Me.MaxAlignment = oFwGroup.MaxAlignment
        'get FW parameterer from fw-object 
        Dim byGroup() As Byte = clsEpromImageHelper.getFWParamGroupAsByteArray(oFirmware, oParameterSet, oFwGroup, oHardwareInfo)
        ' The indexer overwrites any earlier entry with this ID, unlike addDataElement.
        _dicDataElements(oParameterSet.ID) = byGroup
        _intFwGroupID = oFwGroup.ID
    End Sub

    ''' <summary>
    ''' Treated as a size in bits by getGroupPaddingBytes; the default is 1.
    ''' </summary>
    Public Property MaxAlignment() As Integer
        Get
            Return _MaxAlignment
        End Get
        Set(ByVal value As Integer)
            _MaxAlignment = value
        End Set
    End Property

    Friend Property PreGroupPaddingBytes() As Integer
        Get
            Return _PreGroupPaddingBytes
        End Get
        Set(ByVal value As Integer)
            _PreGroupPaddingBytes = value
        End Set
    End Property

    Private Property GroupPaddingBytes() As Integer
        Get
            Return _GroupPaddingBytes
        End Get
        Set(ByVal value As Integer)
            _GroupPaddingBytes = value
        End Set
    End Property

    ''' <summary>
    ''' Every read recomputes the sum and refreshes GroupPaddingBytes as a side effect.
    ''' </summary>
    Public ReadOnly Property Length() As Integer
        Get
            Return getPayloadLength()
        End Get
    End Property

    Public Property BlockSize() As Integer
        Get
            Return _BlockSize
        End Get
        Set(ByVal value As Integer)
            _BlockSize = value
        End Set
    End Property

    Public Property StartAddress() As Integer
        Get
            Return _StartAddress
        End Get
        Set(ByVal value As Integer)
            _StartAddress = value
        End Set
    End Property

    Public Property GroupNumber() As Integer
        Get
            Return _GroupNumber
        End Get
        Set(ByVal value As Integer)
            _GroupNumber = value
        End Set
    End Property

    Public ReadOnly Property ArraySize() As Integer
        Get
            Return _dicDataElements.Count
        End Get
    End Property

    Public Sub addDataElement(ByVal intParameterSetId As Integer, ByVal oData() As Byte)
        ' Duplicate IDs are ignored silently, so the first array stays in place.
        If Not _dicDataElements.ContainsKey(intParameterSetId) Then
            _dicDataElements.Add(intParameterSetId, oData)
        End If
    End Sub

    ''' <summary>
    ''' The argument is a dictionary key (a parameter-set ID), not a position; a missing key throws
    ''' KeyNotFoundException.
    ''' </summary>
    Public Function getDataElement(ByVal intArrayIndex As Integer) As Byte()
        Return _dicDataElements(intArrayIndex)
    End Function

    Private Function getPayloadLength() As Integer
        Dim intLength As Integer = 0
        For Each oArray() As Byte In _dicDataElements.Values
            intLength += oArray.Length
        Next

        'if the HW-Info uses alignment, the element group size must be aligned
        If _oHWInfo IsNot Nothing AndAlso _oHWInfo.UseAlignment Then
            ' Trailing padding is added to the total, so Length includes it.
            GroupPaddingBytes = getGroupPaddingBytes(intLength)
            intLength += GroupPaddingBytes
        Else
            GroupPaddingBytes = 0
        End If
        Return intLength
    End Function

    ''' <summary>
    ''' returns the padding bytes to be added at the end of the payload group to be MaxAlignment bit aligned
    ''' </summary>
    ''' <param name="intGroupLength"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getGroupPaddingBytes(ByVal intGroupLength As Integer) As Integer
        Dim intPaddingBytes As Integer = 0
        If _oHWInfo.UseAlignment Then
            ' The length is converted to bits, aligned to MaxAlignment bits, then rounded back up
            ' to whole bytes. For example, if the aligned offset for 10 bytes (80 bits) were 96,
            ' this gives 12 bytes and 2 bytes of padding.
            Dim intRoundUpBytes As Integer = Ceiling(clsConvert.getAlignedOffset(intGroupLength * 8, Me.MaxAlignment) / 8)
            If intRoundUpBytes > intGroupLength Then
                intPaddingBytes = intRoundUpBytes - intGroupLength
            Else
                intPaddingBytes = 0
            End If
        End If
        Return intPaddingBytes
    End Function

    ''' <summary>
    ''' returns the whole payload object as byte array-
    ''' retuens a group-object with one single item
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getPayloadObjectAsByteArray() As Byte()
        ' The array is first sized without the front padding; the ReDim below replaces it when
        ' alignment applies.
        Dim bytPayload(getPayloadLength() - 1) As Byte
        Dim intOffset As Integer = 0
        If _oHWInfo IsNot Nothing AndAlso _oHWInfo.UseAlignment Then
            ' ReDim without Preserve gives a zero-filled array, so the front and trailing padding
            ' bytes stay zero.
            ReDim bytPayload(PreGroupPaddingBytes + getPayloadLength() - 1)
            intOffset = PreGroupPaddingBytes
        End If
        Dim bytGroupElement() As Byte
        For Each iKey As Integer In _dicDataElements.Keys
            bytGroupElement = _dicDataElements(iKey)
            ' Each element is written right after the previous one, with no padding between
            ' elements.
            clsConvert.insertByteArrayIntoContainer(bytPayload, bytGroupElement, intOffset)
            intOffset += bytGroupElement.Length
        Next
        Return bytPayload
    End Function


    Public Sub addGroupData(ByVal iIndex As Integer, ByVal bGroupData() As Byte)
        ' SortedList.Add throws ArgumentException if the index is already present.
        slGroupData.Add(iIndex, bGroupData)
    End Sub

    Public Function getGroupData(ByVal iIndex As Integer) As Byte()
        ' Throws KeyNotFoundException when no data was added for this index.
        Return slGroupData.Item(iIndex)
    End Function

End Class

End Namespace
