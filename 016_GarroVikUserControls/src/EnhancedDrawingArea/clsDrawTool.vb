Namespace EnhancedDrawingArea

''' <summary>
''' A tool of the drawing area: gets the left-button mouse events while it is the active tool.
''' </summary>
Public MustInherit Class clsDrawTool

    ''' <summary>
    ''' The three mouse handlers do nothing by default, so a tool overrides only the ones it uses.
    ''' </summary>
    Public Overridable Sub OnMouseDown(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
    End Sub

    Public Overridable Sub OnMouseMove(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
    End Sub

    Public Overridable Sub OnMouseUp(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
    End Sub

    ''' <summary>
    ''' The shape the tool works on (for a drawing tool the one drawn last); Nothing if none.
    ''' </summary>
    Public Overridable Function GetCurrentObject(ByVal drawArea As EnhancedDrawingArea) As clsDrawObject
        Return Nothing
    End Function

End Class

''' <summary>
''' Base of the drawing tools: mouse down adds a new shape, dragging sizes it, mouse up finishes it
''' and records it for undo.
''' </summary>
Public MustInherit Class clsToolObject
    Inherits clsDrawTool

    ''' <summary>
    ''' The shape being drawn. It stays set after mouse up, so GetCurrentObject still returns the
    ''' last shape drawn.
    ''' </summary>
    Protected oNewObject As clsDrawObject

    Protected MustOverride Function CreateObject(ByVal drawArea As EnhancedDrawingArea, ByVal oPoint As Point) As clsDrawObject

    ''' <summary>
    ''' Drags the new shape's end (for a rectangle its bottom-right handle) to the point.
    ''' </summary>
    Protected Overridable Sub SizeNewObject(ByVal oPoint As Point)
        ' Handle 5 is the bottom-right corner of a rectangle, and the ellipse tool uses it too;
        ' tools whose shapes number handles differently override this method.
        oNewObject.MoveHandleTo(oPoint, 5)
    End Sub

    Public Overrides Sub OnMouseDown(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
        ' The start point is first passed through GetLimitedDrawingAreaPoint, so a shape starts
        ' only where that method allows.
        Dim oPoint As Point = drawArea.GetLimitedDrawingAreaPoint(e.Location)
        oNewObject = CreateObject(drawArea, oPoint)
        ' The shape joins the list at once so it is painted while being dragged; only the undo
        ' record waits for mouse up.
        drawArea.AddNewObject(oNewObject)
        ' Capture keeps the mouse events coming to the area while the drag leaves it, so the mouse
        ' up still arrives.
        drawArea.Capture = True
    End Sub

    Public Overrides Sub OnMouseMove(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
        drawArea.Cursor = Cursors.Cross
        ' Moves without the left button, or before any shape exists, only set the cursor.
        If e.Button <> MouseButtons.Left OrElse oNewObject Is Nothing Then
            Return
        End If
        SizeNewObject(drawArea.GetLimitedDrawingAreaPoint(e.Location))
        drawArea.Refresh()
    End Sub

    Public Overrides Sub OnMouseUp(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
        If oNewObject Is Nothing Then
            Return
        End If
        ' Normalize runs before the command is stored, so a shape dragged up or to the left is
        ' kept with a positive size.
        oNewObject.Normalize()
        ' clsCommandAdd only records the shape, which is already in the list; undo removes it and
        ' redo adds it again.
        drawArea.AddCommandToHistory(New clsCommandAdd(oNewObject))
        drawArea.Capture = False
        drawArea.Refresh()
    End Sub

    Public Overrides Function GetCurrentObject(ByVal drawArea As EnhancedDrawingArea) As clsDrawObject
        Return oNewObject
    End Function

End Class

Public Class clsToolRectangle
    Inherits clsToolObject

    Protected Overrides Function CreateObject(ByVal drawArea As EnhancedDrawingArea, ByVal oPoint As Point) As clsDrawObject
        ' Starts at 1 by 1 at the press point; dragging then moves the bottom-right handle.
        Return New clsDrawRectangle(oPoint.X, oPoint.Y, 1, 1, drawArea.DrawingPenType)
    End Function

End Class

Public Class clsToolEllipse
    Inherits clsToolObject

    Protected Overrides Function CreateObject(ByVal drawArea As EnhancedDrawingArea, ByVal oPoint As Point) As clsDrawObject
        Return New clsDrawEllipse(oPoint.X, oPoint.Y, 1, 1, drawArea.DrawingPenType)
    End Function

End Class

''' <summary>
''' Handle 2 of a line is its end point, so dragging moves the end point while the start stays at
''' the press point.
''' </summary>
Public Class clsToolLine
    Inherits clsToolObject

    Protected Overrides Function CreateObject(ByVal drawArea As EnhancedDrawingArea, ByVal oPoint As Point) As clsDrawObject
        ' The end point starts one pixel down and to the right, so the line has length before the
        ' first drag.
        Return New clsDrawLine(oPoint.X, oPoint.Y, oPoint.X + 1, oPoint.Y + 1, drawArea.DrawingPenType)
    End Function

    Protected Overrides Sub SizeNewObject(ByVal oPoint As Point)
        oNewObject.MoveHandleTo(oPoint, 2)
    End Sub

End Class

''' <summary>
''' Each drag step appends a point instead of moving one, so the shape follows the mouse path.
''' </summary>
Public Class clsToolPolygon
    Inherits clsToolObject

    Protected Overrides Function CreateObject(ByVal drawArea As EnhancedDrawingArea, ByVal oPoint As Point) As clsDrawObject
        Return New clsDrawPolygon(oPoint.X, oPoint.Y, oPoint.X + 1, oPoint.Y + 1, drawArea.DrawingPenType)
    End Function

    Protected Overrides Sub SizeNewObject(ByVal oPoint As Point)
        DirectCast(oNewObject, clsDrawPolygon).AddPoint(oPoint)
    End Sub

End Class

''' <summary>
''' Selecting, moving and resizing shapes. A click selects the shape under the mouse (Ctrl adds it
''' to the selection), dragging moves the selection or, on a handle, resizes the shape, and a
''' drag on empty space selects the shapes the dragged frame touches.
''' </summary>
Public Class clsToolPointer
    Inherits clsDrawTool

    ''' <summary>
    ''' What the current drag does: nothing, draw a selection frame, move the selection, or resize
    ''' one shape.
    ''' </summary>
    Private Enum SelectionMode
        None
        NetSelection
        Move
        Size
    End Enum

    ''' <summary>
    ''' Sizing and Moving fire on each drag step. Sized and Moved fire at mouse up only when the
    ''' geometry changed.
    ''' </summary>
    Public Event EventToolObjectSizing(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectSized(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectMoving(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectMoved(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectUserSelected(ByVal oDrawingObject As clsDrawObject)

    Private oMode As SelectionMode = SelectionMode.None
    ''' <summary>
    ''' The shape whose handle is dragged; set only in Size mode and cleared at each mouse down.
    ''' </summary>
    Private oResizedObject As clsDrawObject
    Private iResizedHandle As Integer
    Private oStartPoint As Point
    ''' <summary>
    ''' The point up to which movement has been applied, used to work out each step of a move.
    ''' </summary>
    Private oLastPoint As Point
    ''' <summary>
    ''' The state recorded at mouse down for a move or resize, and Nothing for a frame selection.
    ''' </summary>
    Private oCommandChangeState As clsCommandChangeState

    Public Overrides Sub OnMouseDown(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
        ' Hit tests use the raw mouse position; only resizing limits the point to the area.
        Dim oPoint As New Point(e.X, e.Y)
        Dim oList As clsGraphList = drawArea.GraphicsList
        oMode = SelectionMode.None
        oResizedObject = Nothing

        ' A handle of a selected shape: resize that shape.
        For Each o As clsDrawObject In oList.Selection
            Dim iHandle As Integer = o.HitTest(oPoint)
            If iHandle > 0 Then
                oMode = SelectionMode.Size
                oResizedObject = o
                iResizedHandle = iHandle
                oList.SelectObject(o)
                Exit For
            End If
        Next

        ' Inside a shape: select it and move the selection.
        If oMode = SelectionMode.None Then
            ' Searches in list order, and the first shape hit wins.
            For i As Integer = 0 To oList.Count - 1
                Dim o As clsDrawObject = oList(i)
                If o.HitTest(oPoint) = 0 Then
                    ' Clicking a shape that is already selected keeps the whole selection, so
                    ' dragging it moves all selected shapes.
                    If Not o.Selected Then
                        If (Control.ModifierKeys And Keys.Control) = 0 Then
                            oList.UnselectAll()
                        End If
                        o.Selected = True
                    End If
                    ' Raised for every shape clicked in its body, including one already selected.
                    RaiseEvent EventToolObjectUserSelected(o)
                    oMode = SelectionMode.Move
                    drawArea.Cursor = Cursors.SizeAll
                    Exit For
                End If
            Next
        End If

        ' Empty space: start a selection frame.
        If oMode = SelectionMode.None Then
            ' Without Ctrl a frame starts a new selection; with Ctrl it adds to the current one.
            If (Control.ModifierKeys And Keys.Control) = 0 Then
                oList.UnselectAll()
            End If
            oMode = SelectionMode.NetSelection
        End If

        If oMode = SelectionMode.Move OrElse oMode = SelectionMode.Size Then
            ' The old geometry of the selected shapes is taken now, before the first drag step
            ' changes it.
            oCommandChangeState = New clsCommandChangeState(oList)
        Else
            oCommandChangeState = Nothing
        End If

        oStartPoint = oPoint
        oLastPoint = oPoint
        drawArea.Capture = True
        drawArea.Refresh()
    End Sub

    Public Overrides Sub OnMouseMove(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
        Dim oPoint As New Point(e.X, e.Y)
        Dim oList As clsGraphList = drawArea.GraphicsList

        ' Hovering without a button shows what a click would do: the handle cursor of the first
        ' shape that reports a handle, SizeAll over a body, otherwise the default cursor.
        If e.Button = MouseButtons.None Then
            ' No button: show what a click would do.
            Dim oCursor As Cursor = Cursors.Default
            For i As Integer = 0 To oList.Count - 1
                Dim iHandle As Integer = oList(i).HitTest(oPoint)
                If iHandle > 0 Then
                    oCursor = oList(i).GetHandleCursor(iHandle)
                    Exit For
                ElseIf iHandle = 0 Then
                    oCursor = Cursors.SizeAll
                    Exit For
                End If
            Next
            drawArea.Cursor = oCursor
            Return
        End If

        If e.Button <> MouseButtons.Left Then
            Return
        End If

        Select Case oMode
            Case SelectionMode.Size
                If oResizedObject IsNot Nothing Then
                    oResizedObject.MoveHandleTo(drawArea.GetLimitedDrawingAreaPoint(oPoint), iResizedHandle)
                    RaiseEvent EventToolObjectSizing(oResizedObject)
                    drawArea.Refresh()
                End If
            Case SelectionMode.Move
                ' The step runs from the last applied point, not from the start point.
                Dim dx As Integer = oPoint.X - oLastPoint.X
                Dim dy As Integer = oPoint.Y - oLastPoint.Y
                For Each o As clsDrawObject In oList.Selection
                    ' dx and dy pass through GetLimitedDX and GetLimitedDY for each selected shape
                    ' in turn, and all shapes then move by the same final step, so they keep their
                    ' relative positions.
                    dx = drawArea.GetLimitedDX(o, dx)
                    dy = drawArea.GetLimitedDY(o, dy)
                Next
                If dx <> 0 OrElse dy <> 0 Then
                    For Each o As clsDrawObject In oList.Selection
                        o.Move(dx, dy)
                        RaiseEvent EventToolObjectMoving(o)
                    Next
                    drawArea.Refresh()
                End If
                ' Advances only by the applied step, so a blocked move is not lost. For example,
                ' with the last point (100,100), the mouse at (110,100) and a limited dx of 4, it
                ' becomes (104,100); a later move to (112,100) then gives dx 8.
                oLastPoint = New Point(oLastPoint.X + dx, oLastPoint.Y + dy)
            Case SelectionMode.NetSelection
                ' The frame from the start point to the mouse is normalized so that dragging up or
                ' left also works. For a start of (50,50) and the mouse at (20,30), the frame is
                ' (20,30,30,20).
                oList.SelectInRectangle(clsDrawRectangle.GetNormalizedRectangle(New Rectangle(oStartPoint.X, oStartPoint.Y, oPoint.X - oStartPoint.X, oPoint.Y - oStartPoint.Y)))
                drawArea.Refresh()
        End Select
    End Sub

    Public Overrides Sub OnMouseUp(ByVal drawArea As EnhancedDrawingArea, ByVal e As MouseEventArgs)
        Dim oList As clsGraphList = drawArea.GraphicsList

        ' Only a real change is recorded, so a plain click adds no undo step; a frame selection
        ' never has a command.
        If oCommandChangeState IsNot Nothing AndAlso oCommandChangeState.Changed Then
            Select Case oMode
                Case SelectionMode.Size
                    ' Normalized before NewState, so the after-state stored for redo already has a
                    ' positive size.
                    oResizedObject.Normalize()
                    RaiseEvent EventToolObjectSized(oResizedObject)
                Case SelectionMode.Move
                    For Each o As clsDrawObject In oList.Selection
                        RaiseEvent EventToolObjectMoved(o)
                    Next
            End Select
            ' NewState must run after the last change and before the command is stored, or redo
            ' would have no state to apply.
            oCommandChangeState.NewState()
            drawArea.AddCommandToHistory(oCommandChangeState)
        End If

        ' Resets the tool for the next press, whether or not a command was stored.
        oCommandChangeState = Nothing
        oMode = SelectionMode.None
        drawArea.Capture = False
        drawArea.Refresh()
    End Sub

    Public Overrides Function GetCurrentObject(ByVal drawArea As EnhancedDrawingArea) As clsDrawObject
        ' The shape resized in the last drag comes first; otherwise the first selected shape, or
        ' Nothing if none is selected.
        If oResizedObject IsNot Nothing Then
            Return oResizedObject
        End If
        Return drawArea.GraphicsList.Selection.FirstOrDefault()
    End Function

End Class

End Namespace
