''' <summary>
''' A user control whose inner text box is stretched to the control's width on every resize, and
''' whose multiline flag and size are exposed as designer properties under UserDefined Settings.
''' </summary>
Public Class EnhancedCheckboxTextbox
    Private Const C_MARGIN As Integer = 5

    Private Sub EnhancedCheckboxTextbox_Load(ByVal sender As [Object], ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' Keeps a 10-pixel right gap: with a control width of 200 and the text box at X 25, the
        ' width becomes 165.
        Me.InnerTextBox.Width = Me.Width - Me.InnerTextBox.Location.X - 10
    End Sub

    <System.ComponentModel.DescriptionAttribute("Indicates whether the text of the Textbox can span more than one line"), _
    System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property TextboxMultiLine() As Boolean
        Get
            Return Me.InnerTextBox.Multiline
        End Get
        Set(ByVal value As Boolean)
            Me.InnerTextBox.Multiline = value
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("The size of the Textbox in pixels."), _
    System.ComponentModel.CategoryAttribute("UserDefined Settings")> _
    Public Property TextboxSize() As System.Drawing.Size
        Get
            Return Me.InnerTextBox.Size
        End Get
        Set(ByVal value As System.Drawing.Size)
            ' Any width set here is overwritten by OnResize at the next resize; the height is
            ' kept.
            Me.InnerTextBox.Size = value
        End Set

    End Property

End Class
