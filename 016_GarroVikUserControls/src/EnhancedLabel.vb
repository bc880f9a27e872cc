' Draws a label entirely by its own painting: a two-color linear gradient background in one of
' eight layouts under a 3D border, and text placed by TextAlign that can be rotated to read upward
' or downward. OnPaintBackground fills the gradient. OnPaint first resizes the control when
' _AutoSize is on, then positions and draws the text. The base AutoSize is forced off so this
' sizing replaces it, and each styling property calls Invalidate so a change repaints.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D

Public Class EnhancedLabel
    Inherits Label

    ''' <summary>
    ''' UserPaint with AllPaintingInWmPaint makes the control draw itself during WM_PAINT, and
    ''' OptimizedDoubleBuffer renders off-screen to reduce flicker.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Private Sub InitializeComponent()
        Me.SuspendLayout()
        ' 
        ' EnhancedLabel
        ' 
        Me.ResumeLayout(False)

    End Sub

    'Gradient color Items

    Enum GradientModeEnum
        ''' <summary>
        ''' Horizontal, Vertical and the two diagonals map straight to LinearGradientMode; the
        ''' Center layouts fade to ColorTwo at the middle and back, and the TwoLines layouts repeat
        ''' the full ramp in each half.
        ''' </summary>
        Horizontal
        Vertical
        HorizontalCenter
        VerticalCenter
        HorizontalTwoLines
        VerticalTwoLines
        ForwardDiagonal
        BackwardDiagonal
    End Enum

    ''' <summary>
    ''' Start color of every gradient; in the Center layouts it is the color at both outer edges.
    ''' </summary>
    Protected colColorOne As Color = Color.White
    <DefaultValue(GetType(Color), "White"), Description("First color - transparent color disables color effect"), Category("UserDefined Settings")> Public Property _GradientColorOne() As Color
        Get
            Return colColorOne
        End Get
        Set(ByVal value As Color)
            colColorOne = value
            Invalidate()
        End Set
    End Property

    Protected colColorTwo As Color = Color.Orange
    <DefaultValue(GetType(Color), "Orange"), Description("Second color - transparent color disables color effect"), Category("UserDefined Settings")> Public Property _GradientColorTwo() As Color
        Get
            Return colColorTwo
        End Get
        Set(ByVal value As Color)
            colColorTwo = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Set by OnPaintBackground from _GradientMode for the four simple layouts just before the
    ''' brush is built.
    ''' </summary>
    Protected lgm As LinearGradientMode = LinearGradientMode.Horizontal

    Protected oGradientMode As GradientModeEnum = GradientModeEnum.HorizontalCenter
    <DefaultValue(GetType(LinearGradientMode), "ForwardDiagonal"), Description("Gradient Mode"), Category("UserDefined Settings")> Public Property _GradientMode() As GradientModeEnum
        Get
            Return oGradientMode
        End Get
        Set(ByVal value As GradientModeEnum)
            oGradientMode = value
            Invalidate()
        End Set
    End Property

    Protected b3dstyle As Border3DStyle = Border3DStyle.Bump
    <DefaultValue(GetType(Border3DStyle), "Bump"), Description("BorderStyle"), Category("UserDefined Settings")> Public Property _BorderStyle3D() As Border3DStyle
        Get
            Return b3dstyle
        End Get
        Set(ByVal value As Border3DStyle)
            b3dstyle = value
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Normal draws horizontally; Left rotates the text to read bottom to top and Right to read top
    ''' to bottom.
    ''' </summary>
    Enum TextDrawModeEnum
        Normal
        Left
        Right
    End Enum

    ''' <summary>
    ''' New on an enum yields its zero value, Normal.
    ''' </summary>
    Protected oTextDrawMode As New TextDrawModeEnum
    <DefaultValue(GetType(TextDrawModeEnum), "Normal"), Description("Text Draw Mode"), Category("UserDefined Settings")> Public Property _TextDrawMode() As TextDrawModeEnum
        Get
            Return oTextDrawMode
        End Get
        Set(ByVal value As TextDrawModeEnum)
            oTextDrawMode = value
            Invalidate()
        End Set
    End Property


    'Autosize Items
    Private bAutoSize As Boolean = False

    ''' <summary>
    ''' Hidden from the designer; the getter returns Nothing, which for a Color is Color.Empty,
    ''' while the setter still passes the value to the base label.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Never)> Public Overrides Property BackColor() As Color
        Get
            Return Nothing
        End Get
        Set(value As Color)
            MyBase.BackColor = value
        End Set
    End Property


    ''' <summary>
    ''' Always reports and forces False so the base Label never sizes itself; sizing goes through
    ''' _AutoSize and setSizeOfAutoSize instead.
    ''' </summary>
    <DefaultValue(GetType(Boolean), "False"), Description("AutoSize overriden to implement EnhancedLabel autosize behaviour - use _AutoSize in UserDefined Settings instead"), Category("Layout")> Public Overrides Property AutoSize() As Boolean
        Get
            Return False
        End Get
        Set(value As Boolean)
            MyBase.AutoSize = False
        End Set
    End Property

    ''' <summary>
    ''' Invalidate triggers a paint, and the paint is where the new size is actually applied.
    ''' </summary>
    <DefaultValue(GetType(Boolean), "False"), Description("AutoSize Mode"), Category("UserDefined Settings")> Public Property _AutoSize() As Boolean
        Get
            Return bAutoSize
        End Get
        Set(value As Boolean)
            bAutoSize = value
            Invalidate()
        End Set
    End Property

    'First method to run
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        'Check AutoSize function
        setSizeOfAutoSize()

        'Draw From here
        Dim g As Graphics = e.Graphics
        Dim bx As Single = Me.Size.Width
        Dim by As Single = Me.Size.Height
        Dim ax, ay As Single
        Dim textpaint As SolidBrush = New SolidBrush(ForeColor)
        Dim backpaint As SolidBrush = New SolidBrush(BackColor)
        Dim sizeof As SizeF = e.Graphics.MeasureString(Text, Font)
        Dim x As Single = 0
        Dim y As Single = 0
        ' h is the extent the text's width is aligned within, and w the extent its height is
        ' aligned within. Normal uses Width and Height, and the rotated modes swap them because
        ' the text then runs along the label's height.
        Dim w As Integer = Me.Size.Height
        Dim h As Integer = Me.Size.Width

        Select Case _TextDrawMode
            Case TextDrawModeEnum.Normal
                w = Me.Size.Height
                h = Me.Size.Width
            Case TextDrawModeEnum.Right, TextDrawModeEnum.Left
                w = Me.Size.Width
                h = Me.Size.Height
        End Select

        ' y is the offset along the reading direction and becomes DrawString's first coordinate.
        ' Example: Normal, width 100, text width 40, MiddleCenter gives y = 30.
        Select Case TextAlign
            Case ContentAlignment.BottomCenter, ContentAlignment.MiddleCenter, ContentAlignment.TopCenter
                y = (h - sizeof.Width) / 2
            Case ContentAlignment.BottomLeft, ContentAlignment.MiddleLeft, ContentAlignment.TopLeft
                y = 0
            Case ContentAlignment.BottomRight, ContentAlignment.MiddleRight, ContentAlignment.TopRight
                y = (h - sizeof.Width)
        End Select

        ' x is the offset across the text and becomes DrawString's second coordinate; with height
        ' 20, text height 12 and MiddleCenter it is 4, so normal text is drawn at (30, 4).
        Select Case TextAlign
            Case ContentAlignment.TopCenter, ContentAlignment.TopLeft, ContentAlignment.TopRight
                x = 0
            Case ContentAlignment.BottomCenter, ContentAlignment.BottomLeft, ContentAlignment.BottomRight
                x = w - sizeof.Height
            Case ContentAlignment.MiddleCenter, ContentAlignment.MiddleLeft, ContentAlignment.MiddleRight
                x = (w - sizeof.Height) / 2
        End Select


        'check TextMode type
        If _TextDrawMode = TextDrawModeEnum.Left Then
            'bottom left
            ax = 0
            ay = by
            ' Moving the origin to the bottom-left corner and rotating 270 degrees points the
            ' drawing x-axis up the label, so y offsets run upward from the bottom and x offsets
            ' run right from the left edge.
            g.TranslateTransform(ax, ay)
            g.RotateTransform(270)
            g.DrawString(Text, Font, textpaint, y, x, StringFormat.GenericDefault)
        ElseIf _TextDrawMode = TextDrawModeEnum.Right Then
            'top right
            ax = bx
            ay = by
            ' The origin moves to the top-right corner and a 90-degree turn points the drawing
            ' x-axis down the label and its y-axis to the left, so x offsets are measured leftward
            ' from the right edge.
            g.TranslateTransform(bx, 0)
            g.RotateTransform(90)
            g.DrawString(Text, Font, textpaint, y, x, StringFormat.GenericDefault)
        Else 'normal mode
            g.DrawString(Text, Font, textpaint, y, x, StringFormat.GenericDefault)
        End If
        textpaint.Dispose()
        backpaint.Dispose()

    End Sub

    Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
        ' Either color set to Transparent hands painting to the base class and returns before the
        ' 3D border is drawn.
        If _GradientColorOne = Color.Transparent Or _GradientColorTwo = Color.Transparent Then
            MyBase.OnPaintBackground(pevent)
            Exit Sub
        End If

        Dim g As Graphics = pevent.Graphics
        Dim rectdrawrectangle As Rectangle = New Rectangle(0, 0, Me.Width, Me.Height)
        Dim rectangleleft As Rectangle = New Rectangle()
        Dim rectangleright As Rectangle = New Rectangle()
        Dim overlap As Rectangle = New Rectangle()

        Select Case _GradientMode
            Case GradientModeEnum.Horizontal, GradientModeEnum.Vertical, GradientModeEnum.BackwardDiagonal, GradientModeEnum.ForwardDiagonal
                Select Case _GradientMode
                    Case GradientModeEnum.BackwardDiagonal
                        lgm = LinearGradientMode.BackwardDiagonal
                    Case GradientModeEnum.ForwardDiagonal
                        lgm = LinearGradientMode.ForwardDiagonal
                    Case GradientModeEnum.Horizontal
                        lgm = LinearGradientMode.Horizontal
                    Case GradientModeEnum.Vertical
                        lgm = LinearGradientMode.Vertical
                End Select
                Using brushFill2 As New LinearGradientBrush(rectdrawrectangle, _GradientColorOne, _GradientColorTwo, lgm)
                    g.FillRectangle(brushFill2, rectdrawrectangle)
                End Using
            Case GradientModeEnum.HorizontalCenter, GradientModeEnum.VerticalCenter
                If _GradientMode = GradientModeEnum.HorizontalCenter Then
                    rectangleleft = rectdrawrectangle
                    ' The left half fades ColorOne to ColorTwo and the right half fades back, so
                    ' ColorTwo sits in the middle. Example: width 101 gives a left half of 50; the
                    ' right half is widened to 51 and starts at x=50, reaching the last column.
                    rectangleleft.Width = rectdrawrectangle.Width \ 2
                    rectangleright = rectangleleft
                    rectangleright.X = rectdrawrectangle.Width \ 2
                    rectangleright.Width = rectdrawrectangle.Width - rectdrawrectangle.Width \ 2
                    ' For width 101 the brush rectangle is x=49 and width 53, while the fill stays
                    ' at x=50 and width 51, so the gradient extends one pixel past the filled area
                    ' on each side.
                    overlap = rectangleright
                    overlap.X -= 1
                    overlap.Width += 2

                    Using brushFill As New LinearGradientBrush(overlap, _GradientColorTwo, _GradientColorOne, LinearGradientMode.Horizontal)
                        g.FillRectangle(brushFill, rectangleright)
                    End Using
                    Using brushFill2 As New LinearGradientBrush(rectangleleft, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Horizontal)
                        g.FillRectangle(brushFill2, rectangleleft)
                    End Using
                    'Vertical
                ElseIf _GradientMode = GradientModeEnum.VerticalCenter Then
                    rectangleleft = rectdrawrectangle
                    rectangleleft.Height = rectdrawrectangle.Height \ 2
                    rectangleright = rectangleleft
                    rectangleright.Y = rectdrawrectangle.Height \ 2
                    rectangleright.Height = rectdrawrectangle.Height - rectdrawrectangle.Height \ 2
                    overlap = rectangleright
                    ' Top half fades ColorOne to ColorTwo and the bottom half fades back; the
                    ' bottom brush starts one pixel above its fill and ends one pixel below it.
                    overlap.Y -= 1
                    overlap.Height += 2
                    ' The two fills do not overlap, so painting the top half first does not affect
                    ' the result.
                    Using brushFill2 As New LinearGradientBrush(rectangleleft, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Vertical)
                        g.FillRectangle(brushFill2, rectangleleft)
                    End Using
                    Using brushFill As New LinearGradientBrush(overlap, _GradientColorTwo, _GradientColorOne, LinearGradientMode.Vertical)
                        g.FillRectangle(brushFill, rectangleright)
                    End Using
                End If
            ' Each half gets its own complete ColorOne to ColorTwo ramp, so at the middle ColorTwo
            ' meets ColorOne at a hard edge. Example: height 21 splits into rows 0 to 9 and rows
            ' 10 to 20.
            Case GradientModeEnum.HorizontalTwoLines, GradientModeEnum.VerticalTwoLines
                If _GradientMode = GradientModeEnum.HorizontalTwoLines Then
                    rectangleleft = rectdrawrectangle
                    rectangleleft.Width = rectdrawrectangle.Width \ 2
                    rectangleright = rectangleleft
                    rectangleright.X = rectdrawrectangle.Width \ 2
                    rectangleright.Width = rectdrawrectangle.Width - rectdrawrectangle.Width \ 2
                    Using brushFill As New LinearGradientBrush(rectangleleft, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Horizontal)
                        g.FillRectangle(brushFill, rectangleleft)
                    End Using
                    Using brushFill As New LinearGradientBrush(rectangleright, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Horizontal)
                        g.FillRectangle(brushFill, rectangleright)
                    End Using
                ElseIf _GradientMode = GradientModeEnum.VerticalTwoLines Then
                    rectangleleft = rectdrawrectangle

                    rectangleleft.Height = rectdrawrectangle.Height \ 2
                    rectangleright = rectangleleft
                    rectangleright.Y = rectdrawrectangle.Height \ 2
                    rectangleright.Height = rectdrawrectangle.Height - rectdrawrectangle.Height \ 2
                    Using brushFill As New LinearGradientBrush(rectangleleft, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Vertical)
                        g.FillRectangle(brushFill, rectangleleft)
                    End Using
                    Using brushFill As New LinearGradientBrush(rectangleright, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Vertical)
                        g.FillRectangle(brushFill, rectangleright)
                    End Using
                End If
        End Select
        ' The 3D border is drawn over every gradient layout, along the outer edge of the control.
        ControlPaint.DrawBorder3D(g, rectdrawrectangle, b3dstyle)
    End Sub

    ''' <summary>
    ''' Resizes the control to fit Text as measured by TextRenderer, swapping the measured width and
    ''' height in the rotated modes. Example: text measuring 60 by 15 makes a Left or Right label 15
    ''' wide and 60 tall. It runs at the start of every paint, so the size follows later Text or
    ''' Font changes once the label repaints; with _AutoSize off the size is left alone.
    ''' </summary>
    Private Sub setSizeOfAutoSize()
        If _AutoSize Then
            Select Case _TextDrawMode
                Case TextDrawModeEnum.Right, TextDrawModeEnum.Left
                    Dim size As SizeF = TextRenderer.MeasureText(Text, Font)
                    Width = size.Height
                    Height = size.Width
                Case Else
                    Dim size As SizeF = TextRenderer.MeasureText(Text, Font)
                    Width = size.Width
                    Height = size.Height
            End Select
        End If
    End Sub
End Class
