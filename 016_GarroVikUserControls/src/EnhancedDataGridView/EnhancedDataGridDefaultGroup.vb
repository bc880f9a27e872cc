Namespace EnhancedDataGridView
    ''' <summary>
    ''' Groups rows by equal values of the group column. The grid clones this template for each
    ''' group; the header row shows Text.
    ''' </summary>
    Public Class EnhancedDataGridDefaultGroup
        Implements IEnhancedDataGridGroup

        ''' <summary>
        ''' Value shared by every row of this group; CompareTo matches row values against it by
        ''' their text.
        ''' </summary>
        Protected oVal As Object
        Protected strText As String
        Protected bCollapsed As Boolean
        Protected oColumn As DataGridViewColumn
        ''' <summary>
        ''' Number of rows in the group, shown in Text; Clone does not copy it, so each clone starts
        ''' at 0 and the count is set separately.
        ''' </summary>
        Protected intItemCount As Integer
        ''' <summary>
        ''' Starting height, which Clone carries over to every group made from this template.
        ''' </summary>
        Protected intHeight As Integer = 34

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Example: column "Type", value "Motor" with 2 rows gives "Type: Motor (2 items)".
        ''' </summary>
        Public Overridable Property Text() As String Implements IEnhancedDataGridGroup.Text
            Get
                ' Without a column the text is only the value and the count, e.g. value "Motor"
                ' with 1 row gives "Motor (1 item)"; a value of Nothing is shown as no text.
                If oColumn Is Nothing Then
                    ' The count reads "1 item" only for exactly one row; 0 gives "0 items".
                    Return String.Format("{0} ({1})", If(oVal, "").ToString, IIf(intItemCount = 1, "1 item", intItemCount.ToString + " items"))
                End If
                Return String.Format("{0}: {1} ({2})", oColumn.HeaderText, If(oVal, "").ToString, IIf(intItemCount = 1, "1 item", intItemCount.ToString + " items"))
            End Get
            Set(ByVal Value As String)
                strText = Value
            End Set
        End Property

        Public Overridable Property Value() As Object Implements IEnhancedDataGridGroup.Value
            Get
                Return oVal
            End Get
            Set(ByVal Value As Object)
                oVal = Value
            End Set
        End Property

        Public Overridable Property Collapsed() As Boolean Implements IEnhancedDataGridGroup.Collapsed
            Get
                Return bCollapsed
            End Get
            Set(ByVal Value As Boolean)
                bCollapsed = Value
            End Set
        End Property

        Public Overridable Property Column() As DataGridViewColumn Implements IEnhancedDataGridGroup.Column
            Get
                Return oColumn
            End Get
            Set(ByVal Value As DataGridViewColumn)
                oColumn = Value
            End Set
        End Property

        ''' <summary>
        ''' Without a group column the grid groups by the first value of each row, so 0.
        ''' </summary>
        Public Overridable ReadOnly Property ColumnIndex() As Integer Implements IEnhancedDataGridGroup.ColumnIndex
            Get
                If oColumn Is Nothing Then
                    Return 0
                End If
                Return oColumn.Index
            End Get
        End Property

        Public Overridable Property ItemCount() As Integer Implements IEnhancedDataGridGroup.ItemCount
            Get
                Return intItemCount
            End Get
            Set(ByVal Value As Integer)
                intItemCount = Value
            End Set
        End Property

        Public Overridable Property Height() As Integer Implements IEnhancedDataGridGroup.Height
            Get
                Return intHeight
            End Get
            Set(ByVal Value As Integer)
                intHeight = Value
            End Set
        End Property

        ''' <summary>
        ''' Copies column, value, collapsed state, text and height into a new default group; a
        ''' subclass that overrides nothing here still gets a plain EnhancedDataGridDefaultGroup
        ''' back.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Dim oNewGroup As New EnhancedDataGridDefaultGroup()
            oNewGroup.oColumn = oColumn
            oNewGroup.oVal = oVal
            oNewGroup.bCollapsed = bCollapsed
            oNewGroup.strText = strText
            oNewGroup.intHeight = intHeight
            Return oNewGroup
        End Function

        ''' <summary>
        ''' Compares the group value with a row value by their text; Nothing equals only Nothing.
        ''' </summary>
        Public Overridable Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            ' A Nothing value sorts before any other value, and two Nothing values are equal.
            If oVal Is Nothing AndAlso obj Is Nothing Then
                Return 0
            ElseIf oVal Is Nothing Then
                Return -1
            ElseIf obj Is Nothing Then
                Return 1
            End If
            ' Values compare as text, so 5 against 10 compares "5" with "10" and returns a
            ' positive result, because "1" sorts before "5".
            Return String.Compare(oVal.ToString, obj.ToString)
        End Function
    End Class
End Namespace
