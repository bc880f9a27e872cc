Namespace EnhancedDrawingArea

''' <summary>
''' Rectangle shape: bounds, eight resize handles (1 top-left, clockwise to 8 left-middle), hit
''' testing, moving and resizing. The base of clsDrawEllipse.
''' </summary>
Public Class clsDrawRectangle
    Inherits clsDrawObject

    ''' <summary>
    ''' Raw bounds as drawn or resized, which may have a negative width or height until Normalize
    ''' runs; Left, Top, Right and Bottom always report the normalized values.
    ''' </summary>
    Private oRectangle As Rectangle

#Region " Constructors "

    Public Sub New()
        ' Clone uses this constructor and then overwrites the rectangle.
        MyClass.New(0, 0, 1, 1)
    End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer)
        Me.Rectangle = New Rectangle(x, y, width, height)
        Initialize()
    End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal oTag As Object)
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.Tag = oTag
        Initialize()
    End Sub

    Public Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
                   ByVal sDrawAString As String,
                   ByVal oTag As Object)
        ' With an empty string DrawAText stays at its default, and no text is set.
        If sDrawAString <> String.Empty Then
            Me.DrawAText = True
            Me.DrawTextString = sDrawAString
        End If
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.Tag = oTag
        Initialize()
    End Sub

    ''' <summary>
    ''' Used by the drawing tools, which pass the area's current pen type.
    ''' </summary>
    Friend Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.DrawingPen = clsDrawingPens.SetCurrentPen(oDrawingPenType)
        Initialize()
    End Sub

#End Region

#Region " Properties "

    Public Property Rectangle() As Rectangle
        Get
            Return oRectangle
        End Get
        Set(ByVal value As Rectangle)
            oRectangle = value
        End Set
    End Property

    ''' <summary>
    ''' Always eight handles, numbered 1 to 8 as in GetHandle.
    ''' </summary>
    Public Overrides ReadOnly Property HandleCount() As Integer
        Get
            Return 8
        End Get
    End Property

    Public Overrides ReadOnly Property Left() As Integer
        Get
            Return GetNormalizedRectangle(oRectangle).Left
        End Get
    End Property

    Public Overrides ReadOnly Property Top() As Integer
        Get
            Return GetNormalizedRectangle(oRectangle).Top
        End Get
    End Property

    Public Overrides ReadOnly Property Right() As Integer
        Get
            Return GetNormalizedRectangle(oRectangle).Right
        End Get
    End Property

    Public Overrides ReadOnly Property Bottom() As Integer
        Get
            Return GetNormalizedRectangle(oRectangle).Bottom
        End Get
    End Property

#End Region

    Public Overrides Function Clone() As clsDrawObject
        ' Copies the geometry and the text settings; FillDrawObjectFields then copies the fields
        ' of the shared base.
        Dim newRectangle As New clsDrawRectangle With {
            .Rectangle = Me.Rectangle,
            .DrawAText = Me.DrawAText,
            .DrawTextString = Me.DrawTextString,
            .DrawTextFont = Me.DrawTextFont
        }
        FillDrawObjectFields(newRectangle)
        Return newRectangle
    End Function

    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim drawingOutlinePen As Pen
        ' Drawing uses the normalized bounds, so a shape still being dragged up or to the left
        ' keeps its outline in the right place.
        Dim rectNormalized As Rectangle = GetNormalizedRectangle(Rectangle)

        If Me.DrawingPen Is Nothing Then
            drawingOutlinePen = New Pen(Me.Color, Me.PenWidth)
        Else
            ' A clone of the shared pen is used so that the Dispose at the end leaves DrawingPen
            ' intact.
            drawingOutlinePen = DirectCast(Me.DrawingPen.Clone(), Pen)
        End If
        g.DrawRectangle(drawingOutlinePen, rectNormalized)

        If Me.DrawAText = True Then
            Dim oBrush As New SolidBrush(Me.Color)
            Dim sf As New StringFormat With {
                .LineAlignment = StringAlignment.Center,
                .Alignment = StringAlignment.Center
            }
            ' The text is centred both ways on the middle of the bounds. For bounds (10,20,100,40)
            ' the anchor is (60,40).
            g.DrawString(Me.DrawTextString, Me.DrawTextFont, oBrush, CInt(rectNormalized.X + (rectNormalized.Width / 2)), CInt(rectNormalized.Y + (rectNormalized.Height / 2)), sf)
            oBrush.Dispose()
            sf.Dispose()
        End If
        drawingOutlinePen.Dispose()
    End Sub

    Public Overrides Function GetHandle(ByVal iHandleNumber As Integer) As Point
        ' Uses the raw rectangle, not the normalized one, so while the width is negative, handle 3
        ' lies left of handle 1 and each handle stays on the edge being dragged.
        Dim r As Rectangle = oRectangle
        ' Centres use integer division. For (10,10,100,50), handle 2 is (60,10) and handle 4 is
        ' (110,35).
        Dim xCenter As Integer = r.X + r.Width \ 2
        Dim yCenter As Integer = r.Y + r.Height \ 2
        Dim x As Integer = r.X
        Dim y As Integer = r.Y

        ' Any number outside 1..8 falls through to the raw top-left corner.
        Select Case iHandleNumber
            Case 1
                x = r.X : y = r.Y
            Case 2
                x = xCenter : y = r.Y
            Case 3
                x = r.Right : y = r.Y
            Case 4
                x = r.Right : y = yCenter
            Case 5
                x = r.Right : y = r.Bottom
            Case 6
                x = xCenter : y = r.Bottom
            Case 7
                x = r.X : y = r.Bottom
            Case 8
                x = r.X : y = yCenter
        End Select
        Return New Point(x, y)
    End Function

    ''' <summary>
    ''' Returns the handle number under the point for a selected shape, 0 inside the shape and -1
    ''' outside.
    ''' </summary>
    Public Overrides Function HitTest(ByVal ptPoint As Point) As Integer
        ' Handles count only on a selected shape; otherwise a click near a corner is tested
        ' against the body alone.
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

    Protected Overrides Function PointInObject(ByVal point As Point) As Boolean
        ' Right and Bottom belong to the shape, so the outline itself is hit.
        Dim r As Rectangle = GetNormalizedRectangle(oRectangle)
        Return point.X >= r.Left AndAlso point.X <= r.Right AndAlso point.Y >= r.Top AndAlso point.Y <= r.Bottom
    End Function

    Public Overrides Function GetHandleCursor(ByVal iHandleNumber As Integer) As Cursor
        Select Case iHandleNumber
            ' Opposite handles share a cursor, because they resize along the same axis or
            ' diagonal.
            Case 1, 5
                Return Cursors.SizeNWSE
            Case 2, 6
                Return Cursors.SizeNS
            Case 3, 7
                Return Cursors.SizeNESW
            Case 4, 8
                Return Cursors.SizeWE
            Case Else
                Return Cursors.Default
        End Select
    End Function

    Public Overrides Function IntersectsWith(ByVal oRectangle As Rectangle) As Boolean
        ' Normalized first, since a rectangle with a negative width would not intersect as
        ' expected.
        Return GetNormalizedRectangle(Me.oRectangle).IntersectsWith(oRectangle)
    End Function

    Public Overrides Sub Move(ByVal deltaX As Integer, ByVal deltaY As Integer)
        ' oRectangle is a field, so its X and Y are changed in place; Move shifts the raw
        ' rectangle, sign and all.
        oRectangle.X += deltaX
        oRectangle.Y += deltaY
    End Sub

    Public Overrides Sub MoveTo(ByVal x As Integer, ByVal y As Integer)
        ' Sets the raw X and Y, which equal Left and Top once the rectangle is normalized.
        oRectangle.X = x
        oRectangle.Y = y
    End Sub

    ''' <summary>
    ''' Moves one handle to the point; the opposite sides stay where they are.
    ''' </summary>
    Public Overrides Sub MoveHandleTo(ByVal oPoint As Point, ByVal iHandleNumber As Integer)
        ' Starts from the raw edges, so the edges not named by the handle keep their positions.
        Dim left As Integer = oRectangle.Left
        Dim top As Integer = oRectangle.Top
        Dim right As Integer = oRectangle.Right
        Dim bottom As Integer = oRectangle.Bottom

        Select Case iHandleNumber
            Case 1
                left = oPoint.X : top = oPoint.Y
            Case 2
                top = oPoint.Y
            Case 3
                right = oPoint.X : top = oPoint.Y
            Case 4
                right = oPoint.X
            Case 5
                right = oPoint.X : bottom = oPoint.Y
            Case 6
                bottom = oPoint.Y
            Case 7
                left = oPoint.X : bottom = oPoint.Y
            Case 8
                left = oPoint.X
        End Select

        ' The dragged edge may pass the opposite one. For (10,10,100,50) with handle 5 moved to
        ' (5,30), the result is (10,10,-5,20); Normalize later makes it positive.
        oRectangle = New Rectangle(left, top, right - left, bottom - top)
    End Sub

    ''' <summary>
    ''' Keyboard resize: StartpointLeft moves the left (or top) edge, EndpointRight the right (or
    ''' bottom) edge, by iPixel (negative towards left/up).
    ''' </summary>
    Public Overrides Sub MoveHandleTo(ByVal iPixel As Integer, ByVal oDirection As EnhancedDrawingArea.EnMoveDirection, oPoint As EnhancedDrawingArea.EnPoint)
        ' Works on the normalized bounds. Only Left and Right count as horizontal; any other
        ' direction resizes vertically.
        Dim r As Rectangle = GetNormalizedRectangle(oRectangle)
        Dim bHorizontal As Boolean = (oDirection = EnhancedDrawingArea.EnMoveDirection.Left OrElse oDirection = EnhancedDrawingArea.EnMoveDirection.Right)

        If oPoint = EnhancedDrawingArea.EnPoint.StartpointLeft Then
            If bHorizontal Then
                ' Moving the start edge shifts X and shrinks the width by the same amount, so the
                ' far edge stays put. For (10,10,100,50) and iPixel -2 the result is
                ' (8,10,102,50).
                r = New Rectangle(r.X + iPixel, r.Y, r.Width - iPixel, r.Height)
            Else
                r = New Rectangle(r.X, r.Y + iPixel, r.Width, r.Height - iPixel)
            End If
        Else
            If bHorizontal Then
                ' Only the far edge moves; a large negative iPixel can make the width negative.
                r.Width += iPixel
            Else
                r.Height += iPixel
            End If
        End If
        oRectangle = r
    End Sub

    Public Overrides Sub Normalize()
        oRectangle = GetNormalizedRectangle(oRectangle)
    End Sub

    ''' <summary>
    ''' A rectangle with positive width and height covering the same area (a shape drawn from right
    ''' to left has a negative width until it is normalized).
    ''' </summary>
    Public Shared Function GetNormalizedRectangle(ByVal r As Rectangle) As Rectangle
        ' Takes the smaller of each pair of edges and the absolute size. For (50,10,-30,20): Right
        ' is 20, so the result is (20,10,30,20).
        Dim x As Integer = Math.Min(r.Left, r.Right)
        Dim y As Integer = Math.Min(r.Top, r.Bottom)
        Return New Rectangle(x, y, Math.Abs(r.Width), Math.Abs(r.Height))
    End Function

End Class

End Namespace
