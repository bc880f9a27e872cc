' Describes a group of grid rows: its label, shared value, collapsed state, grouping column, row
' count and height.
Imports System.Windows.Forms

Namespace EnhancedDataGridView
Public Interface IEnhancedDataGridGroup
    Inherits ICloneable, IComparable
    Property Text As String
    Property Value As Object
    Property Collapsed As Boolean
    Property Column As DataGridViewColumn
    ReadOnly Property ColumnIndex As Integer
    Property ItemCount As Integer
    Property Height As Integer
End Interface
End Namespace
