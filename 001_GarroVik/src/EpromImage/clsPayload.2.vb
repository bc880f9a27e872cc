Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Namespace EpromImage
Public Class clsPayload

    Private _oHWInfo As clsHardwareInfo
    Private _intStartAddress As Integer
    Private _intParamGroupNumber As Integer
    Private _dicDataElements As New Dictionary(Of Integer, Byte())
    Private _intFwGroupID As Integer

    Private slGroupData As New SortedList(Of Integer, Byte())
    Private iBlockSize As Integer
    Private iMaxAlignment As Integer = 1
    Private iPreGroupPaddingBytes As Integer = 0
    Private iGroupPaddingBytes As Integer = 0

    ''' <summary>
    ''' constructor for empty payloads used to transfer partly filled payloads between different classes
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' constructor for filled payloads (FPS, FGS...)
    ''' </summary>
    ''' <param name="oFirmware"></param>
    ''' <param name="oParameterSet"></param>
    ''' <param name="oFwGroup"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal oFirmware As clsFirmware, ByVal oParameterSet As clsParameterSet, ByVal oFwGroup As clsFWParametergroup, ByVal oHardwareInfo As clsHardwareInfo)

        _oHWInfo = oHardwareInfo
        ' Overrides the default of 1, which means no extra alignment.
        iMaxAlignment = oFwGroup.MaxAlignment
        Dim b() As Byte = clsEpromImageHelper.getFWParamGroupAsByteArray(oFirmware, oParameterSet, oFwGroup, oHardwareInfo)
        ' Indexer assignment, so this entry replaces any earlier data for the same parameter set.
        _dicDataElements(oParameterSet.ID) = b
        _intFwGroupID = oFwGroup.ID

    End Sub

    ''' <summary>
    ''' maximum alignment of group data
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property MaxAlignment() As Integer
        Get
            Return iMaxAlignment
        End Get
        Set(ByVal value As Integer)
            iMaxAlignment = value
        End Set
    End Property

    ''' <summary>
    ''' padding preceeding the group
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Property PreGroupPaddingBytes() As Integer
        Get
            Return iPreGroupPaddingBytes
        End Get
        Set(ByVal value As Integer)
            iPreGroupPaddingBytes = value
        End Set
    End Property

    ''' <summary>
    ''' padding following the group
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property GroupPaddingBytes() As Integer
        Get
            Return iGroupPaddingBytes
        End Get
        Set(ByVal value As Integer)
            iGroupPaddingBytes = value
        End Set
    End Property


    Public ReadOnly Property Length() As Integer
        Get
            Return getPayloadLength()
        End Get

    End Property

    Public Property BlockSize() As Integer
        Get
            Return iBlockSize
        End Get
        Set(ByVal value As Integer)
            iBlockSize = value
        End Set
    End Property

    Public Property StartAddress() As Integer
        Get
            Return _intStartAddress
        End Get
        Set(ByVal value As Integer)
            _intStartAddress = value
        End Set
    End Property

    Public Property GroupNumber() As Integer
        Get
            Return _intParamGroupNumber
        End Get
        Set(ByVal value As Integer)
            _intParamGroupNumber = value
        End Set
    End Property

    Public ReadOnly Property ArraySize() As Integer
        Get
            Return _dicDataElements.Count
        End Get
    End Property

    Public Sub addDataElement(intParameterSetId As Integer, ByVal oData As Byte())

        ' A parameter set ID that is already present is ignored, so the first data added wins.
        If _dicDataElements.ContainsKey(intParameterSetId) = False Then
            _dicDataElements.Add(intParameterSetId, oData)
        End If

    End Sub

    ''' <summary>
    ''' The argument is used as the parameter set ID key; an unknown ID throws KeyNotFoundException.
    ''' </summary>
    Public Function getDataElement(ByVal intArrayIndex As Integer) As Byte()

        Return _dicDataElements(intArrayIndex)

    End Function

    Private Function getPayloadLength() As Integer

        Dim intLength As Integer = 0
        For Each bData As Byte() In _dicDataElements.Values
            intLength += bData.Length
        Next

        ' Only the filled-payload constructor sets hardware info; without it no alignment is applied.
        If _oHWInfo IsNot Nothing AndAlso _oHWInfo.UseAlignment Then
            ' Reading Length recomputes the group padding and stores it as a side effect, so it
            ' always matches the current data elements.
            GroupPaddingBytes = getGroupPaddingBytes(intLength)
            intLength += GroupPaddingBytes
        Else
            GroupPaddingBytes = 0
        End If

        Return intLength

    End Function

    ''' <summary>
    '''Get trailing bytes after a group which dependes on the maximum
    '''alignment of the batch (i.e. if for emc reason, fwgroup16 has to be 
    '''aligned on a 64 bit boundary, all elements have to occupy size which is 
    ''' divisible by 8)
    ''' </summary>
    ''' <param name="intGroupLength"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getGroupPaddingBytes(ByVal intGroupLength As Integer) As Integer

        Dim iPaddingBytes As Integer = 0

        If _oHWInfo.UseAlignment Then
            ' The group length is passed in bits and the aligned result turned back into bytes,
            ' rounded up. If the aligned offset comes back as 64 for a 5-byte group, the aligned
            ' size is 8 bytes and 3 padding bytes follow.
            Dim iAlignedSize As Integer = CInt(Math.Ceiling(clsConvert.getAlignedOffset((intGroupLength * 8), MaxAlignment) / 8))
            ' Padding is never negative; a group already on the boundary gets none.
            If iAlignedSize > intGroupLength Then
                iPaddingBytes = iAlignedSize - intGroupLength
            Else
                iPaddingBytes = 0
            End If
        End If

        Return iPaddingBytes

    End Function

    Public Function getPayloadObjectAsByteArray() As Byte()

        Dim bData(getPayloadLength - 1) As Byte
        Dim bElementData As Byte()

        Dim intStartIndex As Integer = 0
        If _oHWInfo IsNot Nothing AndAlso _oHWInfo.UseAlignment Then
            ' With alignment the array is made again with the pre-group padding in front. The
            ' leading and trailing padding bytes stay zero because a new Byte array starts zeroed.
            ReDim bData(PreGroupPaddingBytes + getPayloadLength - 1)
            intStartIndex = PreGroupPaddingBytes
        End If

        ' Elements are written back to back with no padding between them; only the group as a
        ' whole is padded.
        For Each iId As Integer In _dicDataElements.Keys

            bElementData = _dicDataElements(iId)
            clsConvert.insertByteArrayIntoContainer(bData, bElementData, intStartIndex)
            intStartIndex += bElementData.Length

        Next

        Return bData

    End Function

    ''' <summary>
    ''' Method for Hexisystem-Payloads during transfer
    ''' </summary>
    ''' <param name="iIndex"></param>
    ''' <param name="bGroupData"></param>
    ''' <remarks></remarks>
    Public Sub addGroupData(ByVal iIndex As Integer, ByVal bGroupData As Byte())
        ' SortedList.Add throws on a duplicate index, and getGroupData returns groups by that
        ' index.
        slGroupData.Add(iIndex, bGroupData)
    End Sub

    Public Function getGroupData(ByVal iIndex As Integer) As Byte()
        Return slGroupData(iIndex)
    End Function

End Class
End Namespace
