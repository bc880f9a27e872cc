Namespace EnhancedDrawingArea

''' <summary>
''' Line shape: a start and an end point, each of them a handle. clsDrawPolygon extends it to a
''' chain of points.
''' </summary>
Public Class clsDrawLine
    Inherits clsDrawObject

    ' Points within this distance of the line hit it.
    Private Const C_HITDISTANCE As Double = 4.0

    ''' <summary>
    ''' Points in drawing order; handle n is lstPoints(n - 1). The Points property returns this same
    ''' list, so changes made through it, such as undo, change the shape.
    ''' </summary>
    Protected lstPoints As New List(Of Point)

    ''' <summary>
    ''' Starts the list with two points: the first is handle 1 and the second is handle 2.
    ''' </summary>
    Public Sub New(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        lstPoints.Add(New Point(x1, y1))
        lstPoints.Add(New Point(x2, y2))
        Initialize()
    End Sub

    Friend Sub New(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        ' MyClass.New runs this class's own two-point constructor first, and then the pen is set.
        MyClass.New(x1, y1, x2, y2)
        Me.DrawingPen = clsDrawingPens.SetCurrentPen(oDrawingPenType)
    End Sub

    Public ReadOnly Property Points() As List(Of Point)
        Get
            Return lstPoints
        End Get
    End Property

    ''' <summary>
    ''' One handle per point, so a polygon gains a handle for each point added.
    ''' </summary>
    Public Overrides ReadOnly Property HandleCount() As Integer
        Get
            Return lstPoints.Count
        End Get
    End Property

    ''' <summary>
    ''' Left, Top, Right and Bottom are the bounds of all the points, found with Min and Max, and
    ''' the bounds work in any point order.
    ''' </summary>
    Public Overrides ReadOnly Property Left() As Integer
        Get
            Return lstPoints.Min(Function(p) p.X)
        End Get
    End Property

    Public Overrides ReadOnly Property Top() As Integer
        Get
            Return lstPoints.Min(Function(p) p.Y)
        End Get
    End Property

    Public Overrides ReadOnly Property Right() As Integer
        Get
            Return lstPoints.Max(Function(p) p.X)
        End Get
    End Property

    Public Overrides ReadOnly Property Bottom() As Integer
        Get
            Return lstPoints.Max(Function(p) p.Y)
        End Get
    End Property

    Public Overrides Function Clone() As clsDrawObject
        Dim newLine As clsDrawLine = DirectCast(Me.MemberwiseClone(), clsDrawLine)
        ' MemberwiseClone would share the point list, so the clone gets its own copy; moving the
        ' clone leaves this line unchanged.
        newLine.lstPoints = New List(Of Point)(lstPoints)
        FillDrawObjectFields(newLine)
        Return newLine
    End Function

    ''' <summary>
    ''' A clone of the shared pen is drawn with and then disposed, which leaves DrawingPen itself
    ''' usable.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim drawingPen As Pen
        If Me.DrawingPen Is Nothing Then
            drawingPen = New Pen(Me.Color, Me.PenWidth)
        Else
            drawingPen = DirectCast(Me.DrawingPen.Clone(), Pen)
        End If
        ' DrawLines needs at least two points.
        If lstPoints.Count > 1 Then
            g.DrawLines(drawingPen, lstPoints.ToArray())
        End If
        drawingPen.Dispose()
    End Sub

    Public Overrides Function GetHandle(ByVal iHandleNumber As Integer) As Point
        ' The index is clamped, so handle 0 or lower gives the first point and a number past the
        ' end gives the last. For example, with two points, handle 5 gives index Min(4, 1) = 1.
        Return lstPoints(Math.Max(0, Math.Min(iHandleNumber - 1, lstPoints.Count - 1)))
    End Function

    Public Overrides Function HitTest(ByVal ptPoint As Point) As Integer
        If Me.Selected Then
            For i As Integer = 1 To Me.HandleCount
                If GetHandleRectangle(i).Contains(ptPoint) Then
                    Return i
                End If
            Next
        End If
        If PointInObject(ptPoint) Then
            Return 0
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Checks each segment between neighbouring points and hits if the point lies within
    ''' C_HITDISTANCE of any of them.
    ''' </summary>
    Protected Overrides Function PointInObject(ByVal point As Point) As Boolean
        For i As Integer = 0 To lstPoints.Count - 2
            If DistanceToSegment(point, lstPoints(i), lstPoints(i + 1)) <= C_HITDISTANCE Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Projects p onto a to b, with t clamped to 0..1 so the nearest point stays on the segment.
    ''' For a=(0,0), b=(10,0), p=(5,3): t=50/100=0.5 and the distance is 3. For p=(14,0): t is
    ''' clamped to 1 and the distance is 4. A segment of zero length keeps t=0 and measures to a.
    ''' </summary>
    Private Shared Function DistanceToSegment(ByVal p As Point, ByVal a As Point, ByVal b As Point) As Double
        Dim dx As Double = b.X - a.X
        Dim dy As Double = b.Y - a.Y
        Dim dLength As Double = dx * dx + dy * dy
        Dim t As Double = 0
        If dLength > 0 Then
            t = Math.Max(0, Math.Min(1, ((p.X - a.X) * dx + (p.Y - a.Y) * dy) / dLength))
        End If
        Dim px As Double = a.X + t * dx - p.X
        Dim py As Double = a.Y + t * dy - p.Y
        Return Math.Sqrt(px * px + py * py)
    End Function

    Public Overrides Function GetHandleCursor(ByVal iHandleNumber As Integer) As Cursor
        Return Cursors.SizeAll
    End Function

    Public Overrides Function IntersectsWith(ByVal oRectangle As Rectangle) As Boolean
        ' Width and height are at least 1, so a horizontal line from (0,5) to (10,5) still gives
        ' Rectangle(0,5,10,1) and can meet a selection frame.
        Return New Rectangle(Left, Top, Math.Max(1, Right - Left), Math.Max(1, Bottom - Top)).IntersectsWith(oRectangle)
    End Function

    Public Overrides Sub Move(ByVal deltaX As Integer, ByVal deltaY As Integer)
        For i As Integer = 0 To lstPoints.Count - 1
            ' Point is a structure, so each list entry is replaced with a new Point rather than
            ' changed in place.
            lstPoints(i) = New Point(lstPoints(i).X + deltaX, lstPoints(i).Y + deltaY)
        Next
    End Sub

    Public Overrides Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
        ' Shifts all points so the top-left of the bounds lands on (x, y).
        Move(x - Left, y - Top)
    End Sub

    Public Overrides Sub MoveHandleTo(ByVal oPoint As Point, ByVal iHandleNumber As Integer)
        ' A handle number outside 1..Count is ignored here, whereas GetHandle clamps it.
        If iHandleNumber >= 1 AndAlso iHandleNumber <= lstPoints.Count Then
            lstPoints(iHandleNumber - 1) = oPoint
        End If
    End Sub

End Class

''' <summary>
''' Polygon (free line) shape: the drawing tool adds a point on each mouse move.
''' </summary>
Public Class clsDrawPolygon
    Inherits clsDrawLine

    Friend Sub New(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        MyBase.New(x1, y1, x2, y2, oDrawingPenType)
    End Sub

    ''' <summary>
    ''' Appends a point, which also adds a handle; clsToolPolygon calls this on each drag move.
    ''' </summary>
    Public Sub AddPoint(ByVal oPoint As Point)
        lstPoints.Add(oPoint)
    End Sub

End Class

End Namespace
