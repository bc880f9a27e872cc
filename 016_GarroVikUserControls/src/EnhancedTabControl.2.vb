' Owner-draws a tab control so that each tab header gets its own fill and text color, chosen by
' whether it is selected, and the rest of the control gets a separate background color. Each color
' property's setter calls Invalidate, so a change shows on the next paint. In fixed size mode, the
' Layout handler divides the control's width evenly among the pages. A flag shared with the
' ControlAdded and ControlRemoved handlers limits that split to after pages change or when Bounds
' changes. DrawItem runs for each tab: it fills the header, draws its text, then repaints
' everything outside the header strip.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel

Public Class EnhancedTabControl

    Public Sub New()
        MyBase.New()

        'Required for Windows Form Designer support
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call

        Me.DrawMode = TabDrawMode.OwnerDrawFixed

        ' Double buffering composes the several fills per paint off screen, so the tabs do not
        ' flicker.
        SetStyle(ControlStyles.OptimizedDoubleBuffer, True)
    End Sub

    Private bDisposed As Boolean = False

    Protected Overrides Sub Finalize()
        ' Do not re-create Dispose clean-up code here.
        ' Calling Dispose(False) is optimal in terms of
        ' readability and maintainability.
        Dispose(False)
    End Sub

    Overloads Sub Dispose()
        ' Do not change this code.  Put cleanup code in
        ' Dispose(ByVal disposing As Boolean).
        System.GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Each color below follows the same pattern: a field with a default that matches its
    ''' DefaultValue attribute, and a setter that repaints.
    ''' </summary>
    Private colSelectedTabTextColor As Color = Color.Blue

    <DefaultValue(GetType(Color), "Blue"), _
     CategoryAttribute("UserDefined Settings"), _
     DescriptionAttribute("Text color of selected tab.")> _
    Public Property _SelectedTabTextColor() As Color
        Get
            Return colSelectedTabTextColor
        End Get
        Set(ByVal Value As Color)
            colSelectedTabTextColor = Value
            Invalidate()
        End Set
    End Property

    Private colSelectedTabColor As Color = Color.LightBlue

    <DefaultValue(GetType(Color), "LightBlue"), _
     CategoryAttribute("UserDefined Settings"), _
     DescriptionAttribute("Color of selected tab.")> _
    Public Property _SelectedTabColor() As Color
        Get
            Return colSelectedTabColor
        End Get
        Set(ByVal Value As Color)
            colSelectedTabColor = Value
            Invalidate()
        End Set
    End Property

    Private colNotSelectedTabTextColor As Color = Color.Black

    <DefaultValue(GetType(Color), "Black"), _
     CategoryAttribute("UserDefined Settings"), _
     DescriptionAttribute("Text color of non selected tabs.")> _
    Public Property _NotSelectedTabTextColor() As Color
        Get
            Return colNotSelectedTabTextColor
        End Get
        Set(ByVal Value As Color)
            colNotSelectedTabTextColor = Value
            Invalidate()
        End Set
    End Property

    Private colNotSelectedTabColor As Color = Color.WhiteSmoke

    <DefaultValue(GetType(Color), "WhiteSmoke"), _
     CategoryAttribute("UserDefined Settings"), _
     DescriptionAttribute("Color of non selected tabs.")> _
    Public Property _NotSelectedTabColor() As Color
        Get
            Return colNotSelectedTabColor
        End Get
        Set(ByVal Value As Color)
            colNotSelectedTabColor = Value
            Invalidate()
        End Set
    End Property

    Private colNonTabAreaColor As Color = Color.WhiteSmoke

    <DefaultValue(GetType(Color), "WhiteSmoke"), _
     CategoryAttribute("UserDefined Settings"), _
     DescriptionAttribute("Color of non tab area.")> _
    Public Property _NonTabAreaColor() As Color
        Get
            Return colNonTabAreaColor
        End Get
        Set(ByVal Value As Color)
            colNonTabAreaColor = Value
            Invalidate()
        End Set
    End Property

#End Region

    Private Sub EnhancedTabControl_Layout( _
                ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) _
                Handles Me.Layout

        ' The split is only meaningful in Fixed size mode, because ItemSize is ignored for widths
        ' otherwise.
        If (bPerformTabLayout OrElse e.AffectedProperty = "Bounds") AndAlso Me.SizeMode = TabSizeMode.Fixed Then
            Try

                ' With a width of 400 and 4 pages, 400 / 4 - 2 gives 98 per tab; the division is
                ' floating point and CInt rounds it. With no pages, 400 / 0 is infinity and CInt
                ' throws, the empty Catch swallows it, and the flag stays set so the split is
                ' retried on a later layout.
                Me.ItemSize = New Size(CInt(Me.Width / Me.Controls.Count - 2), Me.ItemSize.Height)

                ' Cleared so the width is divided only once after each page is added or removed,
                ' or when the control is resized, not on every layout.
                bPerformTabLayout = False

            Catch

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Starts True so the first fixed-size layout performs the split.
    ''' </summary>
    Private bPerformTabLayout As Boolean = True

    Private Sub EnhancedTabControl_ControlAdded( _
                ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) _
                Handles Me.ControlAdded

        ' Forces the next Layout event to recompute tab widths for the new page count.
        bPerformTabLayout = True

    End Sub

    Private Sub EnhancedTabControl_ControlRemoved( _
                ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) _
                Handles Me.ControlRemoved

        bPerformTabLayout = True

    End Sub

    Private Sub TabControl_DrawItem(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) _
            Handles Me.DrawItem

        Dim graphic As Graphics = e.Graphics

        Dim wne_tabControl As TabControl = DirectCast(sender, TabControl)

        ' e.Index is the tab being painted; the whole method repeats once for each tab.
        Dim tabPage As TabPage = Me.TabPages(e.Index)

        Dim brush As Brush

        Dim format As StringFormat = New StringFormat

        ' The text box is moved down 2 pixels and shortened by 2, so horizontal text sits slightly
        ' lower than the centre of the header.
        Dim rectangle As RectangleF = New RectangleF(e.Bounds.X, e.Bounds.Y + 2, e.Bounds.Width, e.Bounds.Height - 2)

        Dim txtColor As Color
        Dim tabColor As Color

        format.Alignment = StringAlignment.Center
        format.LineAlignment = StringAlignment.Center

        Dim tabText As String = tabPage.Text

        If Me.SelectedIndex = e.Index Then
            tabColor = Me._SelectedTabColor
            txtColor = Me._SelectedTabTextColor
        Else
            tabColor = Me._NotSelectedTabColor
            txtColor = Me._NotSelectedTabTextColor
        End If

        brush = New SolidBrush(tabColor)

        ' The fill covers the full header bounds, not the shifted text rectangle.
        graphic.FillRectangle(brush, e.Bounds)

        brush.Dispose()
        brush = New SolidBrush(txtColor)

        ' For side tabs, the text is drawn vertically into a bitmap the size of the tab. The
        ' bitmap is cleared to the tab color so its background blends in, then turned 180 degrees
        ' so the text reads bottom to top. It is placed at the tab's top-left corner.
        If Me.Alignment = TabAlignment.Left Or Me.Alignment = TabAlignment.Right Then
            format.FormatFlags = StringFormatFlags.DirectionVertical
            format.Alignment = StringAlignment.Center
            format.LineAlignment = StringAlignment.Center
            format.Trimming = StringTrimming.EllipsisCharacter

            Dim mybitmap As New Bitmap(wne_tabControl.GetTabRect(e.Index).Width, wne_tabControl.GetTabRect(e.Index).Height)

            Dim g As Graphics = Graphics.FromImage(mybitmap)
            g.Clear(tabColor)

            g.TextRenderingHint = TextRenderingHint.ClearTypeGridFit

            g.DrawString(tabText, Me.Font, brush, New Rectangle(0, 0, mybitmap.Width, mybitmap.Height), format)
            mybitmap.RotateFlip(RotateFlipType.Rotate180FlipNone)
            graphic.DrawImage(mybitmap, New Point(wne_tabControl.GetTabRect(e.Index).X, wne_tabControl.GetTabRect(e.Index).Y))
            g.Dispose()
            mybitmap.Dispose()
        Else
            graphic.DrawString(tabText, Me.Font, brush, rectangle, format)
        End If

        Dim tabControlArea As Rectangle = wne_tabControl.Bounds
        Dim tabArea As Rectangle = New Rectangle()

        ' The header strip is assumed to begin at the first tab's corner and to take its
        ' cross-axis size from that tab.
        Dim x As Integer = wne_tabControl.GetTabRect(0).X
        Dim y As Integer = wne_tabControl.GetTabRect(0).Y
        Dim width As Integer = wne_tabControl.GetTabRect(0).Width
        Dim height As Integer = wne_tabControl.GetTabRect(0).Height

        ' The strip's length is the sum of all tab sizes along the strip axis; three top tabs 98
        ' wide give a strip 294 wide.
        If Me.Alignment = TabAlignment.Top Or Me.Alignment = TabAlignment.Bottom Then
            width = 0
            For Each tp As TabPage In wne_tabControl.TabPages
                width = width + wne_tabControl.GetTabRect(wne_tabControl.TabPages.IndexOf(tp)).Width
            Next

        Else

            height = 0
            For Each tp As TabPage In wne_tabControl.TabPages
                height = height + wne_tabControl.GetTabRect(wne_tabControl.TabPages.IndexOf(tp)).Height
            Next
        End If

        ' DrawItem's Graphics uses the control's own coordinates, so the control's bounds are
        ' moved to the origin, and 2 pixels are added to the height.
        tabControlArea.X = 0
        tabControlArea.Y = 0

        tabControlArea.Width = tabControlArea.Width
        tabControlArea.Height = tabControlArea.Height + 2

        tabArea.X = x
        tabArea.Y = y
        tabArea.Width = width
        tabArea.Height = height

        Dim tabControlRegion As Region = New Region(tabControlArea)

        ' Xor of the whole control with the strip leaves every area except the tab headers. That
        ' area is refilled with the non-tab color on each DrawItem call.
        tabControlRegion.Xor(tabArea)

        Dim solidBrush As SolidBrush = New SolidBrush(Me._NonTabAreaColor)

        e.Graphics.FillRegion(solidBrush, tabControlRegion)

        ' Every GDI object created here is disposed before returning, including the text brush
        ' that replaced the fill brush.
        solidBrush.Dispose()
        tabControlRegion.Dispose()
        brush.Dispose()
        format.Dispose()

    End Sub

End Class
