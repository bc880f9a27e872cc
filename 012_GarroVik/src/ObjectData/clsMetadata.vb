' Keeps metadata elements both as a list and as a dictionary keyed by their type, and rebuilds the
' dictionary from the list whenever MetadataList is assigned. Lookups by type go through
' getMetadataElementHT, which returns Nothing for an absent type.
Namespace ObjectData
<Serializable()> _
Public Class clsMetadata

    Private lstMetadata As New List(Of clsMetadataElement)
    Private dicMetadata As New Dictionary(Of enMetadataType, clsMetadataElement)

    Public Property MetadataList() As List(Of clsMetadataElement)
        Get
            Return lstMetadata
        End Get
        Set(ByVal value As List(Of clsMetadataElement))
            ' Assigning Nothing stores it but leaves the old dictionary in place. Items added to
            ' the list returned by the getter bypass this setter and never reach the dictionary.
            lstMetadata = value
            If Not IsNothing(value) Then

                Call Me.clearMetadataHashTable()


                For Each objMD As clsMetadataElement In value
                    Call Me.addMetadataElementHT(objMD)
                Next
            End If
        End Set
    End Property

    Public ReadOnly Property AreMetadataAvailable() As Boolean
        Get
            ' Judged from the list, so duplicates count and the dictionary is not consulted.
            Return Not IsNothing(lstMetadata) AndAlso lstMetadata.Count > 0
        End Get
    End Property

    Public ReadOnly Property MetadataHTList() As Dictionary(Of enMetadataType, clsMetadataElement)
        Get
            Return dicMetadata
        End Get
    End Property


    Public Sub clearAllMetadata()
        'List
        Me.MetadataList = New List(Of clsMetadataElement)
    End Sub

    Private Sub clearMetadataHashTable()
        dicMetadata = New Dictionary(Of enMetadataType, clsMetadataElement)
    End Sub

    Public Function getMetadataElementHT(ByVal eMetadataType As enMetadataType) As clsMetadataElement


        If dicMetadata.ContainsKey(eMetadataType) Then
            Return dicMetadata(eMetadataType)
        Else
            Return Nothing
        End If

    End Function

    Private Sub addMetadataElementHT(ByVal oMDObj As clsMetadataElement)
        Dim oMDeT As enMetadataType = oMDObj.MetadataTypeEn
        ' The first element of a type wins; later duplicates stay in the list but are not indexed.
        If Not dicMetadata.ContainsKey(oMDeT) Then
            dicMetadata.Add(oMDeT, oMDObj)
        End If
    End Sub
End Class
End Namespace
