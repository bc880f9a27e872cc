Imports System.ComponentModel

Namespace EnhancedDataGridView
    ''' <summary>
    ''' Holds the grid's data as DataSourceRows. The source is either the grid itself (its data rows
    ''' are read, group header rows skipped, and each row is the bound item) or a bindable source
    ''' with a data member (a DataTable, DataSet, DataView or list; each list item is the bound item
    ''' and its properties are the columns).
    ''' </summary>
    Friend Class DataSourceManager

        Private oSource As Object
        Private strDataMember As String
        Public alRows As New ArrayList
        Public alColumns As New ArrayList

        Public Sub New(ByVal oDataSource As Object, ByVal strDataMember As String)
            Me.oSource = oDataSource
            Me.strDataMember = strDataMember

            Dim oGrid As DataGridView = TryCast(oDataSource, DataGridView)
            If oGrid IsNot Nothing Then
                readGrid(oGrid)
            Else
                readList()
            End If
        End Sub

        Public ReadOnly Property DataSource() As Object
            Get
                Return oSource
            End Get
        End Property

        ''' <summary>
        ''' Sorts the rows; the comparer gets the bound items (for a grid source its rows).
        ''' </summary>
        Public Sub Sort(ByVal oComparer As IComparer)
            alRows.Sort(New DataSourceRowComparer(oComparer))
        End Sub

        Private Sub readGrid(ByVal oGrid As DataGridView)
            For Each oColumn As DataGridViewColumn In oGrid.Columns
                alColumns.Add(oColumn.Name)
            Next

            For Each oGridRow As DataGridViewRow In oGrid.Rows
                Dim oEnhRow As EnhancedDataGridViewRow = TryCast(oGridRow, EnhancedDataGridViewRow)
                If oGridRow.IsNewRow OrElse (oEnhRow IsNot Nothing AndAlso oEnhRow.IsGroupRow) Then
                    Continue For
                End If

                Dim oRow As New DataSourceRow(Me, oGridRow)
                For Each oCell As DataGridViewCell In oGridRow.Cells
                    oRow.Add(oCell.Value)
                Next
                alRows.Add(oRow)
            Next
        End Sub

        Private Sub readList()
            Dim oList As IList = TryCast(ListBindingHelper.GetList(oSource, strDataMember), IList)
            If oList Is Nothing Then
                Return
            End If

            ' A typed list (DataView) names its columns; other lists take the item's properties.
            Dim oProperties As PropertyDescriptorCollection
            If TypeOf oList Is ITypedList Then
                oProperties = CType(oList, ITypedList).GetItemProperties(Nothing)
            ElseIf oList.Count > 0 Then
                oProperties = TypeDescriptor.GetProperties(oList(0))
            Else
                oProperties = New PropertyDescriptorCollection(Nothing)
            End If
            For Each oProperty As PropertyDescriptor In oProperties
                alColumns.Add(oProperty.Name)
            Next

            For Each oItem As Object In oList
                Dim oRow As New DataSourceRow(Me, oItem)
                For Each oProperty As PropertyDescriptor In oProperties
                    oRow.Add(oProperty.GetValue(oItem))
                Next
                alRows.Add(oRow)
            Next
        End Sub
    End Class
End Namespace
