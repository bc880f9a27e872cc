' Holds one data-source row as an index-ordered list of column values. It also keeps the source
' object the row was built from, so a comparer can sort rows by that object.
Namespace EnhancedDataGridView
    Friend Class DataSourceRow
        Inherits CollectionBase

        Private oDSManager As DataSourceManager
        Private oBoundItem As Object

        Public Sub New(ByRef oManager As DataSourceManager, ByRef oBoundItem As Object)
            oDSManager = oManager
            Me.oBoundItem = oBoundItem
        End Sub

        Default Public ReadOnly Property Item(ByVal intIndex As Integer) As Object
            Get
                Return List(intIndex)
            End Get
        End Property

        Public ReadOnly Property BoundItem() As Object
            Get
                Return oBoundItem
            End Get
        End Property

        ''' <summary>
        ''' Returns the column's value converted with CStr; an index outside the list throws.
        ''' </summary>
        Public Function getGroupName(ByVal intColumnIndex As Integer) As String
            Return CStr(Me.List(intColumnIndex))
        End Function

        Public Function Add(ByRef oVal As Object) As Integer
            Return MyBase.List.Add(oVal)
        End Function
    End Class
End Namespace
