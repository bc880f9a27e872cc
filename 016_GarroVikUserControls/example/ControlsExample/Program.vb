Imports System.ComponentModel
Imports GarroVik.UserControls
Imports GarroVik.UserControls.EnhancedDataGridView
Imports GarroVik.UserControls.EnhancedDrawingArea
Imports DrawArea = GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea
Imports Grid = GarroVik.UserControls.EnhancedDataGridView.EnhancedDataGridView

''' <summary>
''' Example of GarroVik.UserControls: each main control on one form, driven with made-up input.
''' </summary>
Module Program

    ''' <summary>Types like the keyboard: each key passes the box's key check or is swallowed.</summary>
    Private Class KeyboardTextbox
        Inherits EnhancedTextbox
        ''' <summary>
        ''' Replays each character through the box's own OnKeyPress. Only characters it leaves
        ''' unhandled are inserted, replacing the selection as a typed key would. So the box's key
        ''' check decides what reaches Text.
        ''' </summary>
        Public Sub Type(ByVal sKeys As String)
            For Each c As Char In sKeys
                Dim e As New KeyPressEventArgs(c)
                OnKeyPress(e)
                If Not e.Handled Then SelectedText = c.ToString()
            Next
        End Sub
    End Class

    ''' <summary>Feeds a mouse drag to the drawing area.</summary>
    Private Class MouseArea
        Inherits DrawArea
        Public Sub Drag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            ' Exactly one move is sent between press and release, so the tool sees the drag as a
            ' single step from start to end point.
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0))
        End Sub
    End Class

    Private Function Shown(ByVal g As Grid) As String
        ' Lists the visible rows in display order, group rows as "[value]" and data rows by their
        ' second cell. Rows hidden by a collapsed group therefore drop out.
        Return String.Join(" ", Enumerable.Range(0, g.Rows.Count).Where(Function(i) (g.Rows(i).GetState(i) And DataGridViewElementStates.Visible) <> 0).Select(Function(i) CType(g.Rows(i), EnhancedDataGridViewRow)).Select(Function(r) If(r.IsGroupRow, "[" & r.Group.Value.ToString & "]", r.Cells(1).Value.ToString)))
    End Function

    Sub Main()
        Using f As New Form() With {.Text = "GarroVik.UserControls example", .Size = New Size(600, 500)}
            ' Text box: a SHORT from 0 to 500.
            Dim tb As New KeyboardTextbox() With {._InputDataType = EnhancedTextbox.enInputDataType.SHORT,
                ._DisplayNumberType = EnhancedTextbox.enNumberType.DECIMAL, ._MinValue = 0, ._MaxValue = 500,
                ._NumericPrecision = 0, ._UseNumberFormatGroupSeparator = False}
            f.Controls.Add(tb)
            tb.Text = "0"
            ' Selecting the "0" makes the first typed key replace it instead of appending.
            tb.SelectAll()
            tb.Type("12x3")
            ' _ValueExceeded is read only after checkValidity, which runs after each typing run.
            tb.checkValidity()
            Console.WriteLine("textbox: typed ""12x3"" -> """ & tb.Text & """, exceeded=" & tb._ValueExceeded)
            tb.SelectAll()
            tb.Type("700")
            tb.checkValidity()
            ' 700 lies above the maximum of 500. This line shows whether the box flags it and
            ' whether the back colour matches its error colour.
            Console.WriteLine("textbox: typed ""700"" (max 500) -> exceeded=" & tb._ValueExceeded & ", error colour=" & (tb.BackColor = tb._BackColorError))

            ' Trackbar: text and trackbar in step.
            Dim etb As New EnhancedTrackbar() With {.Top = 40}
            f.Controls.Add(etb)
            ' Type, range and precision are set before Text and TrackbarValue are used.
            etb._InputDataType = EnhancedTextbox.enInputDataType.SHORT
            etb._DisplayNumberType = EnhancedTextbox.enNumberType.DECIMAL
            etb._MinValue = 0
            etb._MaxValue = 100
            etb._NumericPrecision = 0
            etb.Text = "40"
            Console.WriteLine("trackbar: text 40 -> TrackbarValue " & etb.TrackbarValue)
            etb.TrackbarValue = 75
            Console.WriteLine("trackbar: TrackbarValue 75 -> text " & etb.Text)

            ' Drawing area: two rectangles drawn with the mouse, then undone.
            Dim oArea As New MouseArea() With {.Top = 120, .Size = New Size(200, 100)}
            f.Controls.Add(oArea)
            oArea.Initialize(Nothing)
            oArea.ActiveTool = DrawArea.DrawToolType.Rectangle
            ' This drag runs from lower right to upper left. The printed rectangle shows how the
            ' area records a drag against the axes.
            oArea.Drag(60, 40, 10, 10)
            oArea.Drag(100, 20, 180, 90)
            Console.WriteLine("drawing area: " & oArea.GraphicsList.Count & " rectangles: " & String.Join(", ", Enumerable.Range(0, oArea.GraphicsList.Count).Select(Function(i) oArea.GraphicsList(i)).Select(Function(o) New Rectangle(o.Left, o.Top, o.Width, o.Height).ToString())))
            ' Two undos for the two rectangles. The next line shows how many shapes remain and
            ' whether redo is offered.
            oArea.Undo()
            oArea.Undo()
            Console.WriteLine("drawing area: after two undos " & oArea.GraphicsList.Count & " shapes, can redo=" & oArea.CanRedo)

            ' Data grid: filled, grouped by the first column, sorted, a group collapsed.
            Dim g As New Grid() With {.AllowUserToAddRows = False, .Top = 230, .Size = New Size(400, 200)}
            f.Controls.Add(g)
            g.Columns.Add("Group", "Group")
            g.Columns.Add("Name", "Name")
            For Each arRow As Object() In {New Object() {"Motor", "M10"}, New Object() {"Handset", "H2"}, New Object() {"Motor", "M9"}, New Object() {"Handset", "H1"}}
                g.addDataRow(arRow)
            Next
            ' Rows are grouped by the first column, then sorted by Name. Shown prints the order
            ' before and after CollapseAll.
            g.setGroupColumn(0)
            g.Sort(g.Columns(1), ListSortDirection.Ascending)
            Console.WriteLine("grid: grouped " & Shown(g))
            g.CollapseAll()
            Console.WriteLine("grid: collapsed " & Shown(g))

            ' Data grid bound to a filtered table view.
            Dim g2 As New Grid() With {.AllowUserToAddRows = False, .Left = 410, .Top = 230}
            f.Controls.Add(g2)
            Dim t As New DataTable()
            t.Columns.Add("Parameter")
            t.Columns.Add("Value", GetType(Integer))
            t.Rows.Add("Speed", 12)
            t.Rows.Add("Stroke", 300)
            t.Rows.Add("Force", 800)
            ' The view's filter keeps Stroke (300) and Force (800) and drops Speed (12) before the
            ' grid is bound to it.
            t.DefaultView.RowFilter = "Value > 100"
            g2.bindData(t.DefaultView, Nothing)
            Console.WriteLine("grid: filter ""Value > 100"" shows " & String.Join(", ", g2.Rows.Cast(Of DataGridViewRow)().Select(Function(r) r.Cells(0).Value.ToString())))

            ' Showing the form and pumping pending messages once lets the controls be created and
            ' painted before the form closes and Using disposes it.
            f.Show()
            Application.DoEvents()
            f.Close()
        End Using
        Console.WriteLine("done")
    End Sub

End Module
