' Sorts DataSourceRow objects by passing each row's bound item, not its column values, to a
' wrapped IComparer. Both arguments must be DataSourceRow, or DirectCast throws.
Namespace EnhancedDataGridView
    Friend Class DataSourceRowComparer
        Implements IComparer

        Private oBaseComparer As IComparer

        Public Sub New(ByVal oBaseComparer As IComparer)
            Me.oBaseComparer = oBaseComparer
        End Sub

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim oRow As DataSourceRow = DirectCast(x, DataSourceRow)
            Dim oRow2 As DataSourceRow = DirectCast(y, DataSourceRow)

            Return oBaseComparer.Compare(oRow.BoundItem, oRow2.BoundItem)
        End Function
    End Class
End Namespace
