Namespace EnhancedDataGridView
Public Interface IEnhancedDataGridViewColumn
    ''' <summary>
    ''' When true, this column is flagged to show differences between rows.
    ''' </summary>
    Property IsDiffRow As Boolean
    ''' <summary>
    ''' When true, the row highlight colours cells of this column.
    ''' </summary>
    Property ShouldColumnHightLight As Boolean
End Interface
End Namespace
