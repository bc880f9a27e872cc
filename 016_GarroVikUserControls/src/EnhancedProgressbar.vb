''' <summary>
''' A user control that paints a row of evenly spaced shapes (boxes, ellipses or images) across its
''' width and marks the shape at _Position as the indicator, with an option to step that indicator
''' on a timer. Each appearance setter stores its value and invalidates the control. The Paint
''' handler then draws into a cached back-buffer bitmap: DrawBackGround lays out the shapes and
''' recounts how many fit, and PositionIndicatorBox or PositionIndicatorElipse draws the marked one.
''' The shared oGraphics field points at the back buffer only during Paint, so the drawing methods
''' work only when called from there. Timer ticks move the position according to the motion style,
''' using the shape count from the last paint, and Resize drops the buffer so it is rebuilt at the
''' new size.
''' </summary>
Public Class EnhancedProgressbar

#Region "members"
    ' member variables
    Private imgDefault As Image
    ''' <summary>
    ''' Indicator image used when the type is GRAPHIC; if it is Nothing, the indicator is drawn as a
    ''' box instead.
    ''' </summary>
    Private imgPoint As Image
    ''' <summary>
    ''' Number of shapes that fit, recounted from zero on every paint; it bounds _Position and the
    ''' auto-progress steps, and stays 0 until the first paint.
    ''' </summary>
    Private intNumPoints As Integer
    ''' <summary>
    ''' Zero-based index of the shape drawn as the indicator, counted from the left.
    ''' </summary>
    Private intPosition As Integer
    Private intOldPosition As Integer
    Private bShowBorder As Boolean = True
    Private bAutoProgress As Boolean = False
    Private intAutoProgressSpeed As Integer = 100
    ''' <summary>
    ''' Set by Resize and cleared on each auto-progress step; while it is set, Paint clears the
    ''' buffer with BackColor before drawing.
    ''' </summary>
    Private bRequireClear As Boolean = False
    ''' <summary>
    ''' Direction of auto-progress; only the RIGHTTOLEFT and BOUNCE styles ever set it to False.
    ''' </summary>
    Private bIncreasing As Boolean = True
    Private colIndicator As Color = Color.Orange
    Private colBackPoint As Color = Color.White
    Private colBorder As Color = Color.White
    ''' <summary>
    ''' The three shape settings default to -1, which means the value is derived from the control
    ''' height; 0 or more overrides it.
    ''' </summary>
    Private intShapeDistance As Integer = -1
    Private intShapeSize As Integer = -1
    Private intShapeLeft As Integer = -1
    ''' <summary>
    ''' Added to every shape's computed top, moving the row up when negative and down when positive.
    ''' </summary>
    Private intAddYPos As Integer = 0

    ' GDI+ objects
    Private oGraphics As Graphics
    ''' <summary>
    ''' Off-screen bitmap sized to ClientSize; Paint creates it when needed and Resize disposes it.
    ''' </summary>
    Private _backBuffer As Bitmap
    Private oProgressType As ProgressTypeEnum = ProgressTypeEnum.BOX
    Private oProgressStyle As ProgressMotionEnum = ProgressMotionEnum.LEFTTORIGHT
    Private oProgressBorderStyle As ProgressBorderStyleEnum = ProgressBorderStyleEnum.SOLIDSAMESIZE
    Protected myDisposed As Boolean
#End Region

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.

        InitializeComponent()

    End Sub

    ' GETS and SETS
    <System.ComponentModel.Browsable(True), _
     System.ComponentModel.Description("Default image"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _DefaultImage() As Image
        Get
            Return imgDefault
        End Get
        Set(ByVal Value As Image)
            imgDefault = Value
            ' Each appearance setter stores its value and invalidates, so the next paint shows the
            ' change.
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), _
       System.ComponentModel.Description("Point image"), _
       System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _PointImage() As Image
        Get
            Return imgPoint
        End Get
        Set(ByVal Value As Image)
            imgPoint = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(ProgressTypeEnum), "BOX"), _
       System.ComponentModel.Description("Determines the type of progress bar"), _
       System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ProgressType() As ProgressTypeEnum
        Get
            Return oProgressType
        End Get
        Set(ByVal Value As ProgressTypeEnum)
            oProgressType = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(ProgressMotionEnum), "LEFTTORIGHT"), _
           System.ComponentModel.Description("Indicates the progress indicator rotation style"), _
           System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ProgressStyle() As ProgressMotionEnum
        Get
            Return oProgressStyle
        End Get
        Set(ByVal Value As ProgressMotionEnum)
            oProgressStyle = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(ProgressBorderStyleEnum), "SOLIDSAMESIZE"), _
           System.ComponentModel.Description("Indicates the style of the indocator box"), _
           System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ProgressBoxStyle() As ProgressBorderStyleEnum
        Get
            Return oProgressBorderStyle
        End Get
        Set(ByVal Value As ProgressBorderStyleEnum)
            oProgressBorderStyle = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(True), _
        System.ComponentModel.Description("Determines if the border is shown"), _
        System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ShowBorder() As Boolean
        Get
            Return bShowBorder
        End Get
        Set(ByVal Value As Boolean)
            bShowBorder = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Count from the most recent paint; it changes only when the control is repainted.
    ''' </summary>
    <System.ComponentModel.Browsable(False), _
     System.ComponentModel.Description("Number of points in the progressbar"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public ReadOnly Property _NumPoints() As Integer
        Get
            Return intNumPoints
        End Get
    End Property

    <System.ComponentModel.DefaultValue(-1), _
        System.ComponentModel.Description("Determines the distance between the shapes"), _
        System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ShapeDistance() As Integer
        Get
            Return intShapeDistance
        End Get
        Set(ByVal Value As Integer)
            intShapeDistance = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(-1), _
     System.ComponentModel.Description("Determines the size of the shapes"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ShapeSize() As Integer
        Get
            Return intShapeSize
        End Get
        Set(ByVal Value As Integer)
            intShapeSize = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(-1), _
      System.ComponentModel.Description("Determines the distance of the first shape from border"), _
      System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _ShapeLeftDistance() As Integer
        Get
            Return intShapeLeft
        End Get
        Set(ByVal Value As Integer)
            intShapeLeft = Value
            Me.Invalidate()
        End Set
    End Property


    <System.ComponentModel.DefaultValue(0), _
       System.ComponentModel.Description("Correction value for the vertical position of shapes"), _
       System.ComponentModel.Category("UserDefined Settings")> _
     Public Property _CorrectionOfYPosition() As Integer
        Get
            Return intAddYPos
        End Get
        Set(ByVal Value As Integer)
            intAddYPos = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Browsable(False), _
   System.ComponentModel.Description("Position, in percent, of the progress indicator"), _
        System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _Position() As Integer
        Get
            Return intPosition
        End Get
        Set(ByVal Value As Integer)
            ' Clamped to 0 through the current shape count. A value equal to the count matches no
            ' shape, so every shape is drawn unmarked; before the first paint the count is 0 and
            ' any value becomes 0.
            If Value < 0 Then
                Value = 0
            ElseIf Value > intNumPoints Then
                Value = intNumPoints
            End If
            intPosition = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(Color), "Orange"), _
       System.ComponentModel.Description("Color of the indicator"), _
       System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _IndicatorColor() As Color
        Get
            Return colIndicator
        End Get
        Set(ByVal Value As Color)
            colIndicator = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(Color), "White"), _
      System.ComponentModel.Description("Color of the indicator"), _
      System.ComponentModel.Category("UserDefined Settings")> _
   Public Property _BackPointColor() As Color
        Get
            Return colBackPoint
        End Get
        Set(ByVal Value As Color)
            colBackPoint = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(GetType(Color), "White"), _
     System.ComponentModel.Description("Color of the border"), _
      System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _BorderColor() As Color
        Get
            Return colBorder
        End Get
        Set(ByVal Value As Color)
            colBorder = Value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.DefaultValue(False), _
     System.ComponentModel.Description("Indicates whether auto-progress is enabled"), _
         System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _AutoProgress() As Boolean
        Get
            Return bAutoProgress
        End Get
        Set(ByVal Value As Boolean)
            ' The stored speed is applied before starting, so the timer runs at the latest
            ' _AutoProgressSpeed.
            TmrAutoProgress.Interval = intAutoProgressSpeed
            If Value = True Then
                TmrAutoProgress.Start()
            Else
                TmrAutoProgress.Stop()
            End If
            bAutoProgress = Value 'Change the internal status
        End Set
    End Property

    <System.ComponentModel.Description("Indicates the speed of the progress indicator"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property _AutoProgressSpeed() As Integer
        Get
            Return intAutoProgressSpeed
        End Get
        Set(ByVal Value As Integer)
            TmrAutoProgress.Interval = Value
            ' Re-applies the running state from the stored flag, so changing the speed neither
            ' starts a stopped timer nor stops a running one.
            TmrAutoProgress.Enabled = bAutoProgress
            intAutoProgressSpeed = Value
        End Set
    End Property

    ' handle events
    Private Sub ProgressBar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' oGraphics starts as the screen surface but is pointed at the back buffer below, so all
        ' shape drawing happens off-screen and is copied in one step.
        oGraphics = e.Graphics

        ' After Resize has disposed the buffer, it is recreated here at the new client size.
        If _backBuffer Is Nothing Then
            ' Create a back buffer if one does not already exist
            _backBuffer = New Bitmap(Me.ClientSize.Width, _
                                    Me.ClientSize.Height)
        End If

        ' Spawn a Graphics object from the back buffer
        Dim gBackBuffer As Graphics = Graphics.FromImage(_backBuffer)
        oGraphics = gBackBuffer

        ' HighSpeed favours speed over antialiasing, so ellipse edges are drawn without smoothing.
        oGraphics.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed

        ' Has ProgressBar been resized since the last clear?
        ' Clear ProgressBar if so
        If bRequireClear Then
            oGraphics.Clear(Me.BackColor)
        End If

        ' Draw the background image
        DrawBackGround()

        ' Cleanup temporary objects
        gBackBuffer.Dispose()

        ' Draw the back buffer on the screen.
        e.Graphics.DrawImageUnscaled(_backBuffer, 0, 0)
    End Sub

    Private Sub DrawBackGround()
        ' Reset so the loop below recounts the shapes that fit at the current size.
        intNumPoints = 0
        ' A control with zero width or height draws nothing and leaves the count at 0, which pins
        ' _Position to 0.
        If Me.Width > 0 And Me.Height > 0 Then
            ' clear bg
            Using oBackBrush As New SolidBrush(Me.BackColor)
                oGraphics.FillRectangle(oBackBrush, _
                                        New Rectangle(0, 0, Me.Width, Me.Height))
            End Using

            ' draw border
            If bShowBorder Then
                Using oBorderPen As New Pen(colBorder)
                    ' The size is reduced by one because DrawRectangle covers one extra pixel on
                    ' the right and bottom; this keeps the outline inside the control.
                    oGraphics.DrawRectangle(oBorderPen, New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))
                End Using
            End If

            ' Calc default rectangle & draw points (will wrap if not...)
            Dim intWidth As Integer = Me.Height * 0.75
            ' intWidth is the spacing unit, by default three quarters of the height; the first
            ' shape starts half a unit from the left unless _ShapeLeftDistance replaces that
            ' offset.
            Dim iBorderOffset As Integer = intWidth / 2
            Dim iPosY As Integer

            If intShapeDistance > -1 Then
                intWidth = intShapeDistance
                iBorderOffset = intWidth / 2
            End If

            If intShapeLeft > -1 Then
                iBorderOffset = intShapeLeft
            End If

            ' Shapes are square by default, one pixel less than the height; _ShapeSize sets width
            ' and height together.
            Dim iShapeWidth As Integer = Me.Height - 1
            Dim iAddWidth As Integer = Me.Height - 1 'correction value for the ellips-size

            If intShapeSize > -1 Then
                iShapeWidth = intShapeSize
                iAddWidth = intShapeSize
            End If

            ' A spacing of 3 or less draws nothing; this includes 0, whose step below would be 0
            ' and would never reach the right edge.
            If (intWidth > 3) Then
                Do
                    ' Centres the shape vertically. Example with height 20, width 100 and
                    ' defaults: spacing 15, first left 8 (7.5 rounded to even), size 19, top 0
                    ' (-0.5 rounded), step 22 (22.5 rounded to even). Shapes start at 8, 30, 52
                    ' and 74; the next at 96 would end at 115, past 100, so 4 shapes fit.
                    iPosY = Me.Height / 2 - iAddWidth / 2 - 1 + intAddYPos
                    Dim oRect As Rectangle = New Rectangle(iBorderOffset, iPosY, iShapeWidth, iAddWidth)
                    ' The loop's only exit: the first shape that would cross the right edge ends
                    ' the row and is not counted.
                    If oRect.Left + oRect.Width > Me.Width Then
                        Exit Do
                    ElseIf intNumPoints = intPosition Then
                        Select Case _ProgressType
                            Case ProgressTypeEnum.BOX, ProgressTypeEnum.BOXOVERCIRCLE, ProgressTypeEnum.GRAPHIC
                                PositionIndicatorBox(oRect)
                            Case ProgressTypeEnum.CIRCLE, ProgressTypeEnum.CIRCLEOVERBOX
                                PositionIndicatorElipse(oRect)
                        End Select
                    Else
                        ' Unmarked shapes are inset 3 pixels on every side, so they look smaller
                        ' than a full-size indicator.
                        Dim oNewRect As New Rectangle(oRect.Left + 3, oRect.Top + 3, oRect.Width - 6, oRect.Height - 6)
                        ' With GRAPHIC and no default image, none of the cases below match and
                        ' unmarked shapes are left blank.
                        If Not IsNothing(imgDefault) AndAlso oProgressType = ProgressTypeEnum.GRAPHIC Then
                            oGraphics.DrawImage(imgDefault, oNewRect)
                        Else
                            Select Case _ProgressType
                                Case ProgressTypeEnum.BOX, ProgressTypeEnum.CIRCLEOVERBOX
                                    Using oPointBrush As New SolidBrush(colBackPoint)
                                        oGraphics.FillRectangle(oPointBrush, oNewRect)
                                    End Using
                                Case ProgressTypeEnum.CIRCLE, ProgressTypeEnum.BOXOVERCIRCLE
                                    Using oPointBrush As New SolidBrush(colBackPoint)
                                        oGraphics.FillEllipse(oPointBrush, oNewRect)
                                    End Using
                            End Select
                        End If

                    End If
                    ' Moves one and a half spacing units to the next shape's left edge.
                    iBorderOffset += CInt(intWidth * 1.5)
                    intNumPoints += 1
                Loop
            End If
        End If
    End Sub

    Private Sub PositionIndicatorBox(ByVal oRect As Rectangle)
        ' draw the percent complete indicator
        If Not IsNothing(imgPoint) AndAlso oProgressType = ProgressTypeEnum.GRAPHIC Then
            ' The indicator image is stretched over the full shape rectangle, without the inset
            ' that unmarked shapes get.
            oGraphics.DrawImage(imgPoint, oRect)
        Else
            Dim oIndicatorBrush As New SolidBrush(colIndicator), oIndicatorPen As New Pen(colIndicator)
            ' SOLIDSAMESIZE fills a 3-pixel inset one pixel wider than an unmarked shape,
            ' BORDERAROUND adds an outline of the full rectangle around that fill, SOLIDBIGGER
            ' fills the whole rectangle, and SOLIDSMALLER fills a 5-pixel inset.
            Select Case oProgressBorderStyle
                Case ProgressBorderStyleEnum.SOLIDSAMESIZE
                    Dim oNewRect As New Rectangle(oRect.Left + 3, oRect.Top + 3, oRect.Width - 5, oRect.Height - 5)
                    oGraphics.FillRectangle(oIndicatorBrush, oNewRect)
                Case ProgressBorderStyleEnum.BORDERAROUND
                    oGraphics.DrawRectangle(oIndicatorPen, oRect)
                    Dim oNewRect As New Rectangle(oRect.Left + 3, oRect.Top + 3, oRect.Width - 5, oRect.Height - 5)
                    oGraphics.FillRectangle(oIndicatorBrush, oNewRect)
                Case ProgressBorderStyleEnum.SOLIDBIGGER
                    oGraphics.FillRectangle(oIndicatorBrush, oRect)
                Case ProgressBorderStyleEnum.SOLIDSMALLER
                    Dim oNewRect As New Rectangle(oRect.Left + 5, oRect.Top + 5, oRect.Width - 9, oRect.Height - 9)
                    oGraphics.FillRectangle(oIndicatorBrush, oNewRect)
            End Select
            oIndicatorBrush.Dispose()
            oIndicatorPen.Dispose()
        End If
    End Sub

    Private Sub PositionIndicatorElipse(ByVal oRect As Rectangle)
        ' draw the percent complete indicator
        If Not IsNothing(imgPoint) AndAlso oProgressType = ProgressTypeEnum.GRAPHIC Then
            oGraphics.DrawImage(imgPoint, oRect)
        Else
            Dim oIndicatorBrush As New SolidBrush(colIndicator), oIndicatorPen As New Pen(colIndicator)
            ' Same border-style choices as PositionIndicatorBox, drawn as ellipses.
            Select Case oProgressBorderStyle
                Case ProgressBorderStyleEnum.SOLIDSAMESIZE
                    Dim oNewRect As New Rectangle(oRect.Left + 3, oRect.Top + 3, oRect.Width - 5, oRect.Height - 5)
                    oGraphics.FillEllipse(oIndicatorBrush, oNewRect)
                Case ProgressBorderStyleEnum.BORDERAROUND
                    oGraphics.DrawEllipse(oIndicatorPen, oRect)
                    ' Unlike the box version, this inner fill matches an unmarked shape's inset
                    ' exactly.
                    Dim oNewRect As New Rectangle(oRect.Left + 3, oRect.Top + 3, oRect.Width - 6, oRect.Height - 6)
                    oGraphics.FillEllipse(oIndicatorBrush, oNewRect)
                Case ProgressBorderStyleEnum.SOLIDBIGGER
                    oGraphics.FillEllipse(oIndicatorBrush, oRect)
                Case ProgressBorderStyleEnum.SOLIDSMALLER
                    Dim oNewRect As New Rectangle(oRect.Left + 5, oRect.Top + 5, oRect.Width - 9, oRect.Height - 9)
                    oGraphics.FillEllipse(oIndicatorBrush, oNewRect)
            End Select
            oIndicatorBrush.Dispose()
            oIndicatorPen.Dispose()
        End If
    End Sub

    Private Sub ProgressBar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' clear the progressBar when the autoprogress
        ' progress indicator label hits the edge
        bRequireClear = True

        ' force a redraw of the control
        Me.Invalidate()

        ' The next Paint rebuilds the buffer at the new ClientSize.
        If Not _backBuffer Is Nothing Then
            _backBuffer.Dispose()
            _backBuffer = Nothing
        End If
    End Sub

    'update control if requested to
    Private Sub tmrAutoProgress_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TmrAutoProgress.Tick
        ' Each timer interval moves the indicator one step.
        doProgressUpdate()
    End Sub

    ''' <summary>
    ''' Steps the indicator once, with bounds taken from the last paint's count. With 4 shapes,
    ''' LEFTTORIGHT runs 0,1,2,3,0 and repeats; BOUNCE climbs to 3, then runs 2,1,0,1,2,3.
    ''' RIGHTTOLEFT, which starts out increasing, first climbs to 3 and then cycles 2,1,0,3.
    ''' </summary>
    Private Sub doProgressUpdate()
        ' used to perform auto-update of the indicator
        ' when auto-progress is enabled

        If _AutoProgress Then
            ' save off position for later
            intOldPosition = intPosition

            ' depending on how we are suppose to progress (left to right, right to left, or both),
            ' update the value of intPosition
            If intPosition >= intNumPoints - 1 Then
                If oProgressStyle = ProgressMotionEnum.LEFTTORIGHT Then
                    intPosition = 0
                Else
                    intPosition = intNumPoints - 2
                    bIncreasing = False
                End If
            ElseIf intPosition <= 0 And bIncreasing = False Then
                ' if right to left or bounce then
                If oProgressStyle = ProgressMotionEnum.RIGHTTOLEFT Then
                    intPosition = intNumPoints - 1
                Else
                    intPosition += 1
                    bIncreasing = True
                End If
            Else
                If bIncreasing = True Then
                    intPosition += 1
                Else
                    intPosition -= 1
                End If
            End If

            ' indicate something has changed
            bRequireClear = False
            Invalidate()
        End If
    End Sub
    ''' <summary>
    ''' Each type picks both shapes: BOXOVERCIRCLE puts a box indicator among ellipse points,
    ''' CIRCLEOVERBOX an ellipse indicator among box points, and GRAPHIC uses the two images.
    ''' </summary>
    Public Enum ProgressTypeEnum
        CIRCLE ' = 0
        BOX ' = 1
        BOXOVERCIRCLE
        CIRCLEOVERBOX
        GRAPHIC
    End Enum
    ''' <summary>
    ''' Auto-progress directions, applied by doProgressUpdate.
    ''' </summary>
    Public Enum ProgressMotionEnum
        LEFTTORIGHT ' = 0
        RIGHTTOLEFT ' = 1
        BOUNCE ' = 2
    End Enum
    ''' <summary>
    ''' Indicator fill styles, used by PositionIndicatorBox and PositionIndicatorElipse.
    ''' </summary>
    Public Enum ProgressBorderStyleEnum
        SOLIDSAMESIZE
        BORDERAROUND
        SOLIDBIGGER
        SOLIDSMALLER
    End Enum
End Class
