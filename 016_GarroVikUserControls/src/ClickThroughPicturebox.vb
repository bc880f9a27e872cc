Imports System.ComponentModel
Imports System.Windows.Forms.Design
Imports System.Runtime.InteropServices

#Region "ClickThroughPicturebox"
Partial Public Class ClickThroughPicturebox
	Inherits System.Windows.Forms.UserControl
	
	#Region "Variables"
	
	Private bDrag As Boolean = False
		
	Private oBackImage As System.Drawing.Image = Nothing
	
	Private oFillColor As System.Drawing.Color = System.Drawing.Color.White
	
	Private oBackColor As System.Drawing.Color = System.Drawing.Color.Transparent
	
	Private oTransparentKey As System.Drawing.Color = System.Drawing.Color.White
	
	Private iOpacity As Integer = 100
	
	Private iLineWidth As Integer = 2
	
	Private iAlpha As Integer
	
	Private bGlassMode As Boolean = True
	
	#End Region
	
	#Region "Shapes"
	Enum EnShapes
		Rectangle
		Ellipse
	End Enum
	
	Private oShape As EnShapes = ClickThroughPicturebox.EnShapes.Rectangle
	#End Region
	
	#Region "DrawString"
	
	Private sDrawStringText As String = ""
	
	Private oFontColor As System.Drawing.Color = System.Drawing.Color.White
	
	Private oDrawStringFont As System.Drawing.Font = New Font( "Tahoma", 36, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, System.Byte))
	
	Private bUseFontSizeCalcMethod As Boolean = True
	
	Private bDrawString As Boolean = False
	
	#Region "DrawString - CalculationParameter"
	Private iDrawStringPaddingX As Integer = 10
	Private iDrawStringPaddingY As Integer = 5
		
	Private iDrawStringMaxFontSize As Integer = 64
	
	Private iDrawStringCalculateFontSizeSteps As Integer = 2
	#End Region
	
	#End Region
	
	#Region "Drawing"
	
	''' <summary>
	''' Gets a value indicating whether clicks pass through this instance.
	''' </summary>
	''' <value><c>true</c> if this instance is click through; otherwise, <c>false</c>.</value>
	<Description("ClickThrough enabled (Use the Enabled property Enabled = ClickThrough / Disabled = Click will be fetched)"), Category("UserDefined Settings")> _
	Public ReadOnly Property ClickThrough() As Boolean
		Get
			Return Not Enabled
		End Get
	End Property
	
	''' <summary>
	''' Gets or sets the shape.
	''' </summary>
	''' <value>The shape.</value>
	<Description("Set the shape form"), Category("UserDefined Settings")> _
	Public Property Shape() As EnShapes
		Get
			Return oShape
		End Get
		Set(ByVal value As EnShapes)
			oShape = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the color of the back.
	''' </summary>
	''' <value>The color of the back.</value>
	<Browsable(False)> _
	Overrides Public Property BackColor() As System.Drawing.Color
		Get
			Return MyBase.BackColor
		End Get
		Set(ByVal value As System.Drawing.Color)
			MyBase.BackColor = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the background image.
	''' </summary>
	''' <value>The background image.</value>
	<Browsable(False)> _
	Public Overrides Property BackgroundImage() As System.Drawing.Image
		Get
			Return MyBase.BackgroundImage
		End Get
		Set(ByVal value As System.Drawing.Image)
			MyBase.BackgroundImage = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the back image.
	''' </summary>
	''' <value>The back image.</value>
	<Description("BackImage of the control"), Category("UserDefined Settings")> _
	Public Property BackImage() As System.Drawing.Image
		Get
			Return oBackImage
		End Get
		Set(ByVal value As System.Drawing.Image)
			oBackImage = value
			Invalidate()
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the transparent key.
	''' </summary>
	''' <value>The transparent key.</value>
	<Description("Transparent color key (Determine the transparent color for the image background)"), Category("UserDefined Settings")> _
	Public Property TransparentKey() As System.Drawing.Color
		Get
			Return oTransparentKey
		End Get
		Set(ByVal value As System.Drawing.Color)
			oTransparentKey = value
			Invalidate()
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the color of the glass.
	''' </summary>
	''' <value>The color of the glass.</value>
	<Description("Glass color (If transparent the background is translucent)"), Category("UserDefined Settings")> _
	Public Property GlassColor() As System.Drawing.Color
		Get
			Return oBackColor
		End Get
		Set(ByVal value As System.Drawing.Color)
			oBackColor = value
			Invalidate()
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets a value indicating whether [glass mode].
	''' </summary>
	''' <value><c>true</c> if [glass mode]; otherwise, <c>false</c>.</value>
	<Description("Glassmode enabled"), Category("UserDefined Settings")> _
	Public Property GlassMode() As Boolean
		Get
			Return bGlassMode
		End Get
		Set(ByVal value As Boolean)
			bGlassMode = value
			Invalidate()
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the color of the fill.
	''' </summary>
	''' <value>The color of the fill.</value>
	<Description("Fill color of the shape (If transparent the inner part of the shape will not be rendered and there is an effect like a holed shape)"), Category("UserDefined Settings")> _
	Public Property FillColor() As System.Drawing.Color
		Get
			Return oFillColor
		End Get
		Set(ByVal value As System.Drawing.Color)
			oFillColor = value
			Invalidate()
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the width of the line.
	''' </summary>
	''' <value>The width of the line.</value>
	<Description("Line width of the shape"), Category("UserDefined Settings")> _
	Public Property LineWidth() As Integer
		Get
			Return iLineWidth
		End Get
		Set(ByVal value As Integer)
			iLineWidth = value
			Invalidate()
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the opacity.
	''' </summary>
	''' <value>The opacity.</value>
	<Description("Opacity for glass, shape, image (0 makes the Control translucent and the value 100 makes the Control fully opaque)"), Category("UserDefined Settings")> _
	Public Property Opacity() As Integer
		Get
			If iOpacity > 100 Then
				iOpacity = 100
			ElseIf iOpacity < 1 Then 
				iOpacity = 0
			End If
			
			Return iOpacity
		End Get
		Set(ByVal value As Integer)
			iOpacity = value
			Invalidate()
		End Set
	End Property
	
	
	#Region "DrawString"
	
	''' <summary>
	''' Gets or sets the draw string text.
	''' </summary>
	''' <value>The draw string text.</value>
	<Description("Text for drawing a centered string"), Category("UserDefined Settings")> _
	Public Property DrawStringText() As String
		Get
			Return sDrawStringText
		End Get
		Set(ByVal value As String)
			sDrawStringText = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the draw string font.
	''' </summary>
	''' <value>The draw string font.</value>
	<Description("Text for drawing a centered string"), Category("UserDefined Settings")> _
	Public Property DrawStringFont() As System.Drawing.Font
		Get
			Return oDrawStringFont
		End Get
		Set(ByVal value As System.Drawing.Font)
			oDrawStringFont = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets a value indicating whether [draw string font size calculation].
	''' </summary>
	''' <value><c>true</c> if [draw string font size calculation]; otherwise, <c>false</c>.</value>
	<Description("Automatically calculate the size of the font for the DrawingString text"), Category("UserDefined Settings")> _
	Public Property DrawStringFontSizeCalculation() As Boolean
		Get
			Return bUseFontSizeCalcMethod
		End Get
		Set(ByVal value As Boolean)
			bUseFontSizeCalcMethod = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets a value indicating whether [draw a text].
	''' </summary>
	''' <value><c>true</c> if [draw a text]; otherwise, <c>false</c>.</value>
	<Description("Draw text"), Category("UserDefined Settings")> _
	Public Property DrawAText() As Boolean
		Get
			Return bDrawString
		End Get
		Set(ByVal value As Boolean)
			bDrawString = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the draw string padding X.
	''' </summary>
	''' <value>The draw string padding X.</value>
	<Description("Left and right padding for the text"), Category("UserDefined Settings")> _
	Public Property DrawStringPaddingX() As Integer
		Get
			Return iDrawStringPaddingX
		End Get
		Set(ByVal value As Integer)
			iDrawStringPaddingX = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the draw string padding Y.
	''' </summary>
	''' <value>The draw string padding Y.</value>
	<Description("Top and bottom padding for the text"), Category("UserDefined Settings")> _
	Public Property DrawStringPaddingY() As Integer
		Get
			Return iDrawStringPaddingY
		End Get
		Set(ByVal value As Integer)
			iDrawStringPaddingY = value
		End Set
	End Property
	
	
	''' <summary>
	''' Gets or sets the draw string max font size.
	''' </summary>
	''' <value>The draw string max font size.</value>
	<Description("Max font size for the font size calculation"), Category("UserDefined Settings")> _
	Public Property DrawStringMaxFontSize() As Integer
		Get
			Return iDrawStringMaxFontSize
		End Get
		Set(ByVal value As Integer)
			iDrawStringMaxFontSize = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the draw string calculate font size steps.
	''' </summary>
	''' <value>The draw string calculate font size steps.</value>
	<Description("Step size of the font size calculation"), Category("UserDefined Settings")> _
	Public Property DrawStringCalculateFontSizeSteps() As Integer
		Get
			Return iDrawStringCalculateFontSizeSteps
		End Get
		Set(ByVal value As Integer)
			iDrawStringCalculateFontSizeSteps = value
		End Set
	End Property
	
	''' <summary>
	''' Gets or sets the color of the font.
	''' </summary>
	''' <value>The color of the font.</value>
	<Description("Font Color"), Category("UserDefined Settings")> _
	Public Property DrawStringFontColor() As System.Drawing.Color
		Get
			Return oFontColor
		End Get
		Set(ByVal value As System.Drawing.Color)
			oFontColor = value
		End Set
	End Property
	
	#Region "Calculation Logic"
	
	''' <summary>
	''' Gets the size of the maximum font.
	''' </summary>
	''' <param name="g">The g.</param>
	''' <param name="s">The s.</param>
	''' <param name="oFont">The o font.</param>
	''' <returns>Font.</returns>
	Private Function GetMaxFontSize(ByVal g As System.Drawing.Graphics, ByVal s As String, ByVal oFont As Font) As Font
		' Tries sizes from DrawStringMaxFontSize downward by the absolute step and keeps the first
		' that fits, e.g. max 64 and step 2 try 64, 62, ... 2. The step must not be 0, since Step
		' 0 never reaches the end value. If no size fits, the passed font is returned unchanged.
		For i As Integer = DrawStringMaxFontSize To 1 Step 0 - System.Math.Abs(DrawStringCalculateFontSizeSteps)
			Dim sizeF As System.Drawing.SizeF = MeasureDisplayString(g, s, FontToSize(oFont, i))
			
			' Zero width, as for empty text, never counts as a fit, so empty text keeps the
			' original font.
			If sizeF.Width > 0 Then
				' Each padding value is subtracted once from the whole client size, not once per
				' side.
				If sizeF.Height <= (Me.ClientRectangle.Height - DrawStringPaddingY) And sizeF.Width <= (Me.ClientRectangle.Width - DrawStringPaddingX) Then
					oFont = FontToSize(oFont, i)
					Exit For
				End If
			End If
		Next
		
		Return oFont
	End Function
	
	''' <summary>
	''' Fonts to size.
	''' </summary>
	''' <param name="OriginalFont">The original font.</param>
	''' <param name="NewSize">The new size.</param>
	''' <returns>Font.</returns>
	Private Function FontToSize(ByVal OriginalFont As Font, ByVal NewSize As Single) As Font
		' Keeps family and style. The unit falls back to the Font constructor default of points.
		Return New Font(OriginalFont.FontFamily, NewSize, OriginalFont.Style)
	End Function
	
	''' <summary>
	''' Measures the display string.
	''' </summary>
	''' <param name="g">The g.</param>
	''' <param name="s">The s.</param>
	''' <param name="f">The f.</param>
	''' <returns>SizeF.</returns>
	Private Shared Function MeasureDisplayString(ByVal g As System.Drawing.Graphics, ByVal s As String, ByVal f As Font) As SizeF
		Dim sf As System.Drawing.StringFormat = New StringFormat
		Dim ranges(0) As System.Drawing.CharacterRange
		ranges(0) = New CharacterRange(0, s.Length)
		
		sf.SetMeasurableCharacterRanges(ranges)
		
		' The 1000 x 1000 layout area bounds the measurement, so text wider than 1000 wraps and
		' reports at most that width.
		Dim rect As New SizeF(1000, 1000)
		
		Dim size As SizeF = g.MeasureString(s, f, rect, sf)
		
		Return size
	End Function
	
	''' <summary>
	''' Measures the display string width.
	''' </summary>
	''' <param name="g">The g.</param>
	''' <param name="s">The s.</param>
	''' <param name="f">The f.</param>
	''' <returns>System.Int32.</returns>
	Private Shared Function MeasureDisplayStringWidth(ByVal g As System.Drawing.Graphics, ByVal s As String, ByVal f As Font) As Integer
		Dim sf As System.Drawing.StringFormat = New StringFormat
		Dim rect As New RectangleF(0, 0, 1000, 1000)
		Dim ranges(0) As System.Drawing.CharacterRange
		Dim regions(0) As System.Drawing.Region

		ranges(0) = New CharacterRange(0, s.Length)

		sf.SetMeasurableCharacterRanges(ranges)

		regions = g.MeasureCharacterRanges(s, f, rect, sf)
		rect = regions(0).GetBounds(g)

		' Uses Right rather than Width, so any leading offset of the range is counted. The extra 1
		' adds a pixel of margin.
		Return rect.Right + 1.0F
	End Function
	
	#End Region
	
	#End Region
	
	#End Region
	
	Public Sub New()
		' Dieser Aufruf ist für den Designer erforderlich.
		InitializeComponent()
		' With UserPaint and AllPaintingInWmPaint, all drawing goes through OnPaintBackground and
		' OnPaint. OptimizedDoubleBuffer composes into an off-screen buffer before showing it.
		SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
		
		' ClickThrough is the inverse of Enabled, so new instances start with ClickThrough True.
		Me.Enabled = False
	End Sub
	
	Private Sub ClickThroughPicturebox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not Parent Is Nothing Then
			If Not bDrag Then
				Me.BackColor = Color.Transparent
	
				' Higher child indexes lie further back in z-order, so this walks only the
				' siblings beneath this control. Only siblings that are visible and overlapping at
				' load time are subscribed.
				For i As Integer = Parent.Controls.Count - 1 To (Parent.Controls.GetChildIndex(Me) + 1) Step -1
					Dim c As System.Windows.Forms.Control = Parent.Controls(i)
	
					If c.Bounds.IntersectsWith(Me.Bounds) Then
						If c.Visible Then
							' Invalidated on a sibling beneath repaints this control, so its copy
							' of that sibling stays current.
							AddHandler c.Invalidated, AddressOf RefreshMe
						End If
					End If
				Next
			End If
		End If
	End Sub
	
	Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
		MyBase.OnPaintBackground(e)
		Dim g As System.Drawing.Graphics = e.Graphics
	
		If Not Parent Is Nothing AndAlso Not bDrag Then
			Me.BackColor = Color.Transparent
	
			' Same walk as at load. Each sibling beneath is rendered into a bitmap and drawn at
			' its offset from this control. For example, a sibling at (50,40) under this control
			' at (30,30) lands at (20,10).
			For i As Integer = Parent.Controls.Count - 1 To (Parent.Controls.GetChildIndex(Me) + 1) Step -1
				Dim c As System.Windows.Forms.Control = Parent.Controls(i)
	
				If c.Bounds.IntersectsWith(Me.Bounds) Then
					If c.Visible Then
						' Passing g gives the bitmap the same resolution as the target surface.
						Dim b As System.Drawing.Bitmap = New System.Drawing.Bitmap(c.Width, c.Height, g)
						c.DrawToBitmap(b, c.ClientRectangle)
						
						g.TranslateTransform(c.Left - Me.Left, c.Top - Me.Top)
						g.DrawImageUnscaled(b, Point.Empty)
						' Undoes the translation, so the next sibling and the later image start
						' from the untranslated origin.
						g.TranslateTransform(Me.Left - c.Left, Me.Top - c.Top)
						
						b.Dispose()
					End If
				End If
			Next
		Else
			' Used while the designer drags the control, and whenever there is no parent. It shows
			' a flat glass fill instead of copied siblings. Opacity 40 gives alpha 40 * 255 / 100
			' = 102.
			If Not Parent Is Nothing Then
				g.Clear(Me.Parent.BackColor)
			End If
			g.FillRectangle(New System.Drawing.SolidBrush(System.Drawing.Color.FromArgb(CInt(iOpacity * 255 / 100), GlassColor)), Me.ClientRectangle)
		End If
		
		If Not BackImage Is Nothing Then
			' BackImage is drawn only in GlassMode. Pixels of TransparentKey become fully
			' transparent, then the color matrix scales every alpha by Opacity / 100. For example,
			' at 40 an opaque pixel is drawn at alpha 102. The image is stretched to the client
			' rectangle.
			If GlassMode Then
				Dim b As System.Drawing.Bitmap = New System.Drawing.Bitmap(BackImage)

				b.MakeTransparent(TransparentKey)
				
				Dim m As Single = iOpacity / 100.0F
				
				Dim oColorMatrix As System.Drawing.Imaging.ColorMatrix = New System.Drawing.Imaging.ColorMatrix(New Single()(){New Single() {1, 0, 0, 0, 0}, New Single() {0, 1, 0, 0, 0}, New Single() {0, 0, 1, 0, 0}, New Single() {0, 0, 0, m, 0}, New Single() {0, 0, 0, 0, 1}})
				Dim oImageAttributes As System.Drawing.Imaging.ImageAttributes = New System.Drawing.Imaging.ImageAttributes()
				
				oImageAttributes.SetColorMatrix(oColorMatrix, System.Drawing.Imaging.ColorMatrixFlag.Default, System.Drawing.Imaging.ColorAdjustType.Bitmap)
				
				g.DrawImage(b, Me.ClientRectangle, 0, 0, b.Width, b.Height, GraphicsUnit.Pixel, oImageAttributes)
			End If
		End If
	End Sub
	
	
	Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
		MyBase.OnPaint(e)
		Dim g As Graphics = e.Graphics
		g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
		g.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality
		g.CompositingQuality = Drawing2D.CompositingQuality.GammaCorrected
		
		Dim r As RectangleF = ClientRectangle
		Dim roundRect As Rectangle = Rectangle.Round(r)
		Dim innerR As RectangleF = roundRect
		
		
		' Shared alpha for pen, fill and glass, e.g. Opacity 100 gives 255 and Opacity 0 gives 0.
		iAlpha = CInt(iOpacity * 255 / 100)
		
		Dim lineW As Single = LineWidth
		
		Dim drawPen As Pen = New Pen(Color.FromArgb(iAlpha, Me.ForeColor), lineW)
		drawPen.Alignment = Drawing2D.PenAlignment.Center
		Dim fillBrush As System.Drawing.Brush = New SolidBrush(Color.FromArgb(iAlpha, FillColor))
		Dim paintGlass As System.Drawing.Brush = New SolidBrush(Color.FromArgb(iAlpha, GlassColor))
		Dim pathR As Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
		Dim pathRect As Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
		Dim pathInner As Drawing2D.GraphicsPath = New System.Drawing.Drawing2D.GraphicsPath()
		
		
		Select Case Shape
			Case ClickThroughPicturebox.EnShapes.Rectangle
				pathRect.AddRectangle(r)
			Case ClickThroughPicturebox.EnShapes.Ellipse
				pathRect.AddEllipse(r)
		End Select
		
		Dim clipRegion As System.Drawing.Region = New Region(pathRect)
		Dim innerRect As System.Drawing.RectangleF = r
		
		' The inner shape is inset by the line width plus 2 on every side. A 100 x 60 area with
		' LineWidth 2 gives 92 x 52 at (4,4).
		innerRect.Inflate(-lineW, -lineW)
		innerRect.Inflate(-2, -2)
		
		Select Case Shape
			Case ClickThroughPicturebox.EnShapes.Rectangle
				pathInner.AddRectangle(innerRect)
			Case ClickThroughPicturebox.EnShapes.Ellipse
				pathInner.AddEllipse(innerRect)
		End Select
		
		Dim innerRegion As System.Drawing.Region = New Region(pathInner)
		
		If GlassMode Then
			' A new Region is unbounded, so in GlassMode the whole client area stays part of the
			' control and the glass color covers it.
			Me.Region = New System.Drawing.Region
			
			If Not GlassColor = Color.Transparent Then
				If Not Opacity = 0 Then
					g.FillRegion(paintGlass, Me.Region)
				End If
			End If
		Else
			' Outside GlassMode, the control's window region is cut to the shape. With a
			' transparent fill or Opacity 0, the inner shape is removed too, which leaves a ring.
			' Areas cut away belong to the controls beneath.
			If FillColor = Color.Transparent OrElse Opacity = 0 Then
				clipRegion.Exclude(innerRegion)
			End If
			
			' A copy, because clipRegion is disposed at the end of this paint.
			Me.Region = clipRegion.Clone()
		End If
		
		' The fill path is inset by 1 pixel from the client edge.
		r.Inflate(-1, -1)
		
		Select Case Shape
			Case ClickThroughPicturebox.EnShapes.Rectangle
				pathR.AddRectangle(r)
			Case ClickThroughPicturebox.EnShapes.Ellipse
				pathR.AddEllipse(r)
		End Select
		
		If Not FillColor = Color.Transparent Then
			If Not Opacity = 0 Then
				g.FillPath(fillBrush, pathR)
			End If
		End If
		
		' The ellipse outline is inset by half the pen width because the pen is centered on the
		' path. LineWidth 4 moves it 2 more pixels inward.
		r.Inflate(-lineW / 2.0F, -lineW / 2.0F)
		
		' The outline uses ForeColor and is skipped when ForeColor is transparent or Opacity is 0.
		If Not Me.ForeColor = Color.Transparent Then
			If Not Opacity = 0 Then
				Select Case Shape
					Case ClickThroughPicturebox.EnShapes.Rectangle
						g.DrawRectangle(drawPen, roundRect)
					Case ClickThroughPicturebox.EnShapes.Ellipse
						g.DrawEllipse(drawPen, r)
				End Select
			End If
		End If
		
		If DrawAText Then
			' Text uses DrawStringFontColor as is; Opacity does not apply to it.
			Dim stField As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(DrawStringFontColor)
			Dim oSf As System.Drawing.StringFormat = New StringFormat()
			oSf.LineAlignment = StringAlignment.Center
			oSf.Alignment = StringAlignment.Center
			
			Dim s As String = DrawStringText
			
			' Centered on the middle of the client area with the size chosen by GetMaxFontSize.
			g.DrawString(s, GetMaxFontSize(g, s, DrawStringFont), stField, CInt(Me.ClientRectangle.X + (Me.ClientRectangle.Width / 2)), CInt(Me.ClientRectangle.Y + (Me.ClientRectangle.Height / 2)), oSf)
		End If
		
		fillBrush.Dispose()
		paintGlass.Dispose()
		drawPen.Dispose()
		pathRect.Dispose()
		pathInner.Dispose()
		pathR.Dispose()
		
		
		innerRegion.Dispose()
		clipRegion.Dispose()
	End Sub
	
	
	''' <summary>
	''' Invalidates a parent area twice the control's size, with children, so pixels around the new
	''' position are repainted. Bounds 100 x 60 at (50,50) become 200 x 120 at (0,20).
	''' </summary>
	Protected Overrides Sub OnMove(ByVal e As EventArgs)
		MyBase.OnMove(e)
		Dim rc As Rectangle = Me.Bounds
		
		rc.Inflate(rc.Width / 2, rc.Height / 2)
		Invalidate()
		If Not Parent Is Nothing Then
			Parent.Invalidate(rc, True)
		End If
	End Sub 'OnMove
	
	''' <summary>
	''' Same enlarged parent invalidation as OnMove, applied after a size change.
	''' </summary>
	Protected Overrides Sub OnResize(ByVal e As EventArgs)
		MyBase.OnResize(e)
		Dim rc As Rectangle = Me.Bounds
		
		rc.Inflate(rc.Width / 2, rc.Height / 2)
		Invalidate()
		If Not Parent Is Nothing Then
			Parent.Invalidate(rc, True)
		End If
	End Sub 'OnResize
	
	Private WithEvents C1 As New Control
	
	Private Sub ClickThroughPicturebox_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseClick
		If Not Parent Is Nothing Then
			If Not bDrag Then
				Dim index As Integer = Parent.Controls.GetChildIndex(Me)
	
				For i As Integer = Parent.Controls.Count - 1 To index + 1 Step -1
					Dim oControl As System.Windows.Forms.Control = Parent.Controls(i)
					Dim oRect As New System.Drawing.Rectangle(e.X, e.Y, 1, 1)
	
					If oControl.Bounds.IntersectsWith(oRect) Then
						If oControl.Visible Then
						End If
					End If
				Next
			End If
		End If
	End Sub
	
	''' <summary>
	''' Matches the InvalidateEventHandler signature used by the handlers added at load.
	''' </summary>
	Private Sub RefreshMe(ByVal sender As Object, ByVal e As System.Windows.Forms.InvalidateEventArgs)
		Invalidate()
	End Sub
	
	Private Sub RefreshMe()
		Invalidate()
	End Sub
	
	Private Sub ClickThroughPicturebox_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
		Invalidate()
	End Sub
	
	Private Sub ClickThroughPicturebox_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
		Invalidate()
	End Sub
	
	Private Sub ClickThroughPicturebox_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
		Invalidate()
	End Sub
	
	#Region "Functions"
	
	''' <summary>
	''' Transparents the image.
	''' </summary>
	''' <param name="oSourceBmp">The o source BMP.</param>
	''' <param name="btTransparency">The bt transparency.</param>
	''' <returns>Bitmap.</returns>
	Private Function TransparentImage(ByVal oSourceBmp As Bitmap, ByVal btTransparency As Byte) As Bitmap
		' Constant: Alpha is the 4. value
		Const ALPHA As Integer = 3
		' Get dimensions of bitmap
		Dim oBmpBounds As New Rectangle(0, 0, oSourceBmp.Width, oSourceBmp.Height)
		' Make a new 32bpp bitmap, based on the passed bitmap
		Dim oTmpBmp As New Bitmap(oBmpBounds.Width, oBmpBounds.Height, Imaging.PixelFormat.Format32bppArgb)
		' Get a graphics object based on the newly created bmp
		Dim g As Graphics = Graphics.FromImage(oTmpBmp)
		' The old version of the method use Draw Image to overlay the passed bitmap,
		' rather than use a GDI command
		g.DrawImageUnscaled(oSourceBmp, 0, 0)
		' Lock the bmp bits in memory
		Dim oTmpBmpData As System.Drawing.Imaging.BitmapData = oTmpBmp.LockBits(oBmpBounds, Imaging.ImageLockMode.ReadOnly, oTmpBmp.PixelFormat)
		
		' Bitmap(width, height) defaults to Format32bppArgb, the same layout as the source copy.
		Dim oDestBmp As Bitmap = New Bitmap(oBmpBounds.Width, oBmpBounds.Height)
		Dim oDestBmpData As System.Drawing.Imaging.BitmapData = oDestBmp.LockBits(oBmpBounds, Imaging.ImageLockMode.WriteOnly, oDestBmp.PixelFormat)
		' A 32bpp row is width * 4 bytes with no padding, so one array holds all rows.
		Dim btPixels(oBmpBounds.Width * 4 * oBmpBounds.Height - 1) As Byte
		
		' Copy the pixels into the array
		Marshal.Copy(oTmpBmpData.Scan0, btPixels, 0, btPixels.Length)
		' Set the alpha value of every pixel
		For i As Integer = 0 To btPixels.Length - 1 Step 4
			' Byte 3 of each 4-byte pixel is alpha, since ARGB is stored as B, G, R, A in memory.
			btPixels(i + ALPHA) = btTransparency
		Next
		
		' Copy the edited image back to the Destination bitmap
		Marshal.Copy(btPixels, 0, oDestBmpData.Scan0, btPixels.Length)
		
		oTmpBmp.UnlockBits(oTmpBmpData)
		oDestBmp.UnlockBits(oDestBmpData)
		oTmpBmp.Dispose()
		g.Dispose()
		
		Return oDestBmp
	End Function
	
	#End Region
	
	''' <summary>
	''' Sets bDrag while the designer drags the control, so painting uses the flat glass fill
	''' instead of copying siblings. Leaving with the mouse clears the flag.
	''' </summary>
	Friend Class TransparentControlDesigner
		Inherits ControlDesigner
		Dim oControl As ClickThroughPicturebox
		
		Protected Overrides Sub OnMouseDragBegin(ByVal x As Integer, ByVal y As Integer)
			MyBase.OnMouseDragBegin(x, y)
			oControl = CType(Me.Control, ClickThroughPicturebox)
			oControl.bDrag = True
		End Sub
		
		Protected Overrides Sub OnMouseLeave()
			MyBase.OnMouseLeave()
			oControl = CType(Me.Control, ClickThroughPicturebox)
			oControl.bDrag = False
		End Sub
	End Class
	
End Class
#End Region
