Namespace EnhancedDrawingArea

''' <summary>
''' The shapes of a drawing area. Index 0 is the front-most shape: Draw paints from the back (last)
''' to the front (first), and new shapes are inserted at the front.
''' </summary>
Public Class clsGraphList

    Private lstGraphics As New List(Of clsDrawObject)

    Public Event EventToolObjectUserSelected(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectSelectionChanged(ByVal oDrawingObject As clsDrawObject, ByVal bSelected As Boolean)
    Public Event EventToolObjectAdded(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectRemoved(ByVal oDrawingObject As clsDrawObject)
    Public Event EventToolObjectAllRemoved()

    Default Public ReadOnly Property Item(ByVal index As Integer) As clsDrawObject
        Get
            Return lstGraphics(index)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Return lstGraphics.Count
        End Get
    End Property

    Public ReadOnly Property Selection() As IEnumerable(Of clsDrawObject)
        Get
            Return lstGraphics.Where(Function(o) o.Selected).ToList()
        End Get
    End Property

    Public ReadOnly Property SelectionCount() As Integer
        Get
            Return lstGraphics.Where(Function(o) o.Selected).Count()
        End Get
    End Property

    Public Sub Draw(ByVal g As Graphics)
        For i As Integer = lstGraphics.Count - 1 To 0 Step -1
            Dim o As clsDrawObject = lstGraphics(i)
            o.Draw(g)
            If o.Selected Then
                o.DrawTracker(g)
            End If
        Next
    End Sub

    Public Sub Add(ByVal o As clsDrawObject)
        Insert(0, o)
    End Sub

    ''' <summary>
    ''' Puts a shape at a position in the drawing order (used when undo brings a shape back).
    ''' </summary>
    Public Sub Insert(ByVal index As Integer, ByVal o As clsDrawObject)
        If lstGraphics.Contains(o) Then
            Return
        End If
        lstGraphics.Insert(Math.Max(0, Math.Min(index, lstGraphics.Count)), o)
        AddHandler o.EventToolObjectSelectionChanged, AddressOf OnSelectionChanged
        RaiseEvent EventToolObjectAdded(o)
    End Sub

    Public Function Remove(ByVal o As clsDrawObject) As Boolean
        If Not lstGraphics.Remove(o) Then
            Return False
        End If
        RemoveHandler o.EventToolObjectSelectionChanged, AddressOf OnSelectionChanged
        RaiseEvent EventToolObjectRemoved(o)
        Return True
    End Function

    ''' <summary>
    ''' Removes all shapes; False when the list was empty already.
    ''' </summary>
    Public Function Clear() As Boolean
        If lstGraphics.Count = 0 Then
            Return False
        End If
        For Each o As clsDrawObject In lstGraphics
            RemoveHandler o.EventToolObjectSelectionChanged, AddressOf OnSelectionChanged
        Next
        lstGraphics.Clear()
        RaiseEvent EventToolObjectAllRemoved()
        Return True
    End Function

    ''' <summary>
    ''' Removes the selected shapes; False when nothing was selected.
    ''' </summary>
    Public Function DeleteSelection() As Boolean
        Dim lstSelected As List(Of clsDrawObject) = Selection.ToList()
        For Each o As clsDrawObject In lstSelected
            Remove(o)
        Next
        Return lstSelected.Count > 0
    End Function

    Public Sub SelectObject(ByVal o As clsDrawObject)
        UnselectAll()
        o.Selected = True
    End Sub

    Public Sub SelectObjectAdd(ByVal o As clsDrawObject)
        o.Selected = True
    End Sub

    Public Sub SelectAll()
        For Each o As clsDrawObject In lstGraphics
            o.Selected = True
        Next
    End Sub

    Public Sub UnselectAll()
        For Each o As clsDrawObject In lstGraphics
            o.Selected = False
        Next
    End Sub

    ''' <summary>
    ''' Selects the shapes that touch the rectangle (pointer tool's selection frame).
    ''' </summary>
    Public Sub SelectInRectangle(ByVal oRectangle As Rectangle)
        UnselectAll()
        For Each o As clsDrawObject In lstGraphics
            If o.IntersectsWith(oRectangle) Then
                o.Selected = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' False when nothing was selected or the selection is in front already.
    ''' </summary>
    Public Function MoveSelectionToFront() As Boolean
        Dim lstSelected As List(Of clsDrawObject) = Selection.ToList()
        Dim lstOthers As List(Of clsDrawObject) = lstGraphics.Where(Function(o) Not o.Selected).ToList()
        Return Reorder(lstSelected.Concat(lstOthers).ToList())
    End Function

    Public Function MoveSelectionToBack() As Boolean
        Dim lstSelected As List(Of clsDrawObject) = Selection.ToList()
        Dim lstOthers As List(Of clsDrawObject) = lstGraphics.Where(Function(o) Not o.Selected).ToList()
        Return Reorder(lstOthers.Concat(lstSelected).ToList())
    End Function

    Private Function Reorder(ByVal lstNewOrder As List(Of clsDrawObject)) As Boolean
        If lstNewOrder.SequenceEqual(lstGraphics) Then
            Return False
        End If
        lstGraphics = lstNewOrder
        Return True
    End Function

    Private Sub OnSelectionChanged(ByVal oDrawingObject As clsDrawObject, ByVal bSelected As Boolean)
        RaiseEvent EventToolObjectSelectionChanged(oDrawingObject, bSelected)
    End Sub

End Class

End Namespace
