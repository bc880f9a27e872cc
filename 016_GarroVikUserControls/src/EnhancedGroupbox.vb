Imports System.ComponentModel

''' <summary>
''' Group box that paints its own border in BorderColor and, when Expandable, adds a toggle button
''' that switches between a 15-pixel collapsed height and AutoSize.
''' </summary>
Public Class EnhancedGroupbox
    Inherits GroupBox
    ''' <summary>
    ''' Set once Dispose(Boolean) has run, so child controls are disposed on the first call only.
    ''' </summary>
    Private bDisposed As Boolean = False

    Public Sub New()
        MyBase.New()
        BorderColor = Color.White
        Expandable = False
    End Sub

    ''' <summary>
    ''' The finalizer path passes False so child controls are not touched.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
        MyBase.Finalize()
    End Sub

    ''' <summary>
    ''' Suppresses finalization before disposing, so the finalizer never runs a second Dispose.
    ''' </summary>
    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    Private _BorderColor As Color
    Private _Expandable As Boolean
    Private btExpand As Button

    <DefaultValue(GetType(Color), "White"), Description("Border color"), Category("UserDefined Settings")> Public Property BorderColor() As Color
        Get
            Return _BorderColor
        End Get
        Set(ByVal Value As Color)
            _BorderColor = Value
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "False"), Description("Make GroupBox expandable, NOTE: Doesn't work in ombination with BorderColor"), Category("UserDefined Settings")> Public Property Expandable() As Boolean
        Get
            Return _Expandable
        End Get
        Set(ByVal Value As Boolean)
            _Expandable = Value
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        'Get font size
        Dim s As Size = TextRenderer.MeasureText(Me.Text, Me.Font)
        'Create rectangles
        Dim rBorder As Rectangle = Me.ClientRectangle
        Dim rText As Rectangle = Me.ClientRectangle

        'adjust offset in den border
        rBorder.Y += s.Height / 2
        'reduce border width on top
        rBorder.Height -= s.Height / 2
        'draw border with color
        ControlPaint.DrawBorder(e.Graphics, rBorder, Me.BorderColor, ButtonBorderStyle.Solid)

        'adjust rectangle for text size
        rText.X += 6 + CInt(IIf(Expandable, 18, 0)) 'Adjust for button
        rText.Width = s.Width + 6
        rText.Height = s.Height
        'paint rectangle with same background to make sure, 
        'that border will not shown through text rectangle
        Using brBack As New SolidBrush(Me.BackColor), brText As New SolidBrush(Me.ForeColor)
            e.Graphics.FillRectangle(brBack, rText)
            'draw text
            e.Graphics.DrawString(Me.Text, Me.Font, brText, rText)
        End Using
    End Sub

    'Used for destroying objects on my GroupBox with BorderColor
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not bDisposed Then
                If disposing Then
                    For Each ctrlControl As Control In Me.Controls
                        ctrlControl.Dispose()
                    Next
                End If
            End If
        Finally
            bDisposed = True
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Protected Overrides Sub OnParentChanged(ByVal e As System.EventArgs)
        MyBase.OnParentChanged(e)

        ' Expandable is read only here, so it must be set before the control gets its parent. The
        ' first parent change (while it is true) adds the button and collapses the box to the top;
        ' later parent changes leave the existing button.
        If Expandable AndAlso btExpand Is Nothing Then
            btExpand = New Button
            btExpand.AutoSize = False
            btExpand.Text = ""
            btExpand.Image = My.Resources.ArrowDown
            btExpand.Size = New Size(20, 14)
            btExpand.Location = New Point(5, 0)
            btExpand.FlatStyle = FlatStyle.Standard
            AddHandler btExpand.Click, AddressOf Expand_CLick
            AutoSize = False
            Me.Controls.Add(btExpand)
            ' 15 pixels shows only the caption row and the 14-pixel-high button.
            Height = 15
            Dock = DockStyle.Top
        End If
    End Sub

    ''' <summary>
    ''' AutoSize doubles as the expanded state: True means expanded (up arrow, height follows the
    ''' contents), False means collapsed to 15 pixels.
    ''' </summary>
    Private Sub Expand_CLick(ByVal sender As Object, ByVal e As System.EventArgs)
        If AutoSize Then
            btExpand.Image = My.Resources.ArrowDown
            AutoSize = False
            Height = 15
        Else
            btExpand.Image = My.Resources.ArrowUp
            AutoSize = True
        End If
        Invalidate()
        Refresh()
        Update()
    End Sub

End Class
