' Represents one parameter set's definition block in the image: one byte per global firmware
' parameter group, each holding this set's payload array index, followed by the set's serialized
' metadata. The container fills the group bytes through setPayloadArrayIndex, assigns StartAddress
' during pointer calculation and reads Length to place the next block. MFT rows read StartAddress
' as their pointer.
Imports Garrovik.ObjectData
Imports Garrovik.Tools.Utilities
Imports System.Text
Namespace EpromImage

    ''' <summary>
    ''' Block length is the group count plus the metadata byte length. StartAddress is the absolute
    ''' image offset.
    ''' </summary>
    Public Class clsBasicSParamSetDefinition

        ''' <summary>
        ''' Metadata of the owning parameter set. It stays Nothing for the test constructor, which
        ''' makes the block consist only of group bytes.
        ''' </summary>
        Private _lstMetaData As List(Of clsMetadataElement)
        Private _intStartAddress As Integer
        Private _intEndAddress As Integer
        Private _intCountParamGroups As Integer

        ''' <remarks>Must be sufficient to handle the maximum amount of parameter groups - therefore uses a byte array.</remarks>
        Private _arParamGroup As Byte()

        Private _intLength As Integer

        '''<summary>Used for unit tests</summary>
        Public Sub New(ByVal intCountParamGroups As Integer)
            ' A count of zero produces an empty array, because ReDim to upper bound -1 creates
            ' zero elements.
            _intCountParamGroups = intCountParamGroups
            ReDim _arParamGroup(intCountParamGroups - 1)
        End Sub

        Public Sub New(ByVal oFirmware As clsFirmware, ByVal oParameterSet As clsParameterSet)
            _lstMetaData = oParameterSet.Metadata.MetadataList
            ' The slot count is the global groups of the firmware, read through the list accessor
            ' with argument True.
            _intCountParamGroups = oFirmware.FWParameterGroupListGlobal(True).Count

            'Reserve array for parameter group indexes
            ReDim _arParamGroup(_intCountParamGroups - 1)
        End Sub

        Public ReadOnly Property Length() As Integer
            Get
                ' Serializes the metadata on every call, so the length follows later changes to
                ' the MetaData list.
                Return _arParamGroup.Length + getMetaDataLength()
            End Get
        End Property

        Public Property MetaData() As List(Of clsMetadataElement)
            Get
                Return _lstMetaData
            End Get
            Set(value As List(Of clsMetadataElement))
                _lstMetaData = value
            End Set
        End Property

        Public ReadOnly Property CountParameterGroups() As Integer
            Get
                Return _intCountParamGroups
            End Get
        End Property

        ''' <summary>
        ''' Assigned by setPointer, or by an MFT row's pointer setter, and serialized by the row as
        ''' a 16-bit pointer.
        ''' </summary>
        Public Property StartAddress() As Integer
            Get
                Return _intStartAddress
            End Get
            Set(ByVal value As Integer)
                _intStartAddress = value
            End Set
        End Property

        Public Property EndAddress() As Integer
            Get
                Return _intEndAddress
            End Get
            Set(ByVal value As Integer)
                _intEndAddress = value
            End Set
        End Property

        ''' <summary>
        ''' The index must be below CountParameterGroups, or the array access throws
        ''' IndexOutOfRangeException. Values are bytes, so positions above 255 cannot be stored.
        ''' </summary>
        Public Sub setPayloadArrayIndex(ByVal intParamGroup As Integer, ByVal intPayloadIndex As Byte)
            _arParamGroup(intParamGroup) = intPayloadIndex
        End Sub

        Public Function getPayloadArrayIndex(ByVal intParameterGroup As Integer) As Byte
            Return _arParamGroup(intParameterGroup)
        End Function

        ''' <summary>
        ''' Copies the group bytes to offset 0 and the metadata right after them. For example, three
        ''' groups for set 2 plus 5 metadata bytes give 2, 2, 2, m0 to m4: 8 bytes, matching Length.
        ''' </summary>
        Public Function getParamSetDefinitionAsByteArray() As Byte()

            Dim btPosition As Integer
            Dim btMetaData As Byte()
            Dim intMetadataLength As Integer

            btPosition = _arParamGroup.Length()

            btMetaData = clsMetadataElement.getByteArrayFromMetadataArrayList(_lstMetaData)

            If btMetaData IsNot Nothing Then
                intMetadataLength = btMetaData.Length
            End If

            ' VB array bounds are inclusive, so the upper bound is total length minus 1. Missing
            ' metadata leaves intMetadataLength at 0.
            Dim btResult(btPosition + intMetadataLength - 1) As Byte

            clsConvert.insertByteArrayIntoContainer(btResult, _arParamGroup, 0)
            If btMetaData IsNot Nothing Then
                clsConvert.insertByteArrayIntoContainer(btResult, btMetaData, _arParamGroup.Length)
            End If

            Return btResult
        End Function

        ''' <summary>
        ''' Returns zero only when the list itself is Nothing. Otherwise it uses the serialized byte
        ''' count, consistent with getParamSetDefinitionAsByteArray.
        ''' </summary>
        Public Function getMetaDataLength() As Integer
            Dim stLength As Integer = 0


            If _lstMetaData Is Nothing Then
                stLength = 0
            Else
                stLength = clsMetadataElement.getByteArrayFromMetadataArrayList(_lstMetaData).Length
            End If

            Return stLength
        End Function

        ''' <summary>
        ''' Used for debug output (printImage)
        ''' </summary>
        Public Function printParametersetDefintionen() As String
            Dim builder As New StringBuilder
            Dim i As Integer = 0

            ' Prints one line per group slot with its payload array index, then one line per
            ' metadata entry.
            For i = 0 To Me.CountParameterGroups - 1
                builder.AppendLine("Group Nr.: " & i.ToString & vbTab & " Wert: " & _arParamGroup(i).ToString)
            Next

            If _lstMetaData IsNot Nothing Then
                For Each oMetaData In _lstMetaData
                    builder.AppendLine("Metadaten: ID: " & vbTab & oMetaData.ID.ToString & vbTab & " Name: " & oMetaData.Name & vbTab & " Wert: " & oMetaData.Value)
                Next
            End If

            Return builder.ToString()
        End Function

    End Class

End Namespace
