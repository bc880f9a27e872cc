Namespace EnhancedDataGridView
Public Interface IEnhancedDataGridViewColumn
    ''' <summary>
    ''' When true, this column is flagged to show differences between rows.
    ''' </summary>
    Property IsDiffRow As Boolean
End Interface
End Namespace
