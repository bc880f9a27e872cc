' Defines an ellipse shape that reuses the rectangle geometry of clsDrawRectangle and draws the
' ellipse bounded by that rectangle, optionally with centered text. Every constructor first stores
' the rectangle and any tag, text or pen, then calls Initialize last, so Color and PenWidth always
' start from the shared last-used values. Clone copies the shape through FillDrawObjectFields, and
' Draw builds a temporary pen on each paint.
#Region " Imports "

Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing


#End Region

Namespace EnhancedDrawingArea

Public Class clsDrawEllipse
    Inherits clsDrawRectangle

#Region " Constructors "

    ''' <summary>
    ''' Chains to the four-integer constructor with a 1x1 rectangle at the origin; Clone relies on
    ''' this and then overwrites the geometry and the shared fields.
    ''' </summary>
    Public Sub New()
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
        ' Text drawing is switched on only for a non-empty string; VB compares Nothing equal to an
        ' empty string, so Nothing also leaves DrawAText False.
        If sDrawAString <> String.Empty Then
            Me.DrawAText = True
            Me.DrawTextString = sDrawAString
        End If
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.Tag = oTag
        Initialize()
    End Sub

    Friend Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal oTag As Object,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.Tag = oTag
        ' Initialize below sets Color and PenWidth but leaves DrawingPen alone, so this pen is the
        ' one Draw clones.
        Me.DrawingPen = clsDrawingPens.SetCurrentPen(oDrawingPenType)
        Initialize()
    End Sub

    Friend Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
                   ByVal sDrawAString As String,
                   ByVal oTag As Object,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        If sDrawAString <> String.Empty Then
            Me.DrawAText = True
            Me.DrawTextString = sDrawAString
        End If
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.Tag = oTag
        Me.DrawingPen = clsDrawingPens.SetCurrentPen(oDrawingPenType)
        Initialize()
    End Sub

    Friend Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.DrawingPen = clsDrawingPens.SetCurrentPen(oDrawingPenType)
        Initialize()
    End Sub

    Friend Sub New(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer,
                   ByVal sDrawAString As String,
                   ByVal oDrawingPenType As clsDrawingPens.PenType)
        If sDrawAString <> String.Empty Then
            Me.DrawAText = True
            Me.DrawTextString = sDrawAString
        End If
        Me.Rectangle = New Rectangle(x, y, width, height)
        Me.DrawingPen = clsDrawingPens.SetCurrentPen(oDrawingPenType)
        Initialize()
    End Sub

#End Region

    Public Overrides Function Clone() As clsDrawObject
        Dim newEllipse As New clsDrawEllipse With {
            .Rectangle = Me.Rectangle
        }

        ' The Selected setter run by FillDrawObjectFields sets DrawingPen to the new object's
        ' SelectedPen or UnSelectedPen, which are unset, so the copy draws with a pen built from
        ' its copied Color and PenWidth; text fields are copied separately below.
        FillDrawObjectFields(newEllipse)
        newEllipse.DrawAText = Me.DrawAText
        newEllipse.DrawTextString = Me.DrawTextString
        newEllipse.DrawTextFont = Me.DrawTextFont

        Return newEllipse
    End Function

    Public Overrides Sub Draw(ByVal g As Graphics)
        Dim drawingOutlinePen As Pen
        Dim rectNormalized As Rectangle

        If Me.DrawingPen Is Nothing Then
            drawingOutlinePen = New Pen(Me.Color, Me.PenWidth)
        Else
            ' The pen is cloned so that disposing it at the end of Draw leaves the object's
            ' DrawingPen usable for later paints.
            drawingOutlinePen = DirectCast(Me.DrawingPen.Clone(), Pen)
        End If
        rectNormalized = clsDrawRectangle.GetNormalizedRectangle(Rectangle)
        g.DrawEllipse(drawingOutlinePen, rectNormalized)

        If Me.DrawAText = True Then
            Dim oBrush As New SolidBrush(Me.Color)
            Dim sf As New StringFormat With {
                .LineAlignment = StringAlignment.Center,
                .Alignment = StringAlignment.Center
            }

            ' Text is anchored at the rectangle's center with both alignments centered; CInt
            ' rounds halves to even, so X=10 and Width=21 give 20.5 and an anchor X of 20.
            g.DrawString(Me.DrawTextString, Me.DrawTextFont, oBrush, CInt(rectNormalized.X + (rectNormalized.Width / 2)), CInt(rectNormalized.Y + (rectNormalized.Height / 2)), sf)
            oBrush.Dispose()
            sf.Dispose()
        End If
        drawingOutlinePen.Dispose()
    End Sub

End Class

End Namespace
