' Defines the column, cell, row and comparer types behind an enhanced DataGridView: checkbox
' columns that pre-select rows, a checkbox cell that paints an enabled or disabled glyph, text and
' image columns carrying highlight and diff flags, a row that can act as a collapsible group
' header, and comparers that order rows by a group column and then a sort column.
' EnhancedDataGridViewRow.CreateCells turns a raw data array into cell values, inserting an
' initial checked state for each checkbox column and taking data only for the other columns. Group
' rows paint their own header band and icon and skip their cells, while rows of a collapsed group
' report only their Selected state. Each Clone override copies the custom fields after the base
' clone, so rows and columns built from templates keep them.
Namespace EnhancedDataGridView
Public Class EnhancedDataGridViewDisableCheckBoxColumn
    Inherits EnhancedDataGridViewCheckBoxColumn
    ''' <summary>
    ''' Builds the base checkbox column, then swaps the cell template so every new cell in this
    ''' column can draw a disabled glyph.
    ''' </summary>
    Sub New()
        MyBase.New()
        ' Cells the grid creates for this column are copies of this template, which is why its
        ' Clone override carries Enabled over.
        Me.CellTemplate = New EnhancedDataGridViewDisableCheckBoxCell
    End Sub
End Class
''' <summary>
''' Checkbox cell that paints itself. Enabled chooses between the normal and the disabled renderer
''' states in Paint; nothing in this class blocks a click from changing the value.
''' </summary>
Public Class EnhancedDataGridViewDisableCheckBoxCell
    Inherits DataGridViewCheckBoxCell
    ''' <summary>
    ''' Defaults to True, so a new cell draws the normal checked or unchecked glyph until Enabled is
    ''' cleared.
    ''' </summary>
    Private bEnabled As Boolean = True
    Public Property Enabled As Boolean
        Get
            Return bEnabled
        End Get
        Set(ByVal Value As Boolean)
            bEnabled = Value
        End Set
    End Property
    ''' <summary>
    ''' Paints the whole cell itself and never calls the base Paint: first the background, then the
    ''' border, then a CheckBoxRenderer glyph near the centre. The oPaintParts and strErrorText
    ''' arguments are not consulted, so every call draws all three layers.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal graphics As Graphics, _
                                  ByVal oClipBounds As Rectangle, _
                                  ByVal oCellBounds As Rectangle, _
                                  ByVal intRowIndex As Integer, _
                                  ByVal oElementState As DataGridViewElementStates, _
                                  ByVal oValue As Object, _
                                  ByVal oFormattedValue As Object, _
                                  ByVal strErrorText As String, _
                                  ByVal oCellStyle As DataGridViewCellStyle, _
                                  ByVal oAdvancedBorderStyle As DataGridViewAdvancedBorderStyle, _
                                  ByVal oPaintParts As DataGridViewPaintParts)
        Dim oBackgroundColor As SolidBrush = New SolidBrush(oCellStyle.BackColor)
        ' A selected owning row gets the style's SelectionBackColor instead of BackColor, unless
        ' that colour is Transparent, in which case the normal back colour stays.
        If CType(Me.DataGridView.Rows(Me.RowIndex), EnhancedDataGridViewRow)?.Selected And oCellStyle.SelectionBackColor <> Color.Transparent Then
            Me.Style = Me.Style.Clone
            ' The first brush is disposed before it is replaced so that only one brush is alive
            ' when the fill runs.
            oBackgroundColor.Dispose()
            oBackgroundColor = New SolidBrush(oCellStyle.SelectionBackColor)
        End If

        ' The fill covers the full cell bounds, borders included; PaintBorder runs next so the
        ' border lines draw on top of the fill.
        graphics.FillRectangle(oBackgroundColor, oCellBounds)
        oBackgroundColor.Dispose()

        Me.PaintBorder(graphics, oClipBounds, oCellBounds, oCellStyle, oAdvancedBorderStyle)
        Dim rectDisplayed As Rectangle = oCellBounds
        Dim rectBorderWidths As Rectangle = Me.BorderWidths(oAdvancedBorderStyle)
        rectDisplayed.X += rectBorderWidths.X
        rectDisplayed.Y += rectBorderWidths.Y
        rectDisplayed.Height -= rectBorderWidths.Height
        rectDisplayed.Width -= rectBorderWidths.Width
        ' The glyph origin is the cell centre minus 7 on each axis, and CInt rounds halves to
        ' even. Example: X=100, Width=51, Y=20, Height=22 gives 100+25.5-7=118.5, rounded to 118,
        ' and 20+11-7=24.
        Dim oPoint As Point = New Point(CInt((oCellBounds.X + oCellBounds.Width / 2) - 7), CInt((oCellBounds.Y + oCellBounds.Height / 2) - 7))
        ' The state combines Enabled with the cell value. CBool(Nothing) is False, so a cell with
        ' no value draws unchecked.
        Dim state As VisualStyles.CheckBoxState = VisualStyles.CheckBoxState.UncheckedNormal
        If bEnabled Then
            If CBool(Me.Value) Then
                state = VisualStyles.CheckBoxState.CheckedNormal
            Else
                state = VisualStyles.CheckBoxState.UncheckedNormal
            End If
        Else
            If CBool(Me.Value) Then
                state = VisualStyles.CheckBoxState.CheckedDisabled
            Else
                state = VisualStyles.CheckBoxState.UncheckedDisabled
            End If
        End If

        CheckBoxRenderer.DrawCheckBox(graphics, oPoint, state)
    End Sub

    ''' <summary>
    ''' The base Clone creates an instance of the runtime type but knows nothing of Enabled, so the
    ''' flag is copied by hand; otherwise a cloned template would always start enabled.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim oCell As EnhancedDataGridViewDisableCheckBoxCell
        oCell = CType(MyBase.Clone, EnhancedDataGridViewDisableCheckBoxCell)
        oCell.Enabled = Enabled
        Return oCell
    End Function

End Class

''' <summary>
''' Checkbox column used by the enhanced grid for selection. CheckboxMode decides the initial value
''' CreateCells writes into each new row. BaseEnhDataGridViewColumn ties it to a companion text
''' column, and that tie also decides whether the column reserves a slot in the row data array.
''' </summary>
Public Class EnhancedDataGridViewCheckBoxColumn
    Inherits DataGridViewCheckBoxColumn
    Implements IEnhancedDataGridViewColumn
#Region "Fields"
    ''' <summary>
    ''' Reference to a companion text column. When it is set, HasBaseElementForSelection is True and
    ''' CreateCells does not advance its data index past this column.
    ''' </summary>
    Private oBaseEnhDataGridColumn As EnhancedDataGridViewColumn
    Private bIsRowSelectionCheckbox As Boolean = False
    ''' <summary>
    ''' NONE by default, which makes CreateCells give every new row an unchecked value in this
    ''' column.
    ''' </summary>
    Private oCheckboxMode As enCheckboxMode = enCheckboxMode.NONE
    ''' <summary>
    ''' Defaults to True, like the same field in the other column types.
    ''' </summary>
    Private bShouldColumnHighLight As Boolean = True
#End Region
#Region "Interface - IEnhancedDataGridViewColumn"
    ''' <summary>
    ''' The getter and setter just hold the reference; the companion column is never copied here, so
    ''' Clone leaves both columns pointing at the same object.
    ''' </summary>
    Public Property BaseEnhDataGridViewColumn() As GarroVik.UserControls.EnhancedDataGridView.EnhancedDataGridViewColumn
        Get
            Return oBaseEnhDataGridColumn
        End Get
        Set(ByVal Value As EnhancedDataGridViewColumn)
            oBaseEnhDataGridColumn = Value
        End Set
    End Property
    Public ReadOnly Property HasBaseElementForSelection() As Boolean
        Get
            Return Me.BaseEnhDataGridViewColumn IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Determines the Type of the Checkbox. Use the same Column(Index) different
    ''' types lead to confusion!!
    ''' </summary>
    Public Property CheckboxMode() As enCheckboxMode
        Get
            Return Me.oCheckboxMode
        End Get
        Set(ByVal Value As enCheckboxMode)
            Me.oCheckboxMode = Value
        End Set
    End Property
    Public Property IsRowSelectionCheckbox() As Boolean
        Get
            Return bIsRowSelectionCheckbox
        End Get
        Set(ByVal Value As Boolean)
            bIsRowSelectionCheckbox = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines if this column is for HighLightening a row.
    ''' The value is automatically set by GarroVik.UserControls.EnhancedDataGridView.EnhancedDataGridView
    ''' </summary>
    Property ShouldColumnHightLight() As Boolean Implements IEnhancedDataGridViewColumn.ShouldColumnHightLight
        Get
            Return bShouldColumnHighLight
        End Get
        Set(ByVal Value As Boolean)
            bShouldColumnHighLight = Value
        End Set
    End Property
#End Region
#Region "Overrides"
    ''' <summary>
    ''' Stored per column and carried over by Clone.
    ''' </summary>
    Private bIsDiffRow As Boolean = False
    Public Property IsDiffRow() As Boolean Implements IEnhancedDataGridViewColumn.IsDiffRow
        Get
            Return Me.bIsDiffRow
        End Get
        Set(ByVal value As Boolean)
            Me.bIsDiffRow = value
        End Set
    End Property


    ''' <summary>
    ''' MyBase.Clone returns an instance of this runtime type, and the assignment narrows it
    ''' implicitly. The companion column reference is shared, not duplicated.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim oColumn As EnhancedDataGridViewCheckBoxColumn
        oColumn = MyBase.Clone()
        oColumn.BaseEnhDataGridViewColumn = Me.BaseEnhDataGridViewColumn
        oColumn.CheckboxMode = Me.CheckboxMode
        oColumn.IsRowSelectionCheckbox = Me.IsRowSelectionCheckbox
        oColumn.ShouldColumnHightLight = Me.ShouldColumnHightLight
        oColumn.IsDiffRow = Me.IsDiffRow
        Return oColumn
    End Function
#End Region
    ''' <summary>
    ''' Unlike the text column, which is forced read-only, this column stays editable so users can
    ''' toggle its checkboxes.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.ReadOnly = False
    End Sub
#Region "Constants"
    ''' <summary>
    ''' SELECTIONMODE checks only the column whose running counter in CreateCells equals the grid's
    ''' PreSelectionCheckboxColumn. ROWSELECTIONMODE follows the grid's PreSelectionRowSelectionMode
    ''' together with the row's highlight and disabled flags. NONE always yields unchecked.
    ''' </summary>
    Public Enum enCheckboxMode
        NONE
        SELECTIONMODE
        ROWSELECTIONMODE
    End Enum
#End Region
End Class
''' <summary>
''' Image column that plugs into the same highlight and diff scheme as the other enhanced columns.
''' </summary>
Public Class EnhancedDataGridViewImageColumn
    Inherits DataGridViewImageColumn
    Implements IEnhancedDataGridViewColumn
    Sub New()
        MyBase.New()
        ' Image columns are not sortable by default in Windows Forms, so Automatic makes a header
        ' click sort this column.
        Me.SortMode = DataGridViewColumnSortMode.Automatic
        Me.CellTemplate = New DataGridViewImageCell()
    End Sub
#Region "Fields"
    Private bShouldColumnHighLight As Boolean = True
#End Region
#Region "Interface - IEnhancedDataGridViewColumn"
    ''' <summary>
    ''' Determines if this column is for HighLightening a row.
    ''' The value is automatically set by GarroVik.UserControls.EnhancedDataGridView.EnhancedDataGridView
    ''' </summary>
    Property ShouldColumnHightLight() As Boolean Implements IEnhancedDataGridViewColumn.ShouldColumnHightLight
        Get
            Return bShouldColumnHighLight
        End Get
        Set(ByVal Value As Boolean)
            bShouldColumnHighLight = Value
        End Set
    End Property
#End Region


    Private bIsDiffRow As Boolean = False

    Public Property IsDiffRow As Boolean Implements IEnhancedDataGridViewColumn.IsDiffRow
        Get
            Return Me.bIsDiffRow
        End Get
        Set(value As Boolean)
            Me.bIsDiffRow = value
        End Set
    End Property

    ''' <summary>
    ''' Copies the two custom flags after the base clone so that cloned columns keep their highlight
    ''' and diff settings.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim oColumn As EnhancedDataGridViewImageColumn
        oColumn = CType(MyBase.Clone(), EnhancedDataGridViewImageColumn)
        oColumn.ShouldColumnHightLight = Me.ShouldColumnHightLight
        oColumn.IsDiffRow = Me.IsDiffRow
        Return oColumn
    End Function
End Class
''' <summary>
''' Read-only text column. ShowCheckboxCells is checked by CreateCells when this column is the
''' grid's pre-selection target, and ReferencedEnhDataGridViewCheckBoxColumn links it to a paired
''' checkbox column.
''' </summary>
Public Class EnhancedDataGridViewColumn
    Inherits DataGridViewColumn
    Implements IEnhancedDataGridViewColumn
#Region "Fields"
    Private bShowCheckboxCells As Boolean = False
    Private bShowRowSelectionCheckboxCells As Boolean = False
    ''' <summary>
    ''' Paired checkbox column. HasSelectionCheckboxCells is simply whether this reference is set.
    ''' </summary>
    Private oEnhDataGridViewCheckBoxColumn As EnhancedDataGridViewCheckBoxColumn
    ''' <summary>
    ''' Stays an empty string unless a caller sets it; Clone copies it to the new column.
    ''' </summary>
    Private strCheckboxCellsHeader As String = ""
    Private bShouldColumnHighLight As Boolean = True
#End Region

#Region "Properties"
    Private bIsDiffRow As Boolean = False
    Public Property IsDiffRow() As Boolean Implements IEnhancedDataGridViewColumn.IsDiffRow
        Get
            Return Me.bIsDiffRow
        End Get
        Set(ByVal value As Boolean)
            Me.bIsDiffRow = value
        End Set
    End Property


    ''' <summary>
    ''' This reference is only set, if the CheckBoxColumn was added by the DataGridView
    ''' </summary>
    Public Property ReferencedEnhDataGridViewCheckBoxColumn() As EnhancedDataGridViewCheckBoxColumn
        Get
            Return oEnhDataGridViewCheckBoxColumn
        End Get
        Set(ByVal Value As EnhancedDataGridViewCheckBoxColumn)
            oEnhDataGridViewCheckBoxColumn = Value
        End Set
    End Property
    Public ReadOnly Property HasSelectionCheckboxCells() As Boolean
        Get
            Return Me.ReferencedEnhDataGridViewCheckBoxColumn IsNot Nothing
        End Get
    End Property
    ''' <summary>
    ''' If ShowCheckboxCells has been set to true, the displayed cell will be
    ''' a checkbox cell.
    ''' </summary>
    Public Property ShowCheckboxCells() As Boolean
        Get
            Return Me.bShowCheckboxCells
        End Get
        Set(ByVal Value As Boolean)
            Me.bShowCheckboxCells = Value
        End Set
    End Property
    ''' <summary>
    ''' Default is an empty string. You can set the header for this Column
    ''' </summary>
    Public Property CheckboxCellsHeader() As String
        Get
            Return Me.strCheckboxCellsHeader
        End Get
        Set(ByVal Value As String)
            Me.strCheckboxCellsHeader = Value
        End Set
    End Property
    Property ShowRowSelectionCheckboxCells() As Boolean
        Get
            Return bShowRowSelectionCheckboxCells
        End Get
        Set(ByVal Value As Boolean)
            Me.bShowRowSelectionCheckboxCells = Value
        End Set
    End Property
    ''' <summary>
    ''' Determines if this column is for HighLightening a row.
    ''' The value is automatically set by GarroVik.UserControls.EnhancedDataGridView.EnhancedDataGridView
    ''' </summary>
    Property ShouldColumnHightLight() As Boolean Implements IEnhancedDataGridViewColumn.ShouldColumnHightLight
        Get
            Return bShouldColumnHighLight
        End Get
        Set(ByVal Value As Boolean)
            bShouldColumnHighLight = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Copies every custom setting. The paired checkbox column is shared by reference, so the
    ''' original and the copy point at the same column.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim oColumn As EnhancedDataGridViewColumn
        oColumn = MyBase.Clone()
        oColumn.ReferencedEnhDataGridViewCheckBoxColumn = Me.ReferencedEnhDataGridViewCheckBoxColumn
        oColumn.ShowCheckboxCells = Me.ShowCheckboxCells
        oColumn.CheckboxCellsHeader = Me.CheckboxCellsHeader
        oColumn.ShowRowSelectionCheckboxCells = Me.ShowRowSelectionCheckboxCells
        oColumn.ShouldColumnHightLight = Me.ShouldColumnHightLight
        oColumn.IsDiffRow = Me.IsDiffRow
        Return oColumn
    End Function
    ''' <summary>
    ''' Columns start read-only, sortable by header click and with plain text cells.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.ReadOnly = True
        SortMode = DataGridViewColumnSortMode.Automatic
        CellTemplate = New DataGridViewTextBoxCell
    End Sub
End Class
''' <summary>
''' Grid row that is either a data row or, with IsGroupRow set, a header row for an
''' IEnhancedDataGridGroup. Group rows draw a band with the group text and an expand or collapse
''' icon. Data rows in a collapsed group drop every state bit except Selected.
''' </summary>
Public Class EnhancedDataGridViewRow
    Inherits DataGridViewRow
#Region "Fields"
    ''' <summary>
    ''' Chosen at construction through the three-argument constructor; the other two constructors
    ''' pass False.
    ''' </summary>
    Private bIsGroupRow As Boolean
    Private oGroup As IEnhancedDataGridGroup
    Private bIsHighlightRow As Boolean = False
    Private bIsSelectionRowDisabled As Boolean = False
    ''' <summary>
    ''' One-based position of the row's selection checkbox cell; -1, or any value outside 1 to
    ''' Cells.Count, means the row has none.
    ''' </summary>
    Private intSelectionRowIndex As Integer = -1
#End Region
    ''' <summary>
    ''' Created once and shared by every group row's Paint, so painting allocates no brushes; they
    ''' are never disposed.
    ''' </summary>
    Private Shared ReadOnly oBrushGroup As Brush = New SolidBrush(Color.WhiteSmoke)
    Private Shared ReadOnly oBrushLine As Brush = New SolidBrush(Color.FromArgb(230, 172, 46))
    ''' <summary>
    ''' Builds a plain data row that belongs to no group.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing, False)
    End Sub
    ''' <summary>
    ''' Builds a data row (not a header) that belongs to the given group.
    ''' </summary>
    Public Sub New(ByVal oGroup As IEnhancedDataGridGroup)
        Me.New(oGroup, False)
    End Sub
    ''' <summary>
    ''' Sets both fields directly; the other two constructors chain here.
    ''' </summary>
    Public Sub New(ByVal oGroup As IEnhancedDataGridGroup, ByVal bIsGroupRow As Boolean)
        Me.oGroup = oGroup
        Me.bIsGroupRow = bIsGroupRow
    End Sub
#Region "Creating Cells"
    ''' <summary>
    ''' Builds the cell values in column order and hands them to the base CreateCells. Checkbox
    ''' columns get a computed Boolean. Every other column takes the next element of oDataArray, or
    ''' an empty string once the array runs out; elements past the last such column are ignored.
    ''' Neither argument is reassigned, although both are ByRef.
    ''' </summary>
    Public Overloads Sub CreateCells(ByRef oEnhDataGridView As EnhancedDataGridView, ByRef oDataArray As Object())
        ' A Static local in an instance method is kept per row instance, so the redirect below
        ' runs on a row's calls until one of them finds a checkbox column.
        Static bIsFirstCall As Boolean = True
        Dim oObjectsList As New ArrayList
        Dim intColCount As Integer = 0

        ' Runs only when the grid allows a single selection checkbox column and
        ' PreSelectionCheckboxColumn lies between 0 and Columns.Count-1. If that column is not a
        ' text column showing checkbox cells, the grid's PreSelectionCheckboxColumn is rewritten
        ' to the index of the first checkbox column in Columns order, not display order. The
        ' change affects every later call on any row.
        If bIsFirstCall AndAlso Not oEnhDataGridView.MultiSelectionCheckboxColumns AndAlso (oEnhDataGridView.PreSelectionCheckboxColumn >= 0 And oEnhDataGridView.PreSelectionCheckboxColumn <= oEnhDataGridView.Columns.Count - 1) Then
            Dim oColumn As EnhancedDataGridViewColumn = TryCast(oEnhDataGridView.Columns.Item(oEnhDataGridView.PreSelectionCheckboxColumn), EnhancedDataGridViewColumn)
            If oColumn Is Nothing OrElse Not oColumn.ShowCheckboxCells Then
                Dim i As Integer = 0
                For Each oCol As DataGridViewColumn In oEnhDataGridView.Columns
                    If TypeOf (oCol) Is EnhancedDataGridViewCheckBoxColumn Then
                        oEnhDataGridView.PreSelectionCheckboxColumn = i
                        ' The flag is cleared only when a checkbox column was found; if the grid
                        ' has none, the search repeats on the row's next call.
                        bIsFirstCall = False
                        Exit For
                    End If
                    i += 1
                Next
            End If
        End If

        ' intColCount does two jobs: it indexes oDataArray and it is the counter compared with
        ' PreSelectionCheckboxColumn. Example with columns [text A, checkbox C, text B] and data
        ' [a, x, b]: if C has no companion column, A takes a, C compares with 1 and moves the
        ' counter to 2, and B takes b, so x is skipped. If C has a companion, B takes x instead.
        For Each oColumn As DataGridViewColumn In oEnhDataGridView.Columns
            If TypeOf (oColumn) Is EnhancedDataGridViewCheckBoxColumn Then
                Dim oColumCheck As EnhancedDataGridViewCheckBoxColumn = oColumn
                Select Case oColumCheck.CheckboxMode
                    Case EnhancedDataGridViewCheckBoxColumn.enCheckboxMode.SELECTIONMODE
                        If intColCount = oEnhDataGridView.PreSelectionCheckboxColumn Then
                            oObjectsList.Add(True)
                        Else
                            oObjectsList.Add(False)
                        End If
                    Case EnhancedDataGridViewCheckBoxColumn.enCheckboxMode.ROWSELECTIONMODE
                        Select Case oEnhDataGridView.PreSelectionRowSelectionMode
                            Case EnhancedDataGridView.enPreSelectionRowSelectionMode.ALL
                                ' With ALL, every row whose selection is not disabled starts
                                ' checked; a disabled row starts unchecked.
                                If Not Me.IsSelectionRowDisabled Then
                                    oObjectsList.Add(True)
                                Else
                                    oObjectsList.Add(False)
                                End If
                            Case EnhancedDataGridView.enPreSelectionRowSelectionMode.HIGHLIGHTED
                                ' HIGHLIGHTED pre-checks only highlighted rows whose selection is
                                ' enabled. Because And is not short-circuiting, both flags are
                                ' always read.
                                If Me.IsHightLightRow And Not Me.IsSelectionRowDisabled Then
                                    oObjectsList.Add(True)
                                Else
                                    oObjectsList.Add(False)
                                End If
                            Case EnhancedDataGridView.enPreSelectionRowSelectionMode.NON_HIGHLIGHTED
                                ' NON_HIGHLIGHTED is the mirror case: only rows that are not
                                ' highlighted and whose selection is enabled start checked.
                                If Not IsHightLightRow And Not Me.IsSelectionRowDisabled Then
                                    oObjectsList.Add(True)
                                Else
                                    oObjectsList.Add(False)
                                End If
                            Case EnhancedDataGridView.enPreSelectionRowSelectionMode.NONE
                                oObjectsList.Add(False)
                            Case Else
                                oObjectsList.Add(False)
                        End Select
                    Case EnhancedDataGridViewCheckBoxColumn.enCheckboxMode.NONE
                        oObjectsList.Add(False)
                    Case Else
                        oObjectsList.Add(False)
                End Select
                ' A checkbox column with no companion column still moves the counter, so it
                ' reserves one slot of oDataArray that is never read. A checkbox column with a
                ' companion takes no slot.
                If Not oColumCheck.HasBaseElementForSelection Then
                    intColCount += 1
                End If
            Else
                ' If the array is shorter than the number of data columns, the remaining cells get
                ' an empty string instead of raising an index error; an empty array therefore
                ' fills every data column with "".
                If intColCount <= oDataArray.Length - 1 Then
                    oObjectsList.Add(oDataArray(intColCount))
                    intColCount += 1
                Else
                    oObjectsList.Add("")
                End If
            End If
        Next

        ' The base overload creates one cell per grid column and assigns the values in order, so
        ' the list must follow the order of the Columns collection.
        MyBase.CreateCells(CType(oEnhDataGridView, DataGridView), oObjectsList.ToArray)
    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' Represents the Group which contains this DataGridViewRow. Usually the 
    ''' value must be provided by a call to EnhancedDataGridView.PrepareGroupRow()
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property Group() As GarroVik.UserControls.EnhancedDataGridView.IEnhancedDataGridGroup
        Get
            Return oGroup
        End Get
        Set(ByVal Value As IEnhancedDataGridGroup)
            oGroup = Value
        End Set
    End Property
    ''' <summary>
    ''' Represents the Group which contains this DataGridViewRow. Usually the 
    ''' value must be provided by a call to EnhancedDataGridView.PrepareGroupRow()
    ''' Rows which have the ''IsGroupRow'' set to true won't be hightlighted by 
    ''' EnhancedDataGridView.HightLightRow as well as won't be expanded/collapsed
    ''' by EnhancedDataGridView.ExpandFirstLevelGroups().
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property IsGroupRow() As Boolean
        Get
            Return bIsGroupRow
        End Get
        Set(ByVal Value As Boolean)
            bIsGroupRow = Value
        End Set
    End Property
    ''' <summary>
    ''' Determines if this row is htightlighted
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property IsHightLightRow() As Boolean
        Get
            Return bIsHighlightRow
        End Get
        Set(ByVal Value As Boolean)
            bIsHighlightRow = Value
        End Set
    End Property

    ''' <summary>
    ''' Determines if the Selection at a RowSelection DataGridViewCheckBoxCell
    ''' is disabled. Only the DataGridViewCheckBoxCell cell is disabled for check
    ''' changes. There is no effect on BackgroundColor, ForeColor or ReadOnly for the 
    ''' Cell.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Property IsSelectionRowDisabled() As Boolean
        Get
            Return bIsSelectionRowDisabled
        End Get
        Set(ByVal Value As Boolean)
            bIsSelectionRowDisabled = Value
        End Set
    End Property
    Public Property SelectionRowIndex() As Integer
        Get
            Return intSelectionRowIndex
        End Get
        Set(ByVal Value As Integer)
            intSelectionRowIndex = Value
        End Set
    End Property
    ''' <summary>
    ''' If the row can be selected it represents a DataGridViewCheckBoxCell. And the property
    ''' is mapped to the related Cell
    ''' </summary>
    <System.ComponentModel.Category("UserDefined Settings")> _
    Public ReadOnly Property IsRowSelected() As Boolean
        Get
            ' Group rows are never reported as selected, whatever their cells hold.
            If Not Me.IsGroupRow Then
                Dim bIsRowSelected As Boolean = False
                ' The index is one-based: SelectionRowIndex 3 reads Cells(2). The value goes
                ' through CStr and Boolean.TryParse, so True reads as "True" and parses. Nothing
                ' becomes an empty string, fails to parse and yields False.
                If Me.SelectionRowIndex >= 1 And Me.SelectionRowIndex <= Me.Cells.Count AndAlso Boolean.TryParse(CStr(Me.Cells(Me.SelectionRowIndex - 1).Value), bIsRowSelected) Then
                    Return bIsRowSelected
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End Get

    End Property
    ''' <summary>
    ''' Write-only counterpart of IsRowSelected that writes to the same cell.
    ''' </summary>
    <System.ComponentModel.Category("UserDefined Settings")> _
    Public WriteOnly Property SetRowSelectionState() As Boolean
        Set(ByVal bValue As Boolean)
            If Not Me.IsGroupRow AndAlso Me.SelectionRowIndex >= 1 And Me.SelectionRowIndex <= Me.Cells.Count Then
                ' Uses the same one-based offset as IsRowSelected. Group rows, and indices outside
                ' 1 to Cells.Count, leave the cells untouched.
                Me.Cells(Me.SelectionRowIndex - 1).Value = bValue
            End If
        End Set
    End Property
#End Region
    ''' <summary>
    ''' This represents a bug in the .NET2.0 behaviour. GetState seems to search for the distinct state and returns
    ''' true if and only if the rows state directly contains the requested state. I changed the behaviour in this way,
    ''' rows become invisible, if the rows Selected-Property is False.
    ''' </summary>
    Public Overrides Function GetState(ByVal intRowIndex As Integer) As System.Windows.Forms.DataGridViewElementStates
        ' For a data row whose group is collapsed, the base state is masked down to the Selected
        ' bit alone, dropping Visible, Displayed and every other flag. oGroup?.Collapsed is
        ' Nothing when the row has no group, and If treats that as False, so ungrouped rows fall
        ' through to the unmasked state.
        If Not Me.IsGroupRow Then
            If oGroup?.Collapsed Then
                Return MyBase.GetState(intRowIndex) And DataGridViewElementStates.Selected
            End If
        End If
        Return MyBase.GetState(intRowIndex)
    End Function
    ''' <summary>
    ''' Reports whether a click landed on a group row's expand or collapse icon. Data rows, clicks
    ''' on the row header (ColumnIndex below 0) and clicks on any column except the first visible
    ''' one by DisplayIndex return False.
    ''' </summary>
    Friend Function isIconHit(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) As Boolean
        If e.ColumnIndex < 0 Then
            Return False
        Else
            Dim enhgrid As EnhancedDataGridView = CType(Me.DataGridView, EnhancedDataGridView)
            Dim rowbounds As Rectangle = enhgrid.GetRowDisplayRectangle(Me.Index, False)
            Dim X As Integer = e.X
            Dim column As DataGridViewColumn = enhgrid.Columns(e.ColumnIndex)

            ' The hit box lies strictly between Left+4 and Left+16 horizontally, and strictly
            ' between Height-18 and Height-7 vertically. That is the area of the 11 by 11 icon
            ' Paint draws 4 pixels in and 18 above the bottom. Example: for a row 22 pixels high,
            ' e.Y must be 5 through 14.
            If bIsGroupRow AndAlso column Is enhgrid.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).FirstOrDefault() AndAlso X > (rowbounds.Left + 4) AndAlso X < (rowbounds.Left + 16) AndAlso e.Y > rowbounds.Height - 18 AndAlso e.Y < rowbounds.Height - 7 Then
                Return True
            End If
            Return False
        End If
    End Function
#Region "Overrides"
    ''' <summary>
    ''' A group row draws its header band before the base Paint runs. The band needs the row's Group
    ''' to be set, since oGroup.Text and oGroup.Collapsed are read without a check. Data rows go
    ''' straight to the base Paint.
    ''' </summary>
    Protected Overrides Sub Paint(ByVal graphics As System.Drawing.Graphics, ByVal rectClipBounds As System.Drawing.Rectangle, ByVal rectRowBounds As System.Drawing.Rectangle, ByVal intRowIndex As Integer, ByVal oRowState As System.Windows.Forms.DataGridViewElementStates, ByVal bIsFirstDisplayedRow As Boolean, ByVal bIsLastVisibleRow As Boolean)
        If bIsGroupRow Then
            Dim oDataGridView As EnhancedDataGridView = Me.DataGridView
            ' When row headers are hidden the offset is 0, so the band starts at the left edge of
            ' the columns area.
            Dim rowHeadersOffset As Integer = CInt(IIf(oDataGridView.RowHeadersVisible, oDataGridView.RowHeadersWidth, 0))
            Dim columnsWidth As Integer = oDataGridView.Columns.GetColumnsWidth(DataGridViewElementStates.Displayed)
            Dim r As Rectangle = oDataGridView.GetRowDisplayRectangle(Me.Index, True)


            ' The band starts after the row headers, minus the horizontal scroll offset, and spans
            ' the width of the displayed columns. Example: headers 41 wide, scroll offset 10 and
            ' Left 0 put the band at x=31. The height is one less than the row so the bottom pixel
            ' stays free.
            graphics.FillRectangle(oBrushGroup, rectRowBounds.Left + rowHeadersOffset - oDataGridView.HorizontalScrollingOffset, rectRowBounds.Top, columnsWidth, rectRowBounds.Height - 1)
            ' The group text starts 23 pixels right of the header edge, leaving room for the icon
            ' at offset 4, and 18 pixels above the row's bottom.
            graphics.DrawString(oGroup.Text, oDataGridView.Font, Brushes.Black, rowHeadersOffset - oDataGridView.HorizontalScrollingOffset + 23, rectRowBounds.Bottom - 18)
            ' A 2-pixel line in oBrushLine along the bottom of the band separates the header from
            ' the rows below it.
            graphics.FillRectangle(oBrushLine, rectRowBounds.Left + rowHeadersOffset - oDataGridView.HorizontalScrollingOffset, rectRowBounds.Bottom - 2, columnsWidth - 1, 2)

            ' Only with Single or SingleVertical cell borders does a 1-pixel line close the band's
            ' right edge at the last displayed column.
            If oDataGridView.CellBorderStyle = DataGridViewCellBorderStyle.SingleVertical OrElse _
                oDataGridView.CellBorderStyle = DataGridViewCellBorderStyle.Single Then
                graphics.FillRectangle(oBrushLine, rectRowBounds.Left + rowHeadersOffset - oDataGridView.HorizontalScrollingOffset + columnsWidth - 1, rectRowBounds.Top, 1, rectRowBounds.Height)
            End If
            ' A collapsed group shows ExpandIcon and an expanded one shows CollapseIcon. Either
            ' image may be Nothing, in which case no icon is drawn.
            If oGroup.Collapsed Then
                If (oDataGridView.ExpandIcon IsNot Nothing) Then
                    graphics.DrawImage(oDataGridView.ExpandIcon, rectRowBounds.Left + rowHeadersOffset - oDataGridView.HorizontalScrollingOffset + 4, rectRowBounds.Bottom - 18, 11, 11)
                End If
            Else
                If (oDataGridView.CollapseIcon IsNot Nothing) Then
                    graphics.DrawImage(oDataGridView.CollapseIcon, rectRowBounds.Left + rowHeadersOffset - oDataGridView.HorizontalScrollingOffset + 4, rectRowBounds.Bottom - 18, 11, 11)
                End If
            End If
        End If
        MyBase.Paint(graphics, rectClipBounds, rectRowBounds, intRowIndex, oRowState, bIsFirstDisplayedRow, bIsLastVisibleRow)
    End Sub
    ''' <summary>
    ''' Group rows skip cell painting entirely so their cells never draw over the band; data rows
    ''' paint normally.
    ''' </summary>
    Protected Overrides Sub PaintCells(ByVal graphics As System.Drawing.Graphics, ByVal clipBounds As System.Drawing.Rectangle, ByVal rowBounds As System.Drawing.Rectangle, ByVal rowIndex As Integer, ByVal rowState As System.Windows.Forms.DataGridViewElementStates, ByVal isFirstDisplayedRow As Boolean, ByVal isLastVisibleRow As Boolean, ByVal paintParts As System.Windows.Forms.DataGridViewPaintParts)
        If Not bIsGroupRow Then
            MyBase.PaintCells(graphics, clipBounds, rowBounds, rowIndex, rowState, isFirstDisplayedRow, isLastVisibleRow, paintParts)
        End If
    End Sub

    ''' <summary>
    ''' Copies the custom flags after the base clone. Group is shared by reference, so the clone
    ''' belongs to the same group object.
    ''' </summary>
    Public Overrides Function Clone() As Object
        Dim oGridRow As EnhancedDataGridViewRow
        oGridRow = MyBase.Clone()
        oGridRow.Group = Me.Group
        oGridRow.IsGroupRow = Me.IsGroupRow
        oGridRow.IsHightLightRow = Me.IsHightLightRow
        oGridRow.IsSelectionRowDisabled = Me.IsSelectionRowDisabled
        oGridRow.SelectionRowIndex = Me.SelectionRowIndex
        Return oGridRow
    End Function
#End Region

End Class

''' <summary>
''' Row comparer for grouped sorting. It first compares the group column with the supplied group
''' comparer, then breaks ties on a separate sort column with the column comparer. Each step has its
''' own direction multiplier of +1 or -1. A Nothing value goes last whatever the direction, because
''' the 1 and -1 for that case are not multiplied.
''' </summary>
Class EnhancedDataGridRowCompoundGroupComparer
    Implements IComparer
    Private oDirection As ComponentModel.ListSortDirection
    Private intSortColumnIndex As Integer
    Private intGroupColumnIndex As Integer
    Private oSortOrderModifier As System.ComponentModel.ListSortDirection
    Private oGroupSortOrderModifier As System.ComponentModel.ListSortDirection
    Private oGroupComparer As IComparer
    Private oColumnComparer As IComparer

    Public Sub New(ByVal oGroupComparer As IComparer, _
                   ByVal intGroupColumnIndex As Integer, _
                   ByVal groupOrder As System.ComponentModel.ListSortDirection, _
                   ByVal oColumnComparer As IComparer, _
                   ByVal intSortColumnIndex As Integer, _
                   ByVal sortOrder As System.ComponentModel.ListSortDirection)
        Me.intSortColumnIndex = intSortColumnIndex
        Me.intGroupColumnIndex = intGroupColumnIndex
        Me.oSortOrderModifier = sortOrder
        Me.oGroupSortOrderModifier = groupOrder
        Me.oGroupComparer = oGroupComparer
        Me.oColumnComparer = oColumnComparer
    End Sub
    ''' <summary>
    ''' Any exception, such as a failed cast or a bad column index, is caught and the result
    ''' computed so far is returned. A failure before any comparison therefore makes the rows
    ''' compare equal.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim intResult As Integer = 0

        Try
            Dim xrow As EnhancedDataGridViewRow = CType(x, EnhancedDataGridViewRow)
            Dim yrow As EnhancedDataGridViewRow = CType(y, EnhancedDataGridViewRow)

            'Compare GroupValues
            If xrow.Cells(intGroupColumnIndex).Value IsNot Nothing AndAlso _
               yrow.Cells(intGroupColumnIndex).Value IsNot Nothing Then
                'Compare Group-Values together
                intResult = oGroupComparer.Compare(xrow.Cells(intGroupColumnIndex).Value, yrow.Cells(intGroupColumnIndex).Value) * _
                            CInt(IIf(oGroupSortOrderModifier = ComponentModel.ListSortDirection.Ascending, 1, -1))

            ElseIf xrow.Cells(intGroupColumnIndex).Value Is Nothing AndAlso _
               yrow.Cells(intGroupColumnIndex).Value IsNot Nothing Then
                'Sort xrow to the end
                intResult = 1
            ElseIf xrow.Cells(intGroupColumnIndex).Value IsNot Nothing AndAlso _
               yrow.Cells(intGroupColumnIndex).Value Is Nothing Then
                'Sort yrow to the end
                intResult = -1
            End If
            ' The sort column is consulted only when the group step tied, an index of -1 was not
            ' passed, and the sort column differs from the group column.
            If intResult = 0 AndAlso intSortColumnIndex > -1 AndAlso intSortColumnIndex <> intGroupColumnIndex Then
                'Compare SortValues
                If xrow.Cells(intSortColumnIndex).Value IsNot Nothing AndAlso _
                    yrow.Cells(intSortColumnIndex).Value IsNot Nothing Then
                    intResult = oColumnComparer.Compare(xrow.Cells(intSortColumnIndex).Value, yrow.Cells(intSortColumnIndex).Value) * _
                        CInt(IIf(oSortOrderModifier = ComponentModel.ListSortDirection.Ascending, 1, -1))

                    ' Flag Icons
                    If TypeOf xrow.Cells(intSortColumnIndex).Value Is System.Drawing.Bitmap AndAlso TypeOf yrow.Cells(intSortColumnIndex).Value Is System.Drawing.Bitmap Then
                        Dim xbit As Bitmap = CType(xrow.Cells(intSortColumnIndex).Value, Bitmap)
                        Dim ybit As Bitmap = CType(yrow.Cells(intSortColumnIndex).Value, Bitmap)
                        If xbit.Tag IsNot Nothing AndAlso ybit.Tag IsNot Nothing Then
                            intResult = oColumnComparer.Compare(xbit.Tag.ToString, ybit.Tag.ToString) * _
                                                    CInt(IIf(oSortOrderModifier = ComponentModel.ListSortDirection.Ascending, 1, -1))
                        End If
                    End If
                ElseIf xrow.Cells(intSortColumnIndex).Value Is Nothing AndAlso _
                    yrow.Cells(intSortColumnIndex).Value IsNot Nothing Then
                    'Sort xrow to the end
                    intResult = 1
                ElseIf xrow.Cells(intSortColumnIndex).Value IsNot Nothing AndAlso _
                    yrow.Cells(intSortColumnIndex).Value Is Nothing Then
                    'Sort yrow to the end
                    intResult = -1
                End If
            End If

            Return intResult
        Catch ex As Exception
            Return intResult
        End Try

    End Function

End Class
''' <summary>
''' Same two-level ordering as the compound comparer but without injected comparers: both levels
''' compare the values' ToString text with String.Compare, which is culture-sensitive and
''' case-sensitive. Nothing values go last and exceptions return the partial result in the same way.
''' </summary>
Class EnhancedDataGridRowStringGroupComparer
    Implements IComparer
    Private oDirection As ComponentModel.ListSortDirection
    Private intSortColumnIndex As Integer
    Private intGroupColumnIndex As Integer
    Private oSortOrderModifier As System.ComponentModel.ListSortDirection
    Private oGroupSortOrderModifier As System.ComponentModel.ListSortDirection

    Public Sub New(ByVal intGroupColumnIndex As Integer, _
                   ByVal groupOrder As System.ComponentModel.ListSortDirection, _
                   ByVal intSortColumnIndex As Integer, _
                   ByVal sortOrder As System.ComponentModel.ListSortDirection)
        Me.intSortColumnIndex = intSortColumnIndex
        Me.intGroupColumnIndex = intGroupColumnIndex
        Me.oSortOrderModifier = sortOrder
        Me.oGroupSortOrderModifier = groupOrder
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim intResult As Integer = 0

        Try
            Dim xrow As EnhancedDataGridViewRow = CType(x, EnhancedDataGridViewRow)
            Dim yrow As EnhancedDataGridViewRow = CType(y, EnhancedDataGridViewRow)

            'Compare GroupValues
            If xrow.Cells(intGroupColumnIndex).Value IsNot Nothing AndAlso _
               yrow.Cells(intGroupColumnIndex).Value IsNot Nothing Then
                'Compare Group-Values together
                intResult = String.Compare(xrow.Cells(intGroupColumnIndex).Value.ToString(), yrow.Cells(intGroupColumnIndex).Value.ToString()) * _
                            CInt(IIf(oGroupSortOrderModifier = ComponentModel.ListSortDirection.Ascending, 1, -1))

            ElseIf xrow.Cells(intGroupColumnIndex).Value Is Nothing AndAlso _
               yrow.Cells(intGroupColumnIndex).Value IsNot Nothing Then
                'Sort xrow to the end
                intResult = 1
            ElseIf xrow.Cells(intGroupColumnIndex).Value IsNot Nothing AndAlso _
               yrow.Cells(intGroupColumnIndex).Value Is Nothing Then
                'Sort yrow to the end
                intResult = -1
            End If
            ' The tie-break runs only under the same three conditions as in the compound comparer:
            ' a group tie, a real sort column index, and a sort column distinct from the group
            ' column.
            If intResult = 0 AndAlso intSortColumnIndex > -1 AndAlso intSortColumnIndex <> intGroupColumnIndex Then
                'Compare SortValues
                If xrow.Cells(intSortColumnIndex).Value IsNot Nothing AndAlso _
                    yrow.Cells(intSortColumnIndex).Value IsNot Nothing Then
                    intResult = String.Compare(xrow.Cells(intSortColumnIndex).Value.ToString(), yrow.Cells(intSortColumnIndex).Value.ToString()) * _
                        CInt(IIf(oSortOrderModifier = ComponentModel.ListSortDirection.Ascending, 1, -1))
                ElseIf xrow.Cells(intSortColumnIndex).Value Is Nothing AndAlso _
                    yrow.Cells(intSortColumnIndex).Value IsNot Nothing Then
                    'Sort xrow to the end
                    intResult = 1
                ElseIf xrow.Cells(intSortColumnIndex).Value IsNot Nothing AndAlso _
                    yrow.Cells(intSortColumnIndex).Value Is Nothing Then
                    'Sort yrow to the end
                    intResult = -1
                End If
            End If

            Return intResult
        Catch ex As Exception
            Return intResult
        End Try

    End Function

End Class
''' <summary>
''' Single-column text comparer. Both cells must hold a value other than Nothing, because ToString
''' is called directly and there is no Try block to catch the failure.
''' </summary>
Class EnhancedDataGridRowSimpleStringComparer
    Implements IComparer
    Private oDirection As System.ComponentModel.ListSortDirection
    Private intColumnIndex As Integer
    Public Sub New(ByVal intColumnIndex As Integer, ByVal oDirection As System.ComponentModel.ListSortDirection)
        Me.intColumnIndex = intColumnIndex
        Me.oDirection = oDirection
    End Sub
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Dim xrow, yrow As EnhancedDataGridViewRow
        xrow = CType(x, EnhancedDataGridViewRow)
        yrow = CType(y, EnhancedDataGridViewRow)
        ' String.Compare's sign is kept for Ascending and flipped otherwise. Example: "apple"
        ' against "banana" gives a negative value, which becomes positive when descending, so
        ' "banana" sorts first.
        Return String.Compare(xrow.Cells(intColumnIndex).Value.ToString(), yrow.Cells(intColumnIndex).Value.ToString()) * CInt(IIf(oDirection = ComponentModel.ListSortDirection.Ascending, 1, -1))
    End Function
End Class
End Namespace
