' Extends the WinForms DataGridView with group header rows that can collapse, paired check box
' columns for choosing items or whole rows, row highlighting, and sorting through comparers picked
' by ComparerMethod. Rows are not shown straight from a source: bindData, or a sort or refresh
' over the grid's own rows, places the data in a DataSourceManager, Sort orders it there, and
' fillGrid clears the grid and rebuilds each row from it, adding a header row whenever the group
' value changes. Each added row passes through OnRowsAdded, which applies column, highlight and
' selection colors and enables or disables its row-selection check box. Each added
' EnhancedDataGridViewColumn passes through OnColumnAdded, which inserts its check box column
' directly to its left and records the index the mouse handlers later rely on. The sort column and
' directions are shared by the header click handler, the Sort overloads and the glyph painting
' done on every invalidation.
Imports System.Collections.Generic
Imports System.Collections
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing

Namespace EnhancedDataGridView
''' <summary>
''' Rows are cast to EnhancedDataGridViewRow with CType throughout the edit and mouse handlers, so
''' every row must come from the RowTemplate set in the constructor, from addDataRow or from
''' fillGrid; a plain DataGridViewRow added from outside makes those casts throw.
''' </summary>
Public Class EnhancedDataGridView
	Inherits DataGridView

    ''' <summary>
    ''' Chooses the comparer that Sort(column, direction) builds. GroupStringComparer,
    ''' GroupNaturalComparer and CompoundComparer read GroupTemplate.Column.Index, so they need a
    ''' group column set; SimpleStringComparer compares only the sorted column.
    ''' </summary>
    Public Enum enComparerMethod
        SimpleStringComparer
        GroupStringComparer
        GroupNaturalComparer
        CompoundComparer
        ''' <summary>
        ''' The default: groups keep the order in which their names first appear in the current
        ''' rows, and rows inside a group are ordered naturally on the sorted column.
        ''' </summary>
        GroupUnSortedColumnNaturalSortedComparer
        ''' <summary>
        ''' Named by the revision comparer of the core. No sort is made for it, so a header click
        ''' only refills the grid in its current order.
        ''' </summary>
        LowerCaseComparer
    End Enum
    Public Enum enPreSelectionRowSelectionMode
        NONE
        HIGHLIGHTED
        NON_HIGHLIGHTED
        ALL
        ''' <summary>
        ''' The caller selects the rows that differ itself (SetRowSelectionState); new check boxes
        ''' start unchecked.
        ''' </summary>
        PRESELECTED_ON_DIFFERENCES
    End Enum
#Region "Members"
    ''' <summary>
    ''' Holds the rows that fillGrid rebuilds the grid from. bindData creates it over an outside
    ''' source; Sort and refreshView create it over this grid itself when it is missing or already
    ''' points at the grid.
    ''' </summary>
    Private oDataSource As DataSourceManager
    Private oComparerMethod As enComparerMethod = enComparerMethod.GroupUnSortedColumnNaturalSortedComparer
    ''' <summary>
    ''' Column that carries the sort glyph. It starts at 0, so column 0 shows a glyph, if it is
    ''' sortable, until another column is clicked or sorted.
    ''' </summary>
    Private intSortedDataColumnIndex As Integer = 0
    ''' <summary>
    ''' Direction of the data column within each group; repeated header clicks on the same column
    ''' flip it.
    ''' </summary>
    Private oSortOrderDataColumn As ListSortDirection = ListSortDirection.Ascending
	''' <summary>
	''' Direction of the group column. Ascending has the value 0 and so equals Nothing, which
	''' Sort(column, direction) reads as not yet set.
	''' </summary>
	Private oSortOrderGroupColumn As ListSortDirection = ListSortDirection.Ascending

    ''' <summary>
    ''' Used as a set of group names, with key and value both the name. getGroupsInUnsortedOrder
    ''' replaces it and fillGrid adds each group's Text to it.
    ''' </summary>
    Private htGroups As Hashtable = New Hashtable
    ''' <summary>
    ''' Distinct group names in first-seen order, rebuilt on each call of getGroupsInUnsortedOrder.
    ''' </summary>
    Private alUnsortedGroupList As ArrayList = Nothing
    ''' <summary>
    ''' The item selection check box columns only; row-selection columns are left out, so the
    ''' single-choice logic in OnCellMouseDown never clears them.
    ''' </summary>
    Private lstSelectionCheckList As New List(Of EnhancedDataGridViewCheckBoxColumn)

    ''' <summary>
    ''' Prototype that fillGrid clones for each group; its Column decides which value groups the
    ''' rows.
    ''' </summary>
    Private oGroupTemplate As IEnhancedDataGridGroup
	''' <summary>
	''' Group and column comparers used when ComparerMethod is CompoundComparer; the compound Sort
	''' overloads replace both.
	''' </summary>
	Private oGroupComparer As IComparer = New GarroVik.Communication.Utilities.NaturalComparer
	Private oColumnComparer As IComparer = New GarroVik.Communication.Utilities.NaturalComparer

	Private imgIconCollapse As Image
	Private imgIconExpand As Image

	Private intPreSelectCheckboxColumn As Integer = -1
	''' <summary>
	''' Decides in OnCellMouseDown whether a click on a selection check box just toggles it (True)
	''' or makes it the only checked selection column in that row (False).
	''' </summary>
	Private bMultiSelectionCheckboxColumns As Boolean = False
	Private oPreSelectionRowSelectionMode As enPreSelectionRowSelectionMode = enPreSelectionRowSelectionMode.NONE
	''' <summary>
	''' Index of the base column that owns the row-selection check box column; the check box column
	''' sits at this index minus one. It stays -1 while no such column exists.
	''' </summary>
	Private intPreSelectionRowSelectCheckboxColumn As Integer = -1

	''' <summary>
	''' OnColumnAdded copies the column colors into the new column's CellTemplate style, so changing
	''' them later only affects columns added afterwards.
	''' </summary>
	Private oGeneralColumnForeColor As Color = Color.Black
	Private oGeneralColumnBackColor As Color = Color.Snow
	Private oGeneralCheckboxColumnBackColor As Color = Color.WhiteSmoke
	Private oGeneralImageColumnBackColor As Color = Color.LightBlue


	''' <summary>
	''' Colors for item selection check box columns and for the base columns they are paired with.
	''' </summary>
	Private oSelectionCheckboxColumnColor As Color = Color.Azure
	Private oBaseElementOfSelectionCheckboxColumnForeColor As Color = Color.Black
	Private oBaseElementOfSelectionCheckboxColumnBackColor As Color = Color.Snow
	Private bShouldSelectionCheckboxColumnHighlight As Boolean = True


	''' <summary>
	''' Colors for the row-selection check box column and for its base column.
	''' </summary>
	Private oRowSelectionCheckboxColumnBackColor As Color = Color.LightCyan
	Private oBaseElementOfRowSelectionCheckboxColumnForeColor As Color = Color.Black
	Private oBaseElementOfRowSelectionCheckboxColumnBackColor As Color = Color.LightYellow
	Private bShouldRowSelectionCheckboxColumnHighlight As Boolean = True

	''' <summary>
	''' Selection colors. When set to Color.Transparent, OnRowsAdded gives highlighted rows the
	''' highlight colors and other cells their normal colors on selection, so selection shows no
	''' color change.
	''' </summary>
	Private oSelectedForeColor As Color = Color.Cyan
	Private oSelectedBackColor As Color = Color.DarkBlue
	''' <summary>
	''' Colors that OnRowsAdded puts on highlighted rows, in every column whose
	''' ShouldColumnHightLight allows it.
	''' </summary>
	Private oHighlightForeColor As Color = Color.Black
    Private oHighlightBackColor As Color = Color.Yellow
    ''' <summary>
    ''' Optional test for highlighting; when present it overrides the row's own IsHightLightRow
    ''' flag.
    ''' </summary>
    Private _dCheckHighlightState As delegateCheckHighlightState


#End Region

    ''' <summary>
    ''' Receives a row's Tag and returns True when that row should be highlighted.
    ''' </summary>
    Public Delegate Function delegateCheckHighlightState(ByVal oRowTag As Object) As Boolean

    ''' <summary>
    ''' Runs the parameterless constructor first, so every default set there also applies before the
    ''' delegate is stored.
    ''' </summary>
    Public Sub New(ByRef dCheckHighlightState As delegateCheckHighlightState)
        MyClass.New()
        _dCheckHighlightState = dCheckHighlightState
    End Sub
    Public Sub New()
		MyBase.New()

		Me.SetStyle((((ControlStyles.UserPaint Or ControlStyles.AllPaintingInWmPaint) _
					Or ControlStyles.DoubleBuffer) _
					Or ControlStyles.OptimizedDoubleBuffer), True)

		' An EnhancedDataGridViewRow template is required: fillGrid clones it for every row and
		' the handlers cast every row back to that type.
		MyBase.RowTemplate = New EnhancedDataGridViewRow()
		Me.oGroupTemplate = New EnhancedDataGridDefaultGroup

		' A click selects one whole row at a time; choosing several items goes through the check
		' box columns instead.
		MyBase.MultiSelect = False
        MyBase.SelectionMode = DataGridViewSelectionMode.FullRowSelect

        MyBase.AllowUserToResizeRows = False

		' The defaults are not Transparent, so these are applied at construction; Transparent only
		' matters once OnRowsAdded sees it.
		If Me.SelectedForeColor <> Color.Transparent Then
			DefaultCellStyle.SelectionForeColor = Me.SelectedForeColor
		End If
		If Me.SelectedBackColor <> Color.Transparent Then
			DefaultCellStyle.SelectionBackColor = Me.SelectedBackColor
		End If
        lstSelectionCheckList = New List(Of EnhancedDataGridViewCheckBoxColumn)

    End Sub


	<System.ComponentModel.Category("UserDefined Settings")> _
	Public Property PreSelectionCheckboxColumn() As Integer
		Get
			Return intPreSelectCheckboxColumn
		End Get
		Set(ByVal value As Integer)
			intPreSelectCheckboxColumn = value
		End Set
    End Property
    ''' <summary>
    ''' Example: a base column added at index 2 gets its check box column inserted at 2, moves
    ''' itself to 3, and this returns 3, with the check box column at 3 - 1 = 2.
    ''' </summary>
    Friend ReadOnly Property PreSelectionRowSelectCheckboxColumn() As Integer
        Get
            Return intPreSelectionRowSelectCheckboxColumn
        End Get
    End Property
    <System.ComponentModel.Category("UserDefined Settings")> _
	Public Property MultiSelectionCheckboxColumns() As Boolean
		Get
			Return bMultiSelectionCheckboxColumns
		End Get
		Set(ByVal value As Boolean)
			bMultiSelectionCheckboxColumns = value
		End Set
	End Property


    <System.ComponentModel.DefaultValueAttribute(GetType(enPreSelectionRowSelectionMode), "NONE")> _
		<System.ComponentModel.DescriptionAttribute("PreSelection mode for RowSelectionCheckBox")> _
		<System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property PreSelectionRowSelectionMode() As enPreSelectionRowSelectionMode
        Get
            Return Me.oPreSelectionRowSelectionMode
        End Get
        Set(ByVal value As enPreSelectionRowSelectionMode)
            Me.oPreSelectionRowSelectionMode = value
        End Set
    End Property


    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Black")> _
                    <System.ComponentModel.DescriptionAttribute("ForeColor for general columns")> _
                    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
        Public Property GeneralColumnForeColor() As System.Drawing.Color
		Get
			Return Me.oGeneralColumnForeColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			Me.oGeneralColumnForeColor = Value
		End Set
    End Property


    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Aqua")> _
                    <System.ComponentModel.DescriptionAttribute("BackColor for general columns")> _
                    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
        Public Property GeneralColumnBackColor() As System.Drawing.Color
		Get
			Return Me.oGeneralColumnBackColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			Me.oGeneralColumnBackColor = Value
		End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Beige")> _
<System.ComponentModel.DescriptionAttribute("BackColor for SelectionCheckBox")> _
<System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property SelectionCheckboxColumnBackColor() As System.Drawing.Color
        Get
            Return Me.oSelectionCheckboxColumnColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oSelectionCheckboxColumnColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Black")> _
             <System.ComponentModel.DescriptionAttribute("ForeColor for BaseElements of SelectionCheckBox")> _
             <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property BaseElementOfSelectionCheckboxColumnForeColor() As System.Drawing.Color
        Get
            Return Me.oBaseElementOfSelectionCheckboxColumnForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oBaseElementOfSelectionCheckboxColumnForeColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "WhiteSmoke")> _
                 <System.ComponentModel.DescriptionAttribute("BackColor for BaseElements of SelectionCheckBox")> _
                 <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property BaseElementOfSelectionCheckboxColumnBackColor() As System.Drawing.Color
        Get
            Return Me.oBaseElementOfSelectionCheckboxColumnBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oBaseElementOfSelectionCheckboxColumnBackColor = Value
        End Set
    End Property
    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property ShouldSelectionCheckboxColumnHighlight() As Boolean
        Get
            Return Me.bShouldSelectionCheckboxColumnHighlight
        End Get
        Set(ByVal Value As Boolean)
            Me.bShouldSelectionCheckboxColumnHighlight = Value
        End Set
    End Property


    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Beige")> _
<System.ComponentModel.DescriptionAttribute("BackColor for SelectionCheckBox for selection of a whole row")> _
<System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property RowSelectionCheckboxColumnBackColor() As System.Drawing.Color
        Get
            Return Me.oRowSelectionCheckboxColumnBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oRowSelectionCheckboxColumnBackColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Black")> _
             <System.ComponentModel.DescriptionAttribute("ForeColor for BaseElements of SelectionCheckBox for selection of a whole row")> _
             <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property BaseElementOfRowSelectionCheckboxColumnForeColor() As System.Drawing.Color
        Get
            Return Me.oBaseElementOfRowSelectionCheckboxColumnForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oBaseElementOfRowSelectionCheckboxColumnForeColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "WhiteSmoke")> _
                 <System.ComponentModel.DescriptionAttribute("BackColor for BaseElements of SelectionCheckBox for selection of a whole row")> _
                 <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property BaseElementOfRowSelectionCheckboxColumnBackColor() As System.Drawing.Color
        Get
            Return Me.oBaseElementOfRowSelectionCheckboxColumnBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oBaseElementOfRowSelectionCheckboxColumnBackColor = Value
        End Set
    End Property


    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property ShouldRowSelectionCheckboxColumnHighlight() As Boolean
        Get
            Return Me.bShouldRowSelectionCheckboxColumnHighlight
        End Get
        Set(ByVal Value As Boolean)
            Me.bShouldRowSelectionCheckboxColumnHighlight = Value
        End Set
    End Property


    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "LightYellow")> _
                    <System.ComponentModel.DescriptionAttribute("BackColor for general used CheckBox")> _
                    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
        Public Property GeneralCheckboxColumnBackColor() As System.Drawing.Color
		Get
			Return Me.oGeneralCheckboxColumnBackColor
		End Get
		Set(ByVal Value As System.Drawing.Color)
			Me.oGeneralCheckboxColumnBackColor = Value
		End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "DarkBlue")> _
                    <System.ComponentModel.DescriptionAttribute("BackColor for general used Images")> _
                    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property GeneralImageColumnBackColor() As System.Drawing.Color
        Get
            Return Me.oGeneralImageColumnBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oGeneralImageColumnBackColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Cyan")> _
                <System.ComponentModel.DescriptionAttribute("ForeColor for Selected Cells")> _
                <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property SelectedForeColor() As System.Drawing.Color
        Get
            Return Me.oSelectedForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oSelectedForeColor = Value
            DefaultCellStyle.SelectionForeColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "DarkBlue")> _
                <System.ComponentModel.DescriptionAttribute("BackColor for Selected Cells")> _
                <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property SelectedBackColor() As System.Drawing.Color
        Get
            Return Me.oSelectedBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oSelectedBackColor = Value
            DefaultCellStyle.SelectionBackColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Black")> _
                    <System.ComponentModel.DescriptionAttribute("BackColor for Highlighted Cells")> _
                    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property HighlightForeColor() As System.Drawing.Color
        Get
            Return Me.oHighlightForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oHighlightForeColor = Value
        End Set
    End Property

    <System.ComponentModel.DefaultValueAttribute(GetType(System.Drawing.Color), "Yellow")> _
                    <System.ComponentModel.DescriptionAttribute("BackColor for Highlighted Cells")> _
                    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property HighlightBackColor() As System.Drawing.Color
        Get
            Return Me.oHighlightBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Me.oHighlightBackColor = Value
        End Set
    End Property

    ''' <summary>
    ''' Read only in OnRowsAdded, so a change restyles only rows added afterwards, for example by
    ''' refreshView.
    ''' </summary>
    Public Property CheckHighlightStateDelegate() As delegateCheckHighlightState
        Get
            Return Me._dCheckHighlightState
        End Get
        Set(ByVal value As delegateCheckHighlightState)
            Me._dCheckHighlightState = value
        End Set
    End Property


    <System.ComponentModel.Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overloads ReadOnly Property RowTemplate() As DataGridViewRow
        Get
            Return MyBase.RowTemplate
        End Get
    End Property

    <System.ComponentModel.Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property GroupTemplate() As IEnhancedDataGridGroup
        Get
            Return Me.oGroupTemplate
        End Get
        Set(ByVal Value As IEnhancedDataGridGroup)
            Me.oGroupTemplate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns False only when there is no group template; the column is stored as given and is not
    ''' checked against this grid.
    ''' </summary>
    Public Function setGroupColumn(ByRef oGroupColumn As DataGridViewColumn) As Boolean
        If Me.oGroupTemplate Is Nothing Then
            Return False
        End If
        oGroupTemplate.Column = oGroupColumn
        Return True
    End Function

    ''' <summary>
    ''' An index past the last column returns False and leaves the template unchanged.
    ''' </summary>
    Public Function setGroupColumn(ByVal intColumnIndex As Integer) As Boolean
        If Me.oGroupTemplate Is Nothing Then
            Return False
        End If

        If intColumnIndex > Me.Columns.Count() - 1 Then
            Return False
        End If

        oGroupTemplate.Column = Me.Columns(intColumnIndex)
        Return True
    End Function

    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property CollapseIcon() As Image
        Get
            Return imgIconCollapse
        End Get
        Set(ByVal value As Image)
            imgIconCollapse = value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property ExpandIcon() As Image
        Get
            Return imgIconExpand
        End Get
        Set(ByVal value As Image)
            imgIconExpand = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the source passed to bindData; a manager whose DataSource equals this grid is
    ''' reported as Nothing, as is a missing one.
    ''' </summary>
    Public ReadOnly Property DataSource() As Object
        Get
            If Me.oDataSource Is Nothing Then
                Return Nothing
            End If

            If oDataSource.DataSource.Equals(Me) Then
                Return Nothing
            End If

            Return oDataSource.DataSource
        End Get
    End Property


    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property ComparerMethod() As enComparerMethod
        Get
            Return Me.oComparerMethod
        End Get
        Set(ByVal Value As enComparerMethod)
            Me.oComparerMethod = Value
        End Set
    End Property


    Private Property SortedDataColumnIndex() As Integer
        Get
            Return Me.intSortedDataColumnIndex
        End Get
        Set(ByVal Value As Integer)
            Me.intSortedDataColumnIndex = Value
        End Set
    End Property

    Private Property SortOrderDirectionDataColumn() As ListSortDirection
        Get
            Return Me.oSortOrderDataColumn
        End Get
        Set(ByVal Value As ListSortDirection)
            Me.oSortOrderDataColumn = Value
        End Set
    End Property

    ''' <summary>
    ''' Converts the data column direction to the SortOrder that column header glyphs use.
    ''' </summary>
    Private ReadOnly Property SortOrderWinFormDataColumn() As SortOrder
        Get
            Dim oSortDirection As SortOrder

            Select Case Me.oSortOrderDataColumn
                Case ListSortDirection.Ascending
                    oSortDirection = SortOrder.Ascending
                Case ListSortDirection.Descending
                    oSortDirection = SortOrder.Descending
            End Select
            Return oSortDirection
        End Get
    End Property

    Private Property SortOrderDirectionGroupColumn() As ListSortDirection
        Get
            Return Me.oSortOrderGroupColumn
        End Get
        Set(ByVal Value As ListSortDirection)
            Me.oSortOrderGroupColumn = Value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
        Public Property GroupComparer() As IComparer
        Get
            Return Me.oGroupComparer
        End Get
        Set(ByVal Value As IComparer)
            Me.oGroupComparer = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> _
    Public Property ColumnComparer() As IComparer
        Get
            Return Me.oColumnComparer
        End Get
        Set(ByVal Value As IComparer)
            Me.oColumnComparer = Value
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public ReadOnly Property SelectionCheckList() As List(Of EnhancedDataGridViewCheckBoxColumn)
        Get
            Return Me.lstSelectionCheckList
        End Get
    End Property


    ''' <summary>
    ''' Same as insertCheckboxColumn, but it appends the check box column after all others instead
    ''' of placing it left of its base column.
    ''' </summary>
    Private Sub addCheckboxColumn(ByRef oBaseEnhDataGridColumn As EnhancedDataGridViewColumn, ByVal strColumnName As String, ByVal bRowSelection As Boolean)
        Dim oEnhDataGridViewCheckBoxColumn As EnhancedDataGridViewCheckBoxColumn
        oEnhDataGridViewCheckBoxColumn = buildEnhDataGridViewCheckBoxColumn(oBaseEnhDataGridColumn, strColumnName, bRowSelection)
        MyBase.Columns.Add(oEnhDataGridViewCheckBoxColumn)
   
    End Sub

    ''' <summary>
    ''' Inserting at the base column's current index pushes the base column one place right, so the
    ''' check box column always sits directly to its left; OnRowsAdded and OnCellMouseDown rely on
    ''' that offset of one. The insert raises OnColumnAdded again for the new column.
    ''' </summary>
    Private Sub insertCheckboxColumn(ByRef oBaseEnhDataGridColumn As EnhancedDataGridViewColumn, ByVal strColumnName As String, ByVal bRowSelection As Boolean)

        Dim oEnhDataGridViewCheckBoxColumn As EnhancedDataGridViewCheckBoxColumn
        oEnhDataGridViewCheckBoxColumn = buildEnhDataGridViewCheckBoxColumn(oBaseEnhDataGridColumn, strColumnName, bRowSelection)
        MyBase.Columns.Insert(oBaseEnhDataGridColumn.Index, oEnhDataGridViewCheckBoxColumn)

    End Sub


    ''' <summary>
    ''' CreateCells builds one cell per grid column from the column templates and fills them from
    ''' arData in column order; adding the row runs OnRowsAdded, which styles it. The row is not
    ''' added to the data manager.
    ''' </summary>
    Public Function addDataRow(ByVal arData As Object()) As EnhancedDataGridViewRow
        Dim oEnhDtaRow As EnhancedDataGridViewRow
        oEnhDtaRow = New EnhancedDataGridViewRow
        oEnhDtaRow.CreateCells(Me, arData)
        Rows.Add(oEnhDtaRow)
        Return oEnhDtaRow
    End Function

    ''' <summary>
    ''' Inserts at iRow instead of appending; otherwise it behaves like addDataRow, and OnRowsAdded
    ''' styles the row as well.
    ''' </summary>
    Public Function addDataRowAt(ByVal arData As Object(), ByVal iRow As Integer) As EnhancedDataGridViewRow
        Dim oEnhDtaRow As EnhancedDataGridViewRow
        oEnhDtaRow = New EnhancedDataGridViewRow
        oEnhDtaRow.CreateCells(Me, arData)
        Rows.Insert(iRow, oEnhDtaRow)

        Return oEnhDtaRow
    End Function

    ''' <summary>
    ''' Builds the row with cells and values but does not add it, so OnRowsAdded has not styled it
    ''' yet.
    ''' </summary>
    Public Function getDataRow(ByVal arData As Object()) As EnhancedDataGridViewRow
        Dim oEnhDtaRow As EnhancedDataGridViewRow
        oEnhDtaRow = New EnhancedDataGridViewRow
        oEnhDtaRow.CreateCells(Me, arData)
        Return oEnhDtaRow
    End Function

    ''' <summary>
    ''' Builds the check box column paired with a base column and links the two both ways. Its
    ''' header comes from the base column, and its colors and highlight rule depend on whether it
    ''' selects a whole row or one item.
    ''' </summary>
    Private Function buildEnhDataGridViewCheckBoxColumn(ByRef oBaseEnhDataGridColumn As EnhancedDataGridViewColumn, ByVal strColumnName As String, ByVal RowSelection As Boolean) As EnhancedDataGridViewCheckBoxColumn
        Dim oEnhDataGridViewCheckBoxColumn As New EnhancedDataGridViewDisableCheckBoxColumn
        With oEnhDataGridViewCheckBoxColumn
            ' Unlike the Programmatic columns made by setupColumns, a header click on this column
            ' is handled by the base grid's automatic sorting.
            .SortMode = DataGridViewColumnSortMode.Automatic
            .HeaderText = oBaseEnhDataGridColumn.CheckboxCellsHeader
            .Name = strColumnName
            .BaseEnhDataGridViewColumn = oBaseEnhDataGridColumn

            .AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            .FlatStyle = System.Windows.Forms.FlatStyle.Standard


            ' The cell template is replaced first, so the styles set below land on the new
            ' template and not on the default one.
            .CellTemplate = New EnhancedDataGridViewDisableCheckBoxCell


            .CellTemplate.Style.SelectionBackColor = SelectedBackColor
            .CellTemplate.Style.SelectionForeColor = SelectedForeColor

            .IsRowSelectionCheckbox = RowSelection

            If RowSelection Then
                .CellTemplate.Style.BackColor = RowSelectionCheckboxColumnBackColor
                .CheckboxMode = EnhancedDataGridViewCheckBoxColumn.enCheckboxMode.ROWSELECTIONMODE
                .ShouldColumnHightLight = ShouldRowSelectionCheckboxColumnHighlight
            Else
                .CellTemplate.Style.BackColor = SelectionCheckboxColumnBackColor
                .CheckboxMode = EnhancedDataGridViewCheckBoxColumn.enCheckboxMode.SELECTIONMODE
                .ShouldColumnHightLight = ShouldSelectionCheckboxColumnHighlight
            End If


            .ReadOnly = False
        End With


        ' The base column keeps a reference back to its check box column, so either column can
        ' reach the other.
        oBaseEnhDataGridColumn.ReferencedEnhDataGridViewCheckBoxColumn = oEnhDataGridViewCheckBoxColumn

        ' Only item selection columns are listed; OnCellMouseDown walks this list to count or
        ' clear sibling check boxes in a row.
        If Not RowSelection Then
            SelectionCheckList.Add(oEnhDataGridViewCheckBoxColumn)
        End If

        Return oEnhDataGridViewCheckBoxColumn
    End Function

    ''' <summary>
    ''' Collapses every group header row currently in the grid, and the group template as well.
    ''' </summary>
    Public Sub CollapseAll()
        SetGroupCollapse(True)
    End Sub

    Public Sub ExpandAll()
        SetGroupCollapse(False)
    End Sub

    ''' <summary>
    ''' Sets the collapsed state on the template and on each group header row's group, then hides
    ''' and shows row 0 so the grid redraws.
    ''' </summary>
    Private Sub SetGroupCollapse(ByVal bCollapsed As Boolean)
        ' Returns early because the redraw step needs Rows(0).
        If Me.Rows.Count() = 0 Then
            Return
        End If

        If Me.oGroupTemplate Is Nothing Then
            Return
        End If

        ' The template is updated too, so its state is what later fills clone from.
        Me.oGroupTemplate.Collapsed = bCollapsed

        For Each oRow As EnhancedDataGridViewRow In Me.Rows
            If oRow.IsGroupRow Then
                oRow.Group.Collapsed = bCollapsed
            End If
        Next

        'durch doppeltes "flackern" wird der update eingeleitet
        Me.Rows(0).Visible = Not Me.Rows(0).Visible
        Me.Rows(0).Visible = Not Me.Rows(0).Visible
    End Sub

    ''' <summary>
    ''' Needs a group template; with its column cleared, the grid is refilled as a flat list in the
    ''' manager's current order.
    ''' </summary>
    Public Sub ClearGroups()
        Me.oGroupTemplate.Column = Nothing
        Dim oGroup As IEnhancedDataGridGroup = Nothing
        fillGrid(oGroup)

    End Sub

    ''' <summary>
    ''' Sorts the manager's rows with the given comparer and rebuilds the grid grouped by the
    ''' template.
    ''' </summary>
    Public Overloads Overrides Sub Sort(ByVal oComparer As IComparer)
        ' When the manager is missing or built over this grid, a new one is made from the grid's
        ' current rows, so rows added since the last fill take part. A manager over a bound source
        ' is kept and its rows are sorted instead.
        If Me.oDataSource Is Nothing Then
            Me.oDataSource = New DataSourceManager(Me, Nothing)
        Else
            If oDataSource.DataSource.Equals(Me) Then
                Me.oDataSource = New DataSourceManager(Me, Nothing)
            End If
        End If

        Me.oDataSource.Sort(oComparer)

        fillGrid(Me.oGroupTemplate)

    End Sub

    ''' <summary>
    ''' An index past the last column returns without sorting or changing any state.
    ''' </summary>
    Public Overloads Sub Sort(ByVal oGroupComparer As IComparer, ByVal oGroupDirection As System.ComponentModel.ListSortDirection, ByVal oColumnComparer As IComparer, ByVal intColumnIndex As Integer, ByVal columnDirection As System.ComponentModel.ListSortDirection)
        If intColumnIndex > Me.Columns.Count() - 1 Then
            Return
        End If
        Me.Sort(oGroupComparer, oGroupDirection, oColumnComparer, Me.Columns(intColumnIndex), columnDirection)
    End Sub

    ''' <summary>
    ''' Switches to CompoundComparer and stores both comparers and both directions before sorting,
    ''' so later header clicks reuse them.
    ''' </summary>
    Public Overloads Sub Sort(ByVal oGroupComparer As IComparer, ByVal oGroupDirection As System.ComponentModel.ListSortDirection, ByVal oColumnComparer As IComparer, ByVal oDataGridViewColumn As System.Windows.Forms.DataGridViewColumn, ByVal oColumnDirection As System.ComponentModel.ListSortDirection)
        Me.ComparerMethod = enComparerMethod.CompoundComparer
        Me.GroupComparer = oGroupComparer
        Me.ColumnComparer = oColumnComparer
        Me.SortOrderDirectionGroupColumn = oGroupDirection
        Me.SortOrderDirectionDataColumn = oColumnDirection

        ' The group direction is passed as the direction; because it was just stored, Sort(column,
        ' direction) ends up using oGroupDirection for the groups whichever value it held before.
        Me.Sort(oDataGridViewColumn, oGroupDirection)
    End Sub

    ''' <summary>
    ''' An index past the last column returns without sorting.
    ''' </summary>
    Public Overloads Sub Sort(ByVal intColumnIndex As Integer, ByVal oDirection As System.ComponentModel.ListSortDirection)
        If intColumnIndex > Me.Columns.Count() - 1 Then
            Return
        End If
        Me.Sort(Me.Columns(intColumnIndex), oDirection)
    End Sub

    ''' <summary>
    ''' Builds the comparer chosen by ComparerMethod, sorts the manager's rows with it and refills
    ''' the grid. The direction argument orders the groups, or the column itself for
    ''' SimpleStringComparer; the data column direction comes from SortOrderDirectionDataColumn.
    ''' </summary>
    Public Overloads Overrides Sub Sort(ByVal oDataGridViewColumn As DataGridViewColumn, ByVal oDirection As ListSortDirection)
        If Me.oDataSource Is Nothing Then
            Me.oDataSource = New DataSourceManager(Me, Nothing)
        ElseIf oDataSource.DataSource.Equals(Me) Then
            Me.oDataSource = New DataSourceManager(Me, Nothing)
        End If

        ' Ascending equals Nothing here. Example: with the group direction Ascending, Sort(col,
        ' Descending) stores Descending; a later Sort(col, Ascending) finds Descending stored and
        ' uses Descending. Only the compound overloads set it back to Ascending.
        If Me.SortOrderDirectionGroupColumn = Nothing Then
            Me.SortOrderDirectionGroupColumn = oDirection
        Else
            oDirection = Me.SortOrderDirectionGroupColumn
        End If

        ' Stored so the next invalidation puts the sort glyph on this column.
        Me.SortedDataColumnIndex = oDataGridViewColumn.Index

        Dim oEnhDataGridViewColumn As IEnhancedDataGridViewColumn

        oEnhDataGridViewColumn = TryCast(oDataGridViewColumn, IEnhancedDataGridViewColumn)

        If Not oEnhDataGridViewColumn Is Nothing Then
            If oEnhDataGridViewColumn.IsDiffRow Then

            End If
        End If

        ' LowerCaseComparer has no case, and CompoundComparer without both comparers sorts
        ' nothing; in both cases the grid is only refilled in the manager's current order.
        Select Case Me.oComparerMethod
            Case enComparerMethod.GroupStringComparer
                Me.oDataSource.Sort(New EnhancedDataGridRowStringGroupComparer(Me.GroupTemplate.Column.Index, oDirection, oDataGridViewColumn.Index, Me.SortOrderDirectionDataColumn))
            Case enComparerMethod.GroupNaturalComparer
                Me.oDataSource.Sort(New EnhancedDataGridRowCompoundGroupComparer(New GarroVik.Communication.Utilities.NaturalComparer, Me.GroupTemplate.Column.Index, oDirection, New GarroVik.Communication.Utilities.NaturalComparer, oDataGridViewColumn.Index, Me.SortOrderDirectionDataColumn))
            Case enComparerMethod.CompoundComparer
                If Me.GroupComparer IsNot Nothing AndAlso Me.ColumnComparer IsNot Nothing Then
                    Me.oDataSource.Sort(New EnhancedDataGridRowCompoundGroupComparer(Me.GroupComparer, Me.GroupTemplate.Column.Index, oDirection, Me.ColumnComparer, oDataGridViewColumn.Index, Me.SortOrderDirectionDataColumn))
                End If
            Case enComparerMethod.SimpleStringComparer
                Me.oDataSource.Sort(New EnhancedDataGridRowSimpleStringComparer(oDataGridViewColumn.Index, oDirection))

            Case enComparerMethod.GroupUnSortedColumnNaturalSortedComparer
                ' Group names in their current order of appearance become the fixed group order,
                ' so a stable group order survives a sort on a data column.
                Dim oGroupsInSortedOrder As ArrayList = getGroupsInUnsortedOrder()

                Dim oListComparer As GarroVik.Communication.Utilities.ListComparer = New GarroVik.Communication.Utilities.ListComparer(oGroupsInSortedOrder.ToArray())

                Dim oComparer As EnhancedDataGridRowCompoundGroupComparer = New EnhancedDataGridRowCompoundGroupComparer(oListComparer, Me.GroupTemplate.ColumnIndex(), oDirection, New GarroVik.Communication.Utilities.NaturalComparer, oDataGridViewColumn.Index, Me.SortOrderDirectionDataColumn)

                Me.oDataSource.Sort(oComparer)

        End Select

        Me.fillGrid(Me.oGroupTemplate)
    End Sub


    ''' <summary>
    ''' Collects each distinct group name in the order its first row appears in the manager's rows.
    ''' Both group fields are reset first, so even an empty result leaves them empty. Example: rows
    ''' in groups B, A, B, C give B, A, C.
    ''' </summary>
    Private Function getGroupsInUnsortedOrder() As ArrayList
        Dim strGroupName As String = ""

        Me.htGroups = New Hashtable()
        Me.alUnsortedGroupList = New ArrayList()

        If Me.oDataSource Is Nothing Then
            Return New ArrayList()
        End If

        Dim oData As ArrayList = Me.oDataSource.alRows


        If oData.Count() <= 0 Then
            Return New ArrayList()
        End If

        For Each oRow As DataSourceRow In oData

            strGroupName = oRow.getGroupName(0)

            If Not Me.htGroups.ContainsKey(strGroupName) Then
                Me.htGroups.Add(strGroupName, strGroupName)
                Me.alUnsortedGroupList.Add(strGroupName)
            End If

        Next

        Return Me.alUnsortedGroupList

    End Function

    ''' <summary>
    ''' Rebuilds the grid from the manager without sorting; when the manager is missing or built
    ''' over this grid, it is first refreshed from the current rows.
    ''' </summary>
    Public Sub refreshView()
        If Me.oDataSource Is Nothing Then
            Me.oDataSource = New DataSourceManager(Me, Nothing)
        Else
            If oDataSource.DataSource.Equals(Me) Then
                Me.oDataSource = New DataSourceManager(Me, Nothing)
            End If
        End If


        Me.fillGrid(Me.oGroupTemplate)
    End Sub


    ''' <summary>
    ''' Styles the row at e.RowIndex when it is an EnhancedDataGridViewRow. It records the
    ''' row-selection column, decides highlighting, gives each cell its column style or a
    ''' highlighted copy, enables the row-selection check box and sets selection colors. fillGrid
    ''' and addDataRow add one row per call.
    ''' </summary>
    Protected Overloads Overrides Sub OnRowsAdded(ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs)
        Dim bShouldHL As Boolean = False

        If TypeOf Me.Rows(e.RowIndex) Is EnhancedDataGridViewRow Then
            Dim oEnhDataGridRow As EnhancedDataGridViewRow = CType(Me.Rows(e.RowIndex), EnhancedDataGridViewRow)        ' tag property of a row can show the row should be highlited

            oEnhDataGridRow.SelectionRowIndex = Me.PreSelectionRowSelectCheckboxColumn
            Dim i As Integer = 0

            Dim bIsRowHighlight As Boolean = False

            ' The delegate, when set, decides from the row's Tag; otherwise the row's own
            ' IsHightLightRow flag, copied by fillGrid, decides.
            If Me._dCheckHighlightState IsNot Nothing Then
                bIsRowHighlight = Me._dCheckHighlightState(oEnhDataGridRow.Tag)
            Else
                bIsRowHighlight = oEnhDataGridRow.IsHightLightRow
            End If


            For Each oCell As DataGridViewCell In CType(Me.Rows(e.RowIndex), EnhancedDataGridViewRow).Cells
                Dim oColumn As DataGridViewColumn = Columns(oCell.ColumnIndex)

                If bIsRowHighlight Then
                    Dim oEnhColumn As IEnhancedDataGridViewColumn

                    oEnhColumn = TryCast(oColumn, IEnhancedDataGridViewColumn)

                    ' Columns that are not IEnhancedDataGridViewColumn are always highlighted on a
                    ' highlighted row.
                    If Not oEnhColumn Is Nothing Then
                        bShouldHL = oEnhColumn.ShouldColumnHightLight
                    Else
                        bShouldHL = True
                    End If

                    If bShouldHL Then
                        ' The template style is cloned so the highlight colors stay on this cell
                        ' and do not change every cell that shares the column's template style.
                        Dim oStyle As DataGridViewCellStyle = oColumn.CellTemplate.Style.Clone()
                        oStyle.BackColor = Me.HighlightBackColor
                        oStyle.ForeColor = Me.HighlightForeColor
                        oCell.Style = oStyle
                    Else
                        oCell.Style = oColumn.CellTemplate.Style
                    End If
                Else
                    oCell.Style = oColumn.CellTemplate.Style
                End If


                Dim oDisCB As EnhancedDataGridViewDisableCheckBoxCell
                oDisCB = TryCast(oCell, EnhancedDataGridViewDisableCheckBoxCell)


                ' i counts cells from 0, so the check box at PreSelectionRowSelectCheckboxColumn -
                ' 1 is the row-selection one. Example: with the field at 3, the cell at index 2 is
                ' enabled unless the row is disabled; with the field at -1 the target is -2 and no
                ' cell matches.
                If Not oDisCB Is Nothing Then
                    If i = Me.PreSelectionRowSelectCheckboxColumn - 1 Then
                        oDisCB.Enabled = Not oEnhDataGridRow.IsSelectionRowDisabled
                    End If
                End If

                i = i + 1


                ' bShouldHL keeps its last value, so on rows that are not highlighted it stays
                ' False and each cell keeps its own colors when selected.
                If Me.SelectedForeColor = Color.Transparent Then
                    If bShouldHL Then
                        Me.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Me.HighlightForeColor
                    Else
                        oCell.Style.SelectionForeColor = oCell.Style.ForeColor
                    End If
                Else
                    Me.Rows(e.RowIndex).DefaultCellStyle.SelectionForeColor = Me.SelectedForeColor
                End If

                If Me.SelectedBackColor = Color.Transparent Then
                    If bShouldHL Then
                        Me.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = Me.HighlightBackColor
                    Else
                        oCell.Style.SelectionBackColor = oCell.Style.BackColor
                    End If
                Else
                    Me.Rows(e.RowIndex).DefaultCellStyle.SelectionBackColor = Me.SelectedBackColor
                End If
            Next
        End If

        MyBase.OnRowsAdded(e)

    End Sub

    ''' <summary>
    ''' Colors each new column by kind and inserts a check box column to the left of an
    ''' EnhancedDataGridViewColumn that asks for one. Inserting raises this method again for the
    ''' check box column, which then gets its background color from the check box branches.
    ''' </summary>
    Protected Overloads Overrides Sub OnColumnAdded(ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs)
        ' A Static local in an instance method lives as long as this grid, so only one
        ' row-selection check box column is ever inserted; clearing the columns does not reset it.
        Static bIsRowSelectionCheckboxAdded As Boolean = False

        Dim oEnhColumn As EnhancedDataGridViewColumn

        If TypeOf e.Column Is EnhancedDataGridViewColumn Then
            oEnhColumn = CType(e.Column, EnhancedDataGridViewColumn)

            ' A later column asking for row-selection check boxes loses that flag and falls
            ' through to the ShowCheckboxCells test instead.
            If bIsRowSelectionCheckboxAdded And oEnhColumn.ShowRowSelectionCheckboxCells Then
                oEnhColumn.ShowRowSelectionCheckboxCells = False
            End If

            If oEnhColumn.ShowRowSelectionCheckboxCells Then
                ' The base column is colored before the insert, which moves it one place right.
                e.Column.CellTemplate.Style.ForeColor = Me.BaseElementOfRowSelectionCheckboxColumnForeColor
                e.Column.CellTemplate.Style.BackColor = Me.BaseElementOfRowSelectionCheckboxColumnBackColor
                insertCheckboxColumn(e.Column, "RowSelection-" & e.Column.Index, True)
                ' Read after the insert, so this is the base column's new index and the check box
                ' column sits one below it.
                Me.intPreSelectionRowSelectCheckboxColumn = e.Column.Index
                bIsRowSelectionCheckboxAdded = True


            ElseIf oEnhColumn.ShowCheckboxCells Then
                ' Item selection pairing: the base column gets the base element colors and its
                ' check box column joins SelectionCheckList.
                e.Column.CellTemplate.Style.ForeColor = Me.BaseElementOfSelectionCheckboxColumnForeColor
                e.Column.CellTemplate.Style.BackColor = Me.BaseElementOfSelectionCheckboxColumnBackColor
                insertCheckboxColumn(e.Column, "Enable-" & e.Column.Index, False)
            Else
                e.Column.CellTemplate.Style.ForeColor = Me.GeneralColumnForeColor
                e.Column.CellTemplate.Style.BackColor = Me.GeneralColumnBackColor
            End If
        ElseIf TypeOf e.Column Is EnhancedDataGridViewCheckBoxColumn Then
            ' Check box columns linked to a base column get the selection or row-selection color;
            ' others get the general check box color.
            Dim oEnhCheckBoxColumn As EnhancedDataGridViewCheckBoxColumn = CType(e.Column, EnhancedDataGridViewCheckBoxColumn)
            If oEnhCheckBoxColumn.HasBaseElementForSelection Then
                If oEnhCheckBoxColumn.IsRowSelectionCheckbox Then
                    e.Column.CellTemplate.Style.BackColor = Me.RowSelectionCheckboxColumnBackColor
                Else
                    e.Column.CellTemplate.Style.BackColor = Me.SelectionCheckboxColumnBackColor
                End If
            Else
                e.Column.CellTemplate.Style.BackColor = Me.GeneralCheckboxColumnBackColor
            End If

        ElseIf TypeOf e.Column Is DataGridViewCheckBoxColumn Then
            e.Column.CellTemplate.Style.BackColor = Me.GeneralCheckboxColumnBackColor

        ElseIf TypeOf e.Column Is DataGridViewImageColumn Then
            ' Image columns size to the displayed cells.
            e.Column.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
            e.Column.CellTemplate.Style.BackColor = Me.GeneralImageColumnBackColor
        Else
            ' A column without a cell template gets no colors.
            If Not e.Column.CellTemplate Is Nothing Then
                e.Column.CellTemplate.Style.ForeColor = Me.GeneralColumnForeColor
                e.Column.CellTemplate.Style.BackColor = Me.GeneralColumnBackColor
            End If

        End If

        MyBase.OnColumnAdded(e)
    End Sub


    ''' <summary>
    ''' Group header rows cannot be edited; other rows edit normally.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellBeginEdit(ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs)
        If CType(Me.Rows(e.RowIndex), EnhancedDataGridViewRow).IsGroupRow Then
            e.Cancel = True
        Else
            MyBase.OnCellBeginEdit(e)
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking a group header row away from its icon toggles that group; icon clicks are
    ''' already handled on mouse down, so they are not toggled twice. Header clicks and other rows
    ''' go to the base handler.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellMouseDoubleClick(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        If e.RowIndex < 0 Then
            Return
        End If


        Dim oEnhDataGridRow As EnhancedDataGridViewRow = CType(Me.Rows(e.RowIndex), EnhancedDataGridViewRow)

        If oEnhDataGridRow.IsGroupRow AndAlso oEnhDataGridRow.isIconHit(e) = False Then
            oEnhDataGridRow.Group.Collapsed = Not oEnhDataGridRow.Group.Collapsed

            'durch doppelter "flackern" wird der update eingeleitet
            oEnhDataGridRow.Visible = False
            oEnhDataGridRow.Visible = True
        Else
            MyBase.OnCellMouseDoubleClick(e)
        End If


    End Sub

    ''' <summary>
    ''' Sort glyphs are reapplied on every invalidation, so they follow SortedDataColumnIndex and
    ''' SortOrderDirectionDataColumn without any other call.
    ''' </summary>
    Protected Overloads Overrides Sub OnInvalidated(ByVal e As System.Windows.Forms.InvalidateEventArgs)
        Me.setSortGlyphDirection()

        MyBase.OnInvalidated(e)
    End Sub

    ''' <summary>
    ''' Gives the sorted column the glyph for the stored direction and clears it on the other
    ''' sortable columns; columns marked NotSortable are left as they are. Any exception here is
    ''' swallowed.
    ''' </summary>
    Private Sub setSortGlyphDirection()
        Try
            Dim oSortOrderForDataGridViewColumn As SortOrder = SortOrder.None
            For Each oDataGridViewColumn As DataGridViewColumn In MyBase.Columns
                If Not oDataGridViewColumn.SortMode = DataGridViewColumnSortMode.NotSortable Then
                    If oDataGridViewColumn.Index = Me.SortedDataColumnIndex Then
                        oSortOrderForDataGridViewColumn = Me.SortOrderWinFormDataColumn
                    Else
                        oSortOrderForDataGridViewColumn = System.Windows.Forms.SortOrder.None
                    End If
                    MyBase.Columns(oDataGridViewColumn.Index).HeaderCell.SortGlyphDirection = oSortOrderForDataGridViewColumn
                End If
            Next
        Catch e As Exception
            ' no error handling
        End Try
    End Sub

    ''' <summary>
    ''' Clicking the sorted column again flips its direction; clicking another column starts it at
    ''' Ascending. The state is stored before the base handler runs, so a sort started from the
    ''' click reads the new column and direction.
    ''' </summary>
    Protected Overloads Overrides Sub OnColumnHeaderMouseClick(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        If e.ColumnIndex = Me.SortedDataColumnIndex Then

            Select Case Me.SortOrderDirectionDataColumn
                Case ListSortDirection.Ascending
                    Me.SortOrderDirectionDataColumn = ListSortDirection.Descending
                Case ListSortDirection.Descending
                    Me.SortOrderDirectionDataColumn = ListSortDirection.Ascending
            End Select
        Else
            Me.SortOrderDirectionDataColumn = ListSortDirection.Ascending
        End If

        Me.SortedDataColumnIndex = e.ColumnIndex
        MyBase.OnColumnHeaderMouseClick(e)
        
    End Sub

    ''' <summary>
    ''' Validation from the header row (index -1) is dropped before it reaches the base handler.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellValidating(ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs)
        If e.RowIndex >= 0 Then
            MyBase.OnCellValidating(e)
        End If
    End Sub

    ''' <summary>
    ''' The base is not called, so the CellContentDoubleClick event is never raised.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellContentDoubleClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
    End Sub


    ''' <summary>
    ''' After a check box content click, the control's Validating event is raised with a new
    ''' CancelEventArgs whose result is not used.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellContentClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        MyBase.OnCellContentClick(e)
        If TypeOf Columns(e.ColumnIndex) Is EnhancedDataGridViewCheckBoxColumn Then
            MyBase.OnValidating(New System.ComponentModel.CancelEventArgs)
        ElseIf TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
            MyBase.OnValidating(New System.ComponentModel.CancelEventArgs)
        End If
    End Sub

    Protected Overloads Overrides Sub OnCellMouseClick(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)
        MyBase.OnCellMouseClick(e)
    End Sub

    ''' <summary>
    ''' Clicks on the header row (index -1) do not raise CellClick.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellClick(ByVal e As System.Windows.Forms.DataGridViewCellEventArgs)
        If e.RowIndex >= 0 Then
            MyBase.OnCellClick(e)
        End If
    End Sub


    ''' <summary>
    ''' Handles group toggling and check box logic on mouse down instead of on click. Header presses
    ''' stop here; a press on a group icon toggles the group and skips the base handler. Otherwise,
    ''' after the base handler runs, check box cells raise CellValueChanged, repaint and change
    ''' value by the rules below.
    ''' </summary>
    Protected Overloads Overrides Sub OnCellMouseDown(ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs)

        If e.RowIndex < 0 Then
            Return
        End If

        Dim oRow As EnhancedDataGridViewRow = CType(Me.Rows(e.RowIndex), EnhancedDataGridViewRow)
        ' Returning before the base handler keeps the selection and current cell unchanged when
        ' only the icon was hit.
        If oRow.IsGroupRow AndAlso oRow.isIconHit(e) Then
            oRow.Group.Collapsed = Not oRow.Group.Collapsed
            'durch doppelter "flackern" wird der update eingeleitet
            oRow.Visible = False
            oRow.Visible = True

            Return
        End If

        ' The base handler runs first, so CurrentCell already points at the pressed cell when the
        ' single-choice branch below sets it.
        MyBase.OnCellMouseDown(e)


        If e.ColumnIndex >= 0 And e.ColumnIndex < Me.Columns.Count Then
            If TypeOf Columns(e.ColumnIndex) Is EnhancedDataGridViewCheckBoxColumn Then

                Dim oEnhCheckboxColumn As EnhancedDataGridViewCheckBoxColumn = CType(Columns(e.ColumnIndex), EnhancedDataGridViewCheckBoxColumn)

                If oEnhCheckboxColumn.HasBaseElementForSelection Or oEnhCheckboxColumn.IsRowSelectionCheckbox Then
                    ' Raised before the toggle below, so at that moment the cell still holds its
                    ' old value; hiding and showing the column makes it repaint.
                    Me.OnCellValueChanged(New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex))
                    Me.Columns(e.ColumnIndex).Visible = False
                    Me.Columns(e.ColumnIndex).Visible = True
                End If
            ElseIf TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                Me.OnCellValueChanged(New DataGridViewCellEventArgs(e.ColumnIndex, e.RowIndex))
                Me.Columns(e.ColumnIndex).Visible = False
                Me.Columns(e.ColumnIndex).Visible = True
            End If


            If TypeOf Columns(e.ColumnIndex) Is EnhancedDataGridViewCheckBoxColumn Then
                Dim oEnhCheckboxColumn As EnhancedDataGridViewCheckBoxColumn = CType(Columns(e.ColumnIndex), EnhancedDataGridViewCheckBoxColumn)
                Dim oRow1 As EnhancedDataGridViewRow = TryCast(Rows.Item(e.RowIndex), EnhancedDataGridViewRow)

                Dim bIsSelectionRowDisabled As System.Nullable(Of Boolean) = oRow1?.IsSelectionRowDisabled

                ' A click is ignored only when the row is disabled and the click is on its
                ' row-selection column. Example: with PreSelectionRowSelectCheckboxColumn at 3, a
                ' disabled row ignores clicks in column 2 but still toggles column 4.
                If (bIsSelectionRowDisabled.HasValue AndAlso Not bIsSelectionRowDisabled.GetValueOrDefault()) OrElse (e.ColumnIndex <> PreSelectionRowSelectCheckboxColumn - 1 OrElse Not bIsSelectionRowDisabled.HasValue) Then

                    If oEnhCheckboxColumn.HasBaseElementForSelection Then

                        ' With MultiSelectionCheckboxColumns on, an unchecked selection cell
                        ' becomes checked and a checked one unchecked, whatever the other
                        ' selection columns hold.
                        If Me.MultiSelectionCheckboxColumns Then
                            If CBool(Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value) = False Then
                                Dim iCount As Integer = 0

                                For Each oCheckColumn As EnhancedDataGridViewCheckBoxColumn In Me.SelectionCheckList
                                    If CBool(Me.Rows(e.RowIndex).Cells(oCheckColumn.Index).Value) = True Then
                                        iCount = iCount + 1
                                    End If
                                Next

                                If iCount >= 1 Then
                                    Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CBool(Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                                Else
                                    Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = True
                                End If
                            Else
                                Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CBool(Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                            End If
                        ElseIf oEnhCheckboxColumn.IsRowSelectionCheckbox Then
                            ' A row-selection check box toggles on its own and does not touch the
                            ' selection columns.
                            Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CBool(Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                        Else

                            ' Single choice: every other selection column in this row is cleared
                            ' and the pressed cell is checked, so at most one selection column per
                            ' row stays checked.
                            Dim oCurRow As EnhancedDataGridViewRow = CType(Me.Rows(e.RowIndex), EnhancedDataGridViewRow)

                            For Each oCheckColumn As EnhancedDataGridViewCheckBoxColumn In Me.SelectionCheckList
                                If oCheckColumn.Index <> e.ColumnIndex Then
                                    Me.Rows(e.RowIndex).Cells(oCheckColumn.Index).Value = False
                                Else
                                    Me.CurrentCell.Value = True
                                End If
                            Next
                        End If
                    End If
                End If

            ElseIf TypeOf Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                ' A plain check box column simply toggles.
                Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not CBool(Me.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
                Return
            End If

        End If

    End Sub

    ''' <summary>
    ''' Replaces the grid's contents with the given source: a new manager, columns built from it and
    ''' a flat fill with no groups. Passing Nothing drops the manager and removes all columns.
    ''' </summary>
    Public Sub bindData(ByRef oDataSource As Object, ByVal strDataMember As String)
        MyBase.DataMember = MyBase.DataMember

        If oDataSource Is Nothing Then
            Me.oDataSource = Nothing
            Me.Columns.Clear()
            Return
        End If

        ' A bound source is kept by later Sort and refreshView calls, which sort and refill from
        ' its rows instead of the grid's.
        Me.oDataSource = New DataSourceManager(oDataSource, strDataMember)
        Me.setupColumns()

        Dim oGroup As IEnhancedDataGridGroup = Nothing

        Me.fillGrid(oGroup)


    End Sub

    ''' <summary>
    ''' Rebuilds the columns from the manager's column names. An empty source leaves the grid with
    ''' no columns. A name already present is reused rather than added twice.
    ''' </summary>
    Private Sub setupColumns()
        Me.Columns.Clear()

        If oDataSource Is Nothing Then
            Return
        End If

        Dim alData As ArrayList = oDataSource.alRows

        If alData.Count() <= 0 Then
            Return
        End If

        For Each strColumnName As String In oDataSource.alColumns

            Dim iIndex As Integer

            Dim oColumnOfStrColumnName As DataGridViewColumn
            oColumnOfStrColumnName = Me.Columns(strColumnName)

            If oColumnOfStrColumnName Is Nothing Then
                ' Columns.Add with a name and header adds a text box column, which OnColumnAdded
                ' colors with the general colors.
                iIndex = Me.Columns.Add(strColumnName, strColumnName)
            Else
                iIndex = oColumnOfStrColumnName.Index
            End If

            ' Programmatic mode keeps the base grid from sorting on a header click; the click only
            ' updates the sort state and glyph here.
            Me.Columns(iIndex).SortMode = DataGridViewColumnSortMode.Programmatic
        Next
    End Sub

    ''' <summary>
    ''' Clears the rows and rebuilds them from the manager in its current order. Without a grouping
    ''' style each data row becomes one grid row; with one, a group header row is added whenever the
    ''' group value changes from the previous row. Values map to columns by position, so a data row
    ''' must not have more values than the grid has columns.
    ''' </summary>
    Private Sub fillGrid(ByRef oGroupingStyle As IEnhancedDataGridGroup)
        Me.Rows.Clear()

        If oDataSource Is Nothing Then
            Return
        End If

        Dim alData As ArrayList = oDataSource.alRows

        If alData.Count() <= 0 Then
            Return
        End If

        ' Flat fill: no header rows and no group objects on the rows.
        If oGroupingStyle Is Nothing Then
            For Each oDataSourceRow As DataSourceRow In alData
                Dim oRow As EnhancedDataGridViewRow = CType(Me.RowTemplate.Clone(), EnhancedDataGridViewRow) ' neue Row instanzieren
                ' Set only when the data row wraps an EnhancedDataGridViewRow; its flags, Tag and
                ' selection index are carried over to the new row.
                Dim oRowOfDatasource As EnhancedDataGridViewRow = TryCast(oDataSourceRow.BoundItem, EnhancedDataGridViewRow) ' um Checkboxen unterscheiden zu können wird diese Zellen von den Datasource übernommen

                Dim i = 0
                For Each objCell As Object In oDataSourceRow
                    Dim oCell As DataGridViewCell
                    Dim oCellTemplate As DataGridViewCell = Me.Columns.Item(i).CellTemplate

                    ' The new cell follows column i's template type. Check box cells get CBool of
                    ' the value and text cells its ToString, so a Nothing value in a text column
                    ' fails; image cells take the value as it is.
                    If TypeOf oCellTemplate Is EnhancedDataGridViewDisableCheckBoxCell Then
                        oCell = New EnhancedDataGridViewDisableCheckBoxCell With {
                            .Value = CBool(objCell)
                        }
                    ElseIf TypeOf oCellTemplate Is DataGridViewCheckBoxCell Then
                        oCell = New DataGridViewCheckBoxCell With {
                            .Value = CBool(objCell)
                        }
                    ElseIf TypeOf oCellTemplate Is DataGridViewTextBoxCell Then
                        oCell = New DataGridViewTextBoxCell With {
                            .Value = objCell.ToString()
                        }
                    ElseIf TypeOf oCellTemplate Is DataGridViewImageCell Then
                        oCell = New DataGridViewImageCell With {
                            .Value = objCell
                        }
                    Else
                        oCell = New DataGridViewTextBoxCell With {
                            .Value = objCell.ToString()
                        }
                    End If

                    ' The flags are copied before Rows.Add, so OnRowsAdded sees them when it
                    ' decides highlighting and enables the row-selection check box.
                    If Not oRowOfDatasource Is Nothing Then
                        oRow.IsHightLightRow = oRowOfDatasource.IsHightLightRow
                        oRow.IsSelectionRowDisabled = oRowOfDatasource.IsSelectionRowDisabled
                        oRow.Tag = oRowOfDatasource.Tag
                        oRow.SelectionRowIndex = oRowOfDatasource.SelectionRowIndex
                    End If

                    ' The cell starts with its column's template style; OnRowsAdded then replaces
                    ' it with that style or a highlighted copy.
                    oCell.Style = oCellTemplate.Style
                    oRow.Cells.Add(oCell)
                    i = i + 1
                Next

                Rows.Add(oRow)
            Next
        Else
            ' Tracks the current group and how many data rows it has so far. Rows with equal group
            ' values must be adjacent, as a sort on the group column makes them; a value that
            ' returns later starts a second header.
            Dim oCurGroupObject As IEnhancedDataGridGroup = Nothing
            Dim oCurGroupValue As Object = Nothing

            Dim iItemCount As Integer = 0

            For Each oDataSourceRow As DataSourceRow In alData
                Dim oRow As EnhancedDataGridViewRow = CType(Me.RowTemplate.Clone(), EnhancedDataGridViewRow)
                Dim oRowOfDatasource As EnhancedDataGridViewRow = TryCast(oDataSourceRow.BoundItem, EnhancedDataGridViewRow)

                ' Groups by the template's column, or by the first value when no column is set.
                If oGroupingStyle.Column IsNot Nothing Then
                    oCurGroupValue = oDataSourceRow(oGroupingStyle.Column.Index())
                Else
                    oCurGroupValue = oDataSourceRow(0)
                End If


                ' A row with the same group value joins the current group; any other value closes
                ' that group and starts a new one with its own header row.
                If oCurGroupObject IsNot Nothing AndAlso oCurGroupObject.CompareTo(oCurGroupValue) = 0 Then
                    oRow.Group = oCurGroupObject

                    If Not Me.htGroups Is Nothing AndAlso Not Me.htGroups.ContainsKey(oCurGroupObject.Text) Then
                        Me.htGroups.Add(oCurGroupObject.Text, oCurGroupObject.Text)

                    End If

                    iItemCount += 1
                Else
                    If Not oCurGroupObject Is Nothing Then
                        oCurGroupObject.ItemCount = iItemCount

                    End If

                    ' The new group is a clone of the template, so shared settings such as the
                    ' collapsed state come from it. Its header row gets one cell value, which
                    ' CreateCells places in the first column.
                    oCurGroupObject = CType(oGroupingStyle.Clone(), IEnhancedDataGridGroup)
                    oCurGroupObject.Value = oCurGroupValue
                    oRow.Group = oCurGroupObject
                    oRow.IsGroupRow = True
                    oRow.Height = oCurGroupObject.Height
                    oRow.CreateCells(Me, New Object() {oCurGroupObject.Value()})
                    Rows.Add(oRow)

                    If Not Me.htGroups Is Nothing AndAlso Not Me.htGroups.ContainsKey(oCurGroupObject.Text) Then
                        Me.htGroups.Add(oCurGroupObject.Text, oCurGroupObject.Text)

                    End If

                    ' The header row is already added, so a fresh template row is cloned for the
                    ' data values of this same data row.
                    oRow = CType(Me.RowTemplate.Clone(), EnhancedDataGridViewRow)
                    oRow.Group = oCurGroupObject
                    iItemCount = 1
                End If

                Dim i = 0
                For Each objCell As Object In oDataSourceRow
                    Dim oCell As DataGridViewCell

                    Dim oCellTemplate As DataGridViewCell = Me.Columns.Item(i).CellTemplate

                    ' Unlike the flat branch, check box cells get the raw value without CBool.
                    If TypeOf oCellTemplate Is EnhancedDataGridViewDisableCheckBoxCell Then
                        oCell = New EnhancedDataGridViewDisableCheckBoxCell With {
                            .Value = objCell
                        }
                    ElseIf TypeOf oCellTemplate Is DataGridViewCheckBoxCell Then
                        oCell = New DataGridViewCheckBoxCell With {
                            .Value = objCell
                        }
                    ElseIf TypeOf oCellTemplate Is DataGridViewTextBoxCell Then
                        oCell = New DataGridViewTextBoxCell With {
                            .Value = objCell.ToString()
                        }
                    ElseIf TypeOf oCellTemplate Is DataGridViewImageCell Then
                        oCell = New DataGridViewImageCell With {
                            .Value = objCell
                        }
                    Else
                        oCell = New DataGridViewTextBoxCell With {
                            .Value = objCell.ToString()
                        }
                    End If

                    oCell.Style = oCellTemplate.Style

                    oRow.Cells.Add(oCell)

                    i = i + 1
                Next

                ' Copied before Rows.Add so OnRowsAdded sees the flags.
                If Not oRowOfDatasource Is Nothing Then
                    oRow.IsHightLightRow = oRowOfDatasource.IsHightLightRow
                    oRow.IsSelectionRowDisabled = oRowOfDatasource.IsSelectionRowDisabled
                    oRow.Tag = oRowOfDatasource.Tag
                    oRow.SelectionRowIndex = oRowOfDatasource.SelectionRowIndex
                End If

                Rows.Add(oRow)
                ' Updated after every data row, so the current group's count is right even for the
                ' last group. Example: values A, A, B add header A, two rows, header B and one
                ' row, leaving A at 2 and B at 1.
                oCurGroupObject.ItemCount = iItemCount
            Next
        End If
    End Sub

End Class

End Namespace
