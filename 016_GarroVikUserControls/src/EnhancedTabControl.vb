''' <summary>
''' Draws a TabControl's tabs itself, with separate colours and a separate font for the selected tab
''' and an optional border. Both OnPaint and the DrawItem handler follow the same order: DrawTab for
''' each tab, then DrawBackground fills everything outside the tab rectangles, then DrawBorder. The
''' Layout handler splits the width among fixed-size tabs. The ControlAdded and ControlRemoved
''' handlers set bPerformTabLayout to ask for that split again. UpdateTextSize pads the selected
''' tab's text with trailing spaces so its tab is wide enough for the selected font. It runs on
''' Invalidated and Selecting, and sets bPreventGUIUpdate while it changes texts.
''' </summary>
Public Class EnhancedTabControl
    Inherits TabControl

#Region "dispose and destroy sub for GC Workaround"

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' OwnerDrawFixed makes the control raise DrawItem for each tab, which the
        ' TabControl_DrawItem handler below paints.
        Me.DrawMode = TabDrawMode.OwnerDrawFixed


        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
        ' UserPaint at run time sends painting through the OnPaint override, which draws every
        ' tab, the background and the border in one pass.
        If DesignMode Then
            SetStyle(ControlStyles.UserPaint, False)
        Else
            SetStyle(ControlStyles.UserPaint, True)
        End If
        ' AllPaintingInWmPaint together with double buffering draws each frame off screen in one
        ' step, so the tabs and the background do not flicker while being repainted.
        SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)

    End Sub

    ''' <summary>
    ''' Suppresses finalization first, because Dispose(True) releases everything the finalizer would
    ''' otherwise release later.
    ''' </summary>
    Public Overloads Sub Dispose()
        ' Tell .net to call Dispose(true) directly,
        ' rather then through the garbage collector
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Calls Dispose(False) from the finalizer, and the Finally block makes sure the base finalizer
    ''' runs even if that call throws.
    ''' </summary>
    Protected Overrides Sub Finalize()
        ' Tell .net to keep the call to the dispose method buffered
        ' And call dispose(false) from the garbage collector.
        Try
            Dispose(False)
        Finally
            MyBase.Finalize()
        End Try
    End Sub

#End Region

#Region "properties"

    ''' <summary>
    ''' These initial values match the DefaultValue attributes of the colour properties, so the
    ''' designer serializes only colours that differ from them.
    ''' </summary>
    Dim colSelectedTabTextColor As Color = Color.Blue
    Dim colSelectedTabColor As Color = Color.LightBlue
    Dim colNotSelectedTabTextColor As Color = Color.Black
    Dim colNotSelectedTabColor As Color = Color.WhiteSmoke
    Dim colNonTabAreaColor As Color = Color.WhiteSmoke

    ''' <summary>
    ''' True means the next Layout should resize the fixed-size tabs and re-pad the tab texts. Only
    ''' a successful fixed-size resize clears it.
    ''' </summary>
    Dim bPerformTabLayout As Boolean = True

    ''' <summary>
    ''' Nothing until a selected font is set, so the control's current Font is used.
    ''' </summary>
    Dim oFontSelected As Font = Nothing

    ''' <summary>
    ''' Setting Nothing stores the control's current Font rather than Nothing. After that,
    ''' UpdateTextSize finds Font.Equals(oFontSelected) true and skips padding.
    ''' </summary>
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.DefaultValue(GetType(Font), Nothing),
    System.ComponentModel.Description("Font of selected tab.")>
    Public Property _SelectedFont As Font
        Get
            Return If(oFontSelected, Font)
        End Get
        Set(value As Font)
            If value Is Nothing Then
                oFontSelected = Font
            Else
                oFontSelected = value
            End If

            Invalidate()
        End Set
    End Property

    Dim bDrawBorder As Boolean = False
    ''' <summary>
    ''' DrawBorder always outlines the tab strip when borders are on. FULL also outlines the whole
    ''' control, DEFAULT also outlines the page area next to the strip, and TAB draws only the strip
    ''' outline.
    ''' </summary>
    Enum EBorderType
        [DEFAULT]

        FULL
        TAB
    End Enum

    Dim oDrawBorderType As EBorderType = EBorderType.DEFAULT
    Dim colDrawBorderColor As Color = Color.Gray

    Dim bDisposed As Boolean = False
    ''' <summary>
    ''' When True, UpdateTextSize measures the padding in the selected font. The width target is
    ''' also measured in that font, so one space is added whenever a space adds width. When False,
    ''' padding is measured in the normal font.
    ''' </summary>
    Public Property _ImproveTabSize As Boolean = True

    ''' <summary>
    ''' Set while UpdateTextSize rewrites tab texts, so that DrawItem events raised by those changes
    ''' return without drawing.
    ''' </summary>
    Private bPreventGUIUpdate As Boolean = False


    <System.ComponentModel.Category("UserDefined Settings"),
    System.ComponentModel.DefaultValue(GetType(Boolean), "False"),
    System.ComponentModel.Description("Draws border around the control and tabs.")>
    Public Property _DrawBorder As Boolean
        Get
            Return bDrawBorder
        End Get
        Set(value As Boolean)
            bDrawBorder = value
            Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category("UserDefined Settings"),
    System.ComponentModel.DefaultValue(GetType(EBorderType), "DEFAULT"),
    System.ComponentModel.Description("Border type for control and tabs.")>
    Public Property _DrawBorderType As EBorderType
        Get
            Return oDrawBorderType
        End Get
        Set(value As EBorderType)
            oDrawBorderType = value

            ' The border type has no visible effect while borders are off, so a repaint is only
            ' requested when they are on.
            If _DrawBorder Then Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category("UserDefined Settings"),
    System.ComponentModel.DefaultValue(GetType(Color), "Gray"),
    System.ComponentModel.Description("Border Color.")>
    Public Property _DrawBorderColor As Color
        Get
            Return colDrawBorderColor
        End Get
        Set(value As Color)
            colDrawBorderColor = value
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("UserDefined Settings"),
     System.ComponentModel.DefaultValue(GetType(Color), "LightBlue"),
     System.ComponentModel.Description("Color of selected tab.")>
    Public Property _SelectedTabColor As Color
        Get
            Return colSelectedTabColor
        End Get
        Set(value As Color)
            colSelectedTabColor = value
            Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category("UserDefined Settings"),
     System.ComponentModel.DefaultValue(GetType(Color), "Blue"),
      System.ComponentModel.Description("Text color of selected tab.")>
    Public Property _SelectedTabTextColor As Color
        Get
            Return colSelectedTabTextColor
        End Get
        Set(value As Color)
            colSelectedTabTextColor = value
            Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category("UserDefined Settings"),
    System.ComponentModel.DefaultValue(GetType(Color), "WhiteSmoke"),
    System.ComponentModel.Description("Color of non-selected tabs.")>
    Public Property _NotSelectedTabColor As Color
        Get
            Return colNotSelectedTabColor
        End Get
        Set(value As Color)
            colNotSelectedTabColor = value
            Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category("UserDefined Settings"),
    System.ComponentModel.DefaultValue(GetType(Color), "Black"),
    System.ComponentModel.Description("Text color of non-selected tabs.")>
    Public Property _NotSelectedTabTextColor As Color
        Get
            Return colNotSelectedTabTextColor
        End Get
        Set(value As Color)
            colNotSelectedTabTextColor = value
            Invalidate()
        End Set
    End Property


    <System.ComponentModel.Category("UserDefined Settings"),
    System.ComponentModel.DefaultValue(GetType(Color), "WhiteSmoke"),
    System.ComponentModel.Description("Color of non-tab area.")>
    Public Property _NonTabAreaColor As Color
        Get
            Return colNonTabAreaColor
        End Get
        Set(value As Color)
            colNonTabAreaColor = value
            Invalidate()
        End Set
    End Property


#End Region


#Region "tab drawing methods"

    ''' <summary>
    ''' Only forwards to the base, which raises ControlAdded and so reaches the handler that sets
    ''' bPerformTabLayout.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
        MyBase.OnControlAdded(e)

    End Sub

    ''' <summary>
    ''' Repaints this control without invalidating its child tab pages.
    ''' </summary>
    Private Sub InvalidateMe(sender As Object, e As EventArgs)
        Invalidate(False)
    End Sub

    Private Sub EnhancedTabControl_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        ' Runs once per page add or remove, and on each resize. For example, Width 500 with 3
        ' pages gives CInt(500 / 3 - 2) = 165. With no pages the result is Infinity, so CInt
        ' throws, the flag stays True, and the next layout tries again.
        If (bPerformTabLayout = True OrElse e.AffectedProperty = "Bounds") AndAlso SizeMode = TabSizeMode.Fixed Then

            Try
                ItemSize = New Size(CInt(Width / Controls.Count - 2), ItemSize.Height)

                bPerformTabLayout = False
            Catch
            End Try
        End If

        ' The flag is cleared only by the fixed-size branch above. In Normal or FillToRight size
        ' mode it stays True, so every layout pads the tab texts again.
        If bPerformTabLayout = True Then
            UpdateTextSize()
        End If
    End Sub

    ''' <summary>
    ''' Adding or removing a page changes how many tabs share the width, so the next Layout must
    ''' recompute ItemSize.
    ''' </summary>
    Private Sub EnhancedTabControl_ControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        bPerformTabLayout = True
    End Sub
    Private Sub EnhancedTabControl_ControlRemoved(sender As Object, e As ControlEventArgs) Handles Me.ControlRemoved
        bPerformTabLayout = True
    End Sub

    ''' <summary>
    ''' Fills every part of the control except the tab rectangles with the non-tab area colour.
    ''' </summary>
    Private Sub DrawBackground(g As Graphics)

        'build the new region for clipping background
        Dim rect As Rectangle = Bounds
        ' Shifts the region one pixel right and makes it two pixels taller than the control. For a
        ' 300×200 control, rect becomes (1, 0, 299, 202).
        Dim Width As Integer = 1 'clipwidth
        rect.X = 0 + Width
        rect.Y = 0
        rect.Width -= Width
        rect.Height += 2
        Dim reg As New Region(rect)

        ' Xor with each tab rectangle cuts that tab out of the region, so the fill does not cover
        ' tabs that DrawTab has already painted. Any part of a tab lying outside rect would be
        ' added to the region instead.
        For Each tp As TabPage In TabPages
            Dim tr As Rectangle = GetTabRect(TabPages.IndexOf(tp))
            reg.Xor(tr)
        Next
        Dim brush As New SolidBrush(_NonTabAreaColor)
        g.FillRegion(brush, reg)
        brush.Dispose()
        reg.Dispose()
    End Sub

    ''' <summary>
    ''' intTabsWidth and intTabHeight are the size of the whole tab strip worked out by the caller.
    ''' With three top tabs of 80×22 at (2,2), the strip outline is (2, 2, 240, 21).
    ''' </summary>
    Private Sub DrawBorder(g As Graphics, intTabsWidth As Integer, intTabHeight As Integer)
        If _DrawBorder Then
            Dim pen As New Pen(colDrawBorderColor, 1)

            ' GetTabRect(0) requires at least one page. OnPaint only calls this when pages exist,
            ' and DrawItem only fires for an existing tab.
            g.DrawRectangle(pen, New Rectangle(GetTabRect(0).X, GetTabRect(0).Y, intTabsWidth, intTabHeight - 1))

            If _DrawBorderType = EnhancedTabControl.EBorderType.FULL Then
                g.DrawRectangle(pen, New Rectangle(2, 2, Bounds.Width - 5, Bounds.Height - 5))
            ElseIf _DrawBorderType = EnhancedTabControl.EBorderType.DEFAULT Then
                ' Starts from a rectangle inset by 2 pixels. Each case then removes the strip's
                ' side: for Top with a 300×200 control and a 22-pixel tab at Y 2, y becomes 24 and
                ' height becomes 195 − 20 = 175, ending at 199.
                Dim x As Integer = 2
                Dim y As Integer = 2
                Dim width As Integer = Bounds.Width - 5
                Dim height As Integer = Bounds.Height - 5

                Select Case Alignment
                    Case TabAlignment.Top
                        y = GetTabRect(0).Y + GetTabRect(0).Height
                        height -= (GetTabRect(0).Height - 2)
                    Case TabAlignment.Bottom
                        height -= GetTabRect(0).Height
                    Case TabAlignment.Left
                        x = GetTabRect(0).X + GetTabRect(0).Width
                        width -= GetTabRect(0).Width
                    Case TabAlignment.Right
                        width -= GetTabRect(0).Width
                End Select

                g.DrawRectangle(pen, New Rectangle(x, y, width, height))
            End If

            pen.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Returns early while hidden. The drawing is guarded by TabPages.Count because the strip size
    ''' below reads GetTabRect(0).
    ''' </summary>
    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        If Visible = False Then Return

        Try

            If TabPages.Count > 0 Then


                Dim g = e.Graphics


                Dim icubX As Integer
                Dim icubY As Integer
                Dim icubWidth As Integer
                Dim icubHeight As Integer

                icubX = GetTabRect(0).X
                icubY = GetTabRect(0).Y
                icubWidth = GetTabRect(0).Width
                icubHeight = GetTabRect(0).Height


                'Draw all the tabs
                For t As Integer = 0 To TabPages.Count - 1
                    DrawTab(e.Graphics, TabPages(t), t)
                Next

                'calculate the size of the 
                If Alignment = TabAlignment.Top Or Alignment = TabAlignment.Bottom Then
                    icubWidth = 0
                    For Each tp As TabPage In TabPages
                        icubWidth += GetTabRect(TabPages.IndexOf(tp)).Width
                    Next
                Else
                    icubHeight = 0
                    For Each tp As TabPage In TabPages
                        icubHeight += GetTabRect(TabPages.IndexOf(tp)).Height
                    Next
                End If

                DrawBackground(g)
                DrawBorder(g, icubWidth, icubHeight)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Renders one tab into an off-screen bitmap filled with the tab's background colour. The text
    ''' is centred and trimmed with an ellipsis, and the bitmap is then copied to the tab's
    ''' position.
    ''' </summary>
    Private Sub DrawTab(g As Graphics, tabPage As TabPage, nIndex As Integer)
        If Visible = False Then Return

        Try

            Dim lpTabPage As TabPage = tabPage

            Dim stringF As New StringFormat()
            Dim oFont As Font = Font
            Dim shadowBrush As Brush

            Dim tabTextArea As New RectangleF(tabPage.Bounds.X, tabPage.Bounds.Y + 2, tabPage.Bounds.Width, tabPage.Bounds.Height - 2)

            Dim oTabText As String = lpTabPage.Text

            Dim oBackgroundColor As Color
            Dim oTextColor As Color

            ' Only the tab at SelectedIndex gets the selected colours and the selected font. All
            ' others use the normal colours and Font.
            If SelectedIndex = nIndex Then
                oBackgroundColor = _SelectedTabColor
                oTextColor = _SelectedTabTextColor

                ' Without a selected font the normal font is used.
                If oFontSelected Is Nothing Then
                    oFont = Font
                Else
                    oFont = oFontSelected
                End If
            Else
                oBackgroundColor = _NotSelectedTabColor
                oTextColor = _NotSelectedTabTextColor
                oFont = Font
            End If

            'If counter is zero, paint whole space as well
            shadowBrush = New SolidBrush(oBackgroundColor)

            ' The page area gets the background colour of tab 0, which is the selected colour only
            ' while tab 0 is selected.
            If nIndex = 0 Then
                g.FillRectangle(shadowBrush, tabPage.Bounds)
            End If

            shadowBrush.Dispose()
            shadowBrush = New SolidBrush(oTextColor)

            If Alignment = TabAlignment.Left Or Alignment = TabAlignment.Right Then
                ' Both sizes must be positive, since a Bitmap cannot be created with a zero width
                ' or height.
                If GetTabRect(nIndex).Width > 0 Then
                    If GetTabRect(nIndex).Height > 0 Then

                        ' Side tabs draw their text vertically. The 180° rotation below turns it
                        ' so it reads in the opposite direction.
                        stringF.FormatFlags = StringFormatFlags.DirectionVertical
                        stringF.Alignment = StringAlignment.Center
                        stringF.LineAlignment = StringAlignment.Center

                        stringF.Trimming = StringTrimming.EllipsisCharacter

                        Dim myBitmap As New Bitmap(GetTabRect(nIndex).Width, GetTabRect(nIndex).Height)
                        Dim myGraphics As Graphics = Graphics.FromImage(myBitmap)
                        myGraphics.Clear(oBackgroundColor)
                        myGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                        myGraphics.DrawString(oTabText, oFont, shadowBrush, New Rectangle(0, 0, myBitmap.Width, myBitmap.Height), stringF)
                        myBitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)

                        g.DrawImage(myBitmap, New Point(GetTabRect(nIndex).X, GetTabRect(nIndex).Y))
                        myGraphics.Dispose()
                        myBitmap.Dispose()
                    End If
                End If
            Else
                If GetTabRect(nIndex).Width > 0 Then
                    If GetTabRect(nIndex).Height > 0 Then

                        stringF.Alignment = StringAlignment.Center
                        stringF.LineAlignment = StringAlignment.Center

                        stringF.Trimming = StringTrimming.EllipsisCharacter

                        Dim myBitmap As New Bitmap(GetTabRect(nIndex).Width, GetTabRect(nIndex).Height)
                        Dim myGraphics As Graphics = Graphics.FromImage(myBitmap)
                        myGraphics.Clear(oBackgroundColor)
                        myGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.ClearTypeGridFit
                        myGraphics.DrawString(oTabText, oFont, shadowBrush, New Rectangle(0, 0, myBitmap.Width, myBitmap.Height), stringF)

                        g.DrawImage(myBitmap, New Point(GetTabRect(nIndex).X, GetTabRect(nIndex).Y))
                        myGraphics.Dispose()
                        myBitmap.Dispose()
                    End If
                End If

            End If
            shadowBrush.Dispose()
            stringF.Dispose()


        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same drawing as OnPaint for the tab in e.Index. Like OnPaint, it redraws the
    ''' background and border afterwards, and skips everything while UpdateTextSize is changing
    ''' texts.
    ''' </summary>
    Private Sub TabControl_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles Me.DrawItem
        If bPreventGUIUpdate Then Return


        Dim g As Graphics = e.Graphics
        Dim tc As TabControl = DirectCast(sender, TabControl)
        Dim tp As TabPage = TabPages(e.Index)

        DrawTab(g, tp, e.Index)

        Dim icubX As Integer
        Dim icubY As Integer
        Dim icubWidth As Integer
        Dim icubHeight As Integer
        icubX = tc.GetTabRect(0).X
        icubY = tc.GetTabRect(0).Y
        icubWidth = tc.GetTabRect(0).Width
        icubHeight = tc.GetTabRect(0).Height

        If Alignment = TabAlignment.Top Or Alignment = TabAlignment.Bottom Then
            icubWidth = 0
            For Each atp As TabPage In tc.TabPages
                icubWidth += tc.GetTabRect(tc.TabPages.IndexOf(atp)).Width
            Next
        Else
            icubHeight = 0
            For Each atp As TabPage In tc.TabPages
                icubHeight += tc.GetTabRect(tc.TabPages.IndexOf(atp)).Height
            Next
        End If

        DrawBackground(g)

        DrawBorder(g, icubWidth, icubHeight)

    End Sub
#End Region

#Region "private methods"

    ''' <summary>
    ''' Pads for the tab that is currently selected.
    ''' </summary>
    Private Sub UpdateTextSize()
        UpdateTextSize(SelectedIndex)
    End Sub

    ''' <summary>
    ''' Works for a given index because the Selecting handler passes the tab about to be selected
    ''' while SelectedIndex still holds the old one.
    ''' </summary>
    Private Sub UpdateTextSize(iSelectedIndex As Integer)
        'causes a stack overflow because padding changes tab size and fires item drawing --> prevent it (ugly, but works)

        If DesignMode Then Return

        ' Without a separate selected font, both fonts measure the same, so no padding is needed.
        If oFontSelected Is Nothing OrElse Font.Equals(oFontSelected) Then
            Return
        Else
            bPreventGUIUpdate = True
        End If

        Try

            For i As Integer = 0 To TabPages.Count - 1
                ' Trimming first removes spaces left from earlier padding, so repeated calls never
                ' make the text longer and longer.
                Dim str As String = TabPages(i).Text.TrimEnd(" "c)

                If iSelectedIndex = i Then
                    Dim cubSelWidth As Integer = TextRenderer.MeasureText(str, oFontSelected).Width
                    Dim oUsedFont As Font = Font

                    If _ImproveTabSize Then oUsedFont = oFontSelected


                    Dim strWorking As String = str

                    ' Spaces are appended until the width passes the target. For example, a text
                    ' measuring 40 px in the selected font and 34 px in the normal font gets
                    ' spaces until it measures more than 40 px.
                    ' Mono measures without trailing spaces: padding stops once a space adds no width.
                    While TextRenderer.MeasureText(strWorking, oUsedFont).Width <= cubSelWidth AndAlso TextRenderer.MeasureText(strWorking & " ", oUsedFont).Width > TextRenderer.MeasureText(strWorking, oUsedFont).Width
                        strWorking = strWorking.PadRight(strWorking.Length + 1, " "c) 'add a space at the end
                    End While

                    ' This writes the padded text back into the page's Text, so code reading Text
                    ' of the selected page sees the trailing spaces.
                    TabPages(i).Text = strWorking
                Else
                    ' Pages that are no longer selected lose their padding, so only one page
                    ' carries extra spaces at a time.
                    TabPages(i).Text = TabPages(i).Text.TrimEnd(" "c)
                End If
            Next
        Finally
            ' Cleared in Finally so that an exception while measuring cannot leave DrawItem
            ' drawing disabled for good.
            bPreventGUIUpdate = False
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Each invalidation, including those from the property setters, re-pads the tab texts for the
    ''' current selection.
    ''' </summary>
    Private Sub EnhancedTabControl_Invalidated(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated

        UpdateTextSize()
    End Sub

    Private Sub EnhancedTabControl_Selecting(sender As Object, e As TabControlCancelEventArgs) Handles Me.Selecting
        ' Pads the new tab before the switch, so its width already fits the selected font when it
        ' is first drawn as selected.
        UpdateTextSize(e.TabPageIndex)
    End Sub
End Class
