Imports System.Drawing.Drawing2D

Namespace EnhancedDrawingArea

''' <summary>
''' Named pens of the drawing area. SetCurrentPen returns a new pen for the type, so each shape owns
''' (and may dispose) the pen it gets.
''' </summary>
Public Class clsDrawingPens

    ''' <summary>
    ''' Each value picks a colour, width and dash style in SetCurrentPen; some values share one
    ''' look, e.g. DrawingToolPen, Pen_Black_Width_1, Std_Solid_1Pt, Generic and UndefinedPen all
    ''' give a solid one-pixel black pen.
    ''' </summary>
    Public Enum PenType
        Generic
        RedDottedPen
        RedDotDashPen
        DotPen
        DashDotDotPen
        UndefinedPen
        Rectangle
        RectangleDotted
        RectangleDottedRed
        SelectingRectangle
        SelectingRectangleGreen
        DrawingToolPen
        DrawingToolSelectedPenDotted
        DrawingToolUnselectedPen
        Pen_Black_Width_1
        Pen_Black_Width_1_3
        Pen_Blue_Width_2
        Std_Solid_1Pt
        ORANGE_1PX
        ORANGE_2PX__DOT
        RED_4PX__DOT_DOT
    End Enum

    ''' <summary>
    ''' Every call constructs a new Pen, so no two callers ever hold the same instance; disposing
    ''' one shape's pen cannot break another shape's drawing, but the caller must dispose what it
    ''' gets because a Pen holds a GDI+ handle.
    ''' </summary>
    Public Shared Function SetCurrentPen(ByVal oPenType As PenType) As Pen
        ' Every branch of the Select, Case Else included, assigns this variable, so the function
        ' never returns Nothing.
        Dim oPen As Pen

        Select Case oPenType
            Case PenType.RedDottedPen
                oPen = New Pen(Color.Red, 1) With {.DashStyle = DashStyle.Dot}
            Case PenType.RedDotDashPen
                oPen = New Pen(Color.Red, 1) With {.DashStyle = DashStyle.DashDot}
            Case PenType.DotPen
                oPen = New Pen(Color.Black, 1) With {.DashStyle = DashStyle.Dot}
            Case PenType.DashDotDotPen
                oPen = New Pen(Color.Black, 1) With {.DashStyle = DashStyle.DashDotDot}
            ' The rectangle pens are two pixels wide, against one pixel for the plain tool pens,
            ' so a frame stands out from the lines drawn inside it.
            Case PenType.Rectangle
                oPen = New Pen(Color.Black, 2)
            Case PenType.RectangleDotted
                oPen = New Pen(Color.Black, 2) With {.DashStyle = DashStyle.Dot}
            Case PenType.RectangleDottedRed
                oPen = New Pen(Color.Red, 2) With {.DashStyle = DashStyle.Dot}
            ' The selecting frames use dashes where the rectangle pens use dots; the blue and
            ' green variants differ only in colour.
            Case PenType.SelectingRectangle
                oPen = New Pen(Color.Blue, 2) With {.DashStyle = DashStyle.Dash}
            Case PenType.SelectingRectangleGreen
                oPen = New Pen(Color.Green, 2) With {.DashStyle = DashStyle.Dash}
            Case PenType.DrawingToolPen
                oPen = New Pen(Color.Black, 1)
            Case PenType.DrawingToolSelectedPenDotted
                oPen = New Pen(Color.Blue, 2) With {.DashStyle = DashStyle.Dot}
            Case PenType.DrawingToolUnselectedPen
                oPen = New Pen(Color.Gray, 1)
            ' Two enum names share one case, so both return the same solid one-pixel black pen.
            Case PenType.Pen_Black_Width_1, PenType.Std_Solid_1Pt
                oPen = New Pen(Color.Black, 1)
            Case PenType.Pen_Black_Width_1_3
                ' A fractional width (1.3) is allowed, since Pen takes a Single width measured in
                ' the Graphics' units.
                oPen = New Pen(Color.Black, 1.3F)
            Case PenType.Pen_Blue_Width_2
                oPen = New Pen(Color.Blue, 2)
            Case PenType.ORANGE_1PX
                oPen = New Pen(Color.Orange, 1)
            Case PenType.ORANGE_2PX__DOT
                oPen = New Pen(Color.Orange, 2) With {.DashStyle = DashStyle.Dot}
            Case PenType.RED_4PX__DOT_DOT
                oPen = New Pen(Color.Red, 4) With {.DashStyle = DashStyle.DashDotDot}
            ' A value outside the listed members, such as an integer cast to PenType, also lands
            ' here.
            Case Else
                ' Generic and UndefinedPen: a plain one pixel black pen.
                oPen = New Pen(Color.Black, 1)
        End Select

        Return oPen
    End Function

End Class

End Namespace
