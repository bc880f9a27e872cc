Imports GarroVik.UserControls.EnhancedDrawingArea
Imports DrawArea = GarroVik.UserControls.EnhancedDrawingArea.EnhancedDrawingArea

''' <summary>
''' The drawing area: shapes drawn, selected, moved and deleted with the mouse tools, and each step
''' undone and redone.
''' </summary>
Public Class DrawingAreaTests

    ''' <summary>
    ''' Feeds mouse events to the area as the window would.
    ''' </summary>
    Private Class MouseArea
        Inherits DrawArea

        ''' <summary>
        ''' Down, a move to the midpoint, a move to the end and up, all with the left button, are
        ''' sent as a user drag would send them.
        ''' </summary>
        Public Sub Drag(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x1, y1, 0))
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, (x1 + x2) \ 2, (y1 + y2) \ 2, 0))
            OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, x2, y2, 0))
            OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, x2, y2, 0))
        End Sub
    End Class

    Private Function NewArea() As MouseArea
        Dim oArea As New MouseArea()
        oArea.Size = New Size(200, 100)
        ' The 200 x 100 size sets the borders that ShapesStayInsideTheArea checks.
        oArea.Initialize(Nothing)
        Return oArea
    End Function

    <Fact>
    Public Sub RectangleDrawnWithMouseIsUndoneAndRedone()
        Dim oArea As MouseArea = NewArea()
        Dim lstAdded As New List(Of clsDrawObject)
        Dim lstFinished As New List(Of clsDrawObject)
        ' Both events are collected, so each can be shown to fire exactly once for one drawn
        ' shape.
        AddHandler oArea.EventToolObjectAdded, Sub(o) lstAdded.Add(o)
        AddHandler oArea.EventToolObjectAddSizedAdded, Sub(o) lstFinished.Add(o)

        oArea.ActiveTool = DrawArea.DrawToolType.Rectangle
        ' From (60,40) to (10,10): after normalising, left 10, top 10, width 60 - 10 = 50 and
        ' height 40 - 10 = 30.
        oArea.Drag(60, 40, 10, 10)

        Assert.Equal(1, oArea.GraphicsList.Count)
        Dim oRect As clsDrawObject = oArea.GraphicsList(0)
        Assert.IsType(Of clsDrawRectangle)(oRect)
        ' Drawn from bottom-right to top-left, then normalized.
        Assert.Equal(New Rectangle(10, 10, 50, 30), New Rectangle(oRect.Left, oRect.Top, oRect.Width, oRect.Height))
        Assert.Same(oRect, lstAdded.Single())
        Assert.Same(oRect, lstFinished.Single())

        Assert.True(oArea.CanUndo)
        oArea.Undo()
        Assert.Equal(0, oArea.GraphicsList.Count)
        Assert.True(oArea.CanRedo)
        ' Redo restores the same instance that Undo removed, not a copy.
        oArea.Redo()
        Assert.Same(oRect, oArea.GraphicsList(0))
    End Sub

    <Fact>
    Public Sub PointerMovesSelectionAndUndoPutsItBack()
        Dim oArea As MouseArea = NewArea()
        oArea.ActiveTool = DrawArea.DrawToolType.Ellipse
        oArea.Drag(10, 10, 50, 40)
        oArea.ActiveTool = DrawArea.DrawToolType.Pointer
        ' Deselecting first means the pointer drag has to select the ellipse by hitting it.
        oArea.UnSelectAllObjects()

        Dim lstSelected As New List(Of clsDrawObject)
        Dim lstMoved As New List(Of clsDrawObject)
        AddHandler oArea.EventToolObjectUserSelected, Sub(o) lstSelected.Add(o)
        AddHandler oArea.EventToolObjectMoved, Sub(o) lstMoved.Add(o)

        ' The press at (30,20) falls inside the ellipse drawn from (10,10) to (50,40); dragging to
        ' (50,30) moves it by +20, +10, so left 10 becomes 30 and top 10 becomes 20.
        oArea.Drag(30, 20, 50, 30)

        Dim oEllipse As clsDrawObject = oArea.GraphicsList(0)
        Assert.True(oEllipse.Selected)
        Assert.Same(oEllipse, lstSelected.Single())
        Assert.Same(oEllipse, lstMoved.Single())
        Assert.Equal(30, oEllipse.Left)
        Assert.Equal(20, oEllipse.Top)

        ' Undo moves the same object back to where it was before the drag.
        oArea.Undo()
        Assert.Equal(10, oEllipse.Left)
        Assert.Equal(10, oEllipse.Top)
        oArea.Redo()
        Assert.Equal(30, oEllipse.Left)
    End Sub

    <Fact>
    Public Sub DeletedAndClearedShapesComeBackByUndo()
        Dim oArea As MouseArea = NewArea()
        Dim oFirst As New clsDrawRectangle(5, 5, 20, 20, "A", Nothing)
        Dim oSecond As New clsDrawRectangle(40, 5, 20, 20, "B", Nothing)
        oArea.AddNewObject(oFirst)
        oArea.AddNewObject(oSecond)
        oArea.SelectObject(oFirst)

        ' Removing the selection records one undo step, and ClearAll records a second.
        oArea.RemoveSelectedObject()
        Assert.Equal(1, oArea.GraphicsList.Count)
        Assert.Same(oSecond, oArea.GraphicsList(0))
        oArea.ClearAll()
        Assert.Equal(0, oArea.GraphicsList.Count)

        oArea.Undo()
        oArea.Undo()
        Assert.Equal(2, oArea.GraphicsList.Count)
        Assert.Same(oSecond, oArea.GraphicsList(0))
        ' The removed shape A comes back after B, the shape that remained.
        Assert.Same(oFirst, oArea.GraphicsList(1))
        ' Four actions ran but only two undo steps were needed, so AddNewObject records no undo
        ' step.
        Assert.False(oArea.CanUndo)

        ' Nothing selected and nothing to clear: no undo step is recorded.
        Dim oEmpty As MouseArea = NewArea()
        oEmpty.RemoveSelectedObject()
        oEmpty.ClearAll()
        Assert.False(oEmpty.CanUndo)
    End Sub

    <Fact>
    Public Sub ShapesStayInsideTheArea()
        Dim oArea As MouseArea = NewArea()
        oArea.ActiveTool = DrawArea.DrawToolType.Rectangle
        ' The drag ends far outside the 200 x 100 area, so the right edge stops at 200 and the
        ' bottom at 100; from left 150 the width is 50.
        oArea.Drag(150, 50, 500, 500)
        Dim oRect As clsDrawObject = oArea.GraphicsList(0)
        Assert.Equal(200, oRect.Right)
        Assert.Equal(100, oRect.Bottom)

        ' Keyboard moves stop at the border as well.
        oArea.SelectObject(oRect)
        ' A step of 30 would take the right edge to 230, so the move stops at 200.
        oArea.MoveSelectedObjects(DrawArea.EnMoveDirection.Right, 30)
        Assert.Equal(200, oRect.Right)
        oArea.MoveSelectedObjects(DrawArea.EnMoveDirection.Left, 30)
        ' Moving left by 30 from left 150 gives 120.
        Assert.Equal(120, oRect.Left)
        ' A step past the left or top border stops at the border.
        oArea.MoveSelectedObjects(DrawArea.EnMoveDirection.Left, 500)
        Assert.Equal(0, oRect.Left)
        oArea.MoveSelectedObjects(DrawArea.EnMoveDirection.Up, 500)
        Assert.Equal(0, oRect.Top)
    End Sub

End Class
