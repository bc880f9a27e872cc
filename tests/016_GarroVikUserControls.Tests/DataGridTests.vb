Imports System.ComponentModel
Imports GarroVik.UserControls.EnhancedDataGridView
Imports Grid = GarroVik.UserControls.EnhancedDataGridView.EnhancedDataGridView

''' <summary>
''' The enhanced data grid: rows filled, sorted and grouped by a column, groups collapsed, and a
''' bound table shown.
''' </summary>
Public Class DataGridTests

    Private Function NewGrid(ByVal f As Form) As Grid
        ' With no add row, Rows holds only grouped data and group rows, which Shown reads in full.
        Dim g As New Grid() With {.AllowUserToAddRows = False}
        f.Controls.Add(g)
        g.Columns.Add("Group", "Group")
        g.Columns.Add("Name", "Name")
        ' The rows interleave the two groups, and their names are out of order, so both grouping
        ' and sorting have work to do.
        For Each arRow As Object() In {New Object() {"Motor", "M10"}, New Object() {"Handset", "H2"}, New Object() {"Motor", "M9"}, New Object() {"Handset", "H1"}}
            g.addDataRow(arRow)
        Next
        Return g
    End Function

    Private Function Shown(ByVal g As Grid) As String()
        ' Group rows appear as "[value]" and data rows by their Name cell, giving the display
        ' order including group headers.
        Return g.Rows.Cast(Of EnhancedDataGridViewRow)().Select(Function(r) If(r.IsGroupRow, "[" & r.Group.Value.ToString & "]", r.Cells(1).Value.ToString)).ToArray()
    End Function

    <Fact>
    Public Sub GroupsKeepFirstAppearanceAndRowsSortNaturally()
        Using f As New Form()
            Dim g As Grid = NewGrid(f)
            g.setGroupColumn(0)
            g.Sort(g.Columns(1), ListSortDirection.Ascending)

            ' Default method: groups in the order they first appear, rows by natural order (M9 < M10).
            Assert.Equal({"[Motor]", "M9", "M10", "[Handset]", "H1", "H2"}, Shown(g))
            ' The header text counts the rows in its group: two motors.
            Assert.Equal("Group: Motor (2 items)", CType(g.Rows(0), EnhancedDataGridViewRow).Group.Text)
        End Using
    End Sub

    <Fact>
    Public Sub GroupStringComparerSortsGroupsAndCollapseHidesTheirRows()
        Using f As New Form()
            Dim g As Grid = NewGrid(f)
            ' With GroupStringComparer, groups sort alphabetically (Handset before Motor) and
            ' names by plain string order, so "M10" precedes "M9".
            g.ComparerMethod = Grid.enComparerMethod.GroupStringComparer
            g.setGroupColumn(0)
            g.Sort(1, ListSortDirection.Ascending)
            Assert.Equal({"[Handset]", "H1", "H2", "[Motor]", "M10", "M9"}, Shown(g))

            ' GetState with the row index reports the row's actual state, and the Visible flag is
            ' tested in it.
            Dim fnVisible = Function(i As Integer) (g.Rows(i).GetState(i) And DataGridViewElementStates.Visible) <> 0
            ' Collapsing hides the data rows (1 and 5) but leaves the group header at row 0
            ' visible.
            g.CollapseAll()
            Assert.True(fnVisible(0))
            Assert.False(fnVisible(1))
            Assert.False(fnVisible(5))
            g.ExpandAll()
            Assert.True(fnVisible(1))
        End Using
    End Sub

    ''' <summary>
    ''' Feeds cell mouse presses to the grid as the window would.
    ''' </summary>
    Private Class ClickGrid
        Inherits Grid

        Public Sub Press(ByVal iColumn As Integer, ByVal iRow As Integer, ByVal x As Integer, ByVal y As Integer)
            ' Calls the protected handler directly with a left-button press at cell-relative x and
            ' y.
            OnCellMouseDown(New DataGridViewCellMouseEventArgs(iColumn, iRow, x, y, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)))
        End Sub
    End Class

    <Fact>
    Public Sub OnlyTheIconOfAGroupRowTogglesIt()
        ' A sized form that is shown gives the grid a real row layout, so GetRowDisplayRectangle
        ' returns a usable height.
        Using f As New Form() With {.Size = New Size(500, 300)}
            Dim g As New ClickGrid() With {.AllowUserToAddRows = False, .Dock = DockStyle.Fill}
            f.Controls.Add(g)
            g.Columns.Add("Group", "Group")
            g.Columns.Add("Name", "Name")
            g.addDataRow(New Object() {"Motor", "M10"})
            g.addDataRow(New Object() {"Motor", "M9"})
            g.setGroupColumn(0)
            g.Sort(g.Columns(1), ListSortDirection.Ascending)
            f.Show()
            Dim oRow As EnhancedDataGridViewRow = CType(g.Rows(0), EnhancedDataGridViewRow)
            Assert.True(oRow.IsGroupRow)
            ' The press point is 8 pixels from the left and 12 pixels above the bottom of the
            ' group row, which the test expects to hit the icon in the first column.
            Dim iY As Integer = g.GetRowDisplayRectangle(0, False).Height - 12

            ' The same spot in the second column is no icon.
            g.Press(1, 0, 8, iY)
            Assert.False(oRow.Group.Collapsed)
            g.Press(0, 0, 8, iY)
            Assert.True(oRow.Group.Collapsed)
        End Using
    End Sub

    <Fact>
    Public Sub BoundTableGivesColumnsAndRows()
        Using f As New Form()
            Dim g As New Grid() With {.AllowUserToAddRows = False}
            f.Controls.Add(g)
            Dim t As New DataTable()
            t.Columns.Add("Parameter")
            t.Columns.Add("Value", GetType(Integer))
            t.Rows.Add("Speed", 12)
            t.Rows.Add("Stroke", 300)

            g.bindData(t, Nothing)

            Assert.Same(t, g.DataSource)
            ' Column names come from the table's columns, in order.
            Assert.Equal({"Parameter", "Value"}, g.Columns.Cast(Of DataGridViewColumn)().Select(Function(c) c.Name).ToArray())
            Assert.Equal(2, g.Rows.Count)
            Assert.Equal("300", g.Rows(1).Cells(1).Value)
        End Using
    End Sub

End Class
