Namespace Logging

''' <summary>
''' The dialog clsHandledExceptionReport shows: what happened, how the user is affected, what the
''' user can do, and the technical details. btn1..btn3 get their captions from the report; a click
''' closes the dialog with the result its caption names.
''' </summary>
Public Class ExceptionDialog
    Inherits Form

    Friend WithEvents PictureBox1 As New PictureBox With {.Location = New Point(12, 12), .Size = New Size(32, 32), .SizeMode = PictureBoxSizeMode.StretchImage}
    ''' <summary>
    ''' The message boxes start at x 56, right of the icon, and stack 54 pixels apart (12, 66, 120),
    ''' leaving 6-pixel gaps.
    ''' </summary>
    Friend WithEvents ErrorBox As New TextBox With {.Location = New Point(56, 12), .Size = New Size(420, 48), .Multiline = True, .ReadOnly = True}
    Friend WithEvents ScopeBox As New TextBox With {.Location = New Point(56, 66), .Size = New Size(420, 48), .Multiline = True, .ReadOnly = True}
    Friend WithEvents ActionBox As New TextBox With {.Location = New Point(56, 120), .Size = New Size(420, 48), .Multiline = True, .ReadOnly = True}
    ''' <summary>
    ''' Spans 12 to 476, the right edge of the boxes above (56 + 420).
    ''' </summary>
    Friend WithEvents txtMore As New TextBox With {.Location = New Point(12, 176), .Size = New Size(464, 120), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both}
    ''' <summary>
    ''' The buttons sit 6 pixels apart: 238 + 75 + 6 = 319, and 319 + 75 + 6 = 400.
    ''' </summary>
    Friend WithEvents btn1 As New Button With {.Location = New Point(238, 306), .Size = New Size(75, 25)}
    Friend WithEvents btn2 As New Button With {.Location = New Point(319, 306), .Size = New Size(75, 25)}
    Friend WithEvents btn3 As New Button With {.Location = New Point(400, 306), .Size = New Size(75, 25)}

    Public Sub New()
        ' 488 is the 476 right edge plus a 12-pixel margin; 343 is the button bottom (306 + 25)
        ' plus 12.
        Me.ClientSize = New Size(488, 343)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Keeps the report above the application's other windows.
        Me.TopMost = True
        Me.Controls.AddRange(New Control() {PictureBox1, ErrorBox, ScopeBox, ActionBox, txtMore, btn1, btn2, btn3})
    End Sub

    ''' <summary>
    ''' The caption without its "&amp;" access-key markers picks the result, so "&amp;Retry" gives
    ''' Retry; any other caption, an empty one included, gives Cancel. Setting DialogResult closes a
    ''' modally shown dialog.
    ''' </summary>
    Private Sub btn_Click(sender As Object, e As EventArgs) Handles btn1.Click, btn2.Click, btn3.Click
        Select Case CType(sender, Button).Text.Replace("&", "")
            Case "Abort" : Me.DialogResult = DialogResult.Abort
            Case "Retry" : Me.DialogResult = DialogResult.Retry
            Case "Ignore" : Me.DialogResult = DialogResult.Ignore
            Case "OK" : Me.DialogResult = DialogResult.OK
            Case "Yes" : Me.DialogResult = DialogResult.Yes
            Case "No" : Me.DialogResult = DialogResult.No
            Case Else : Me.DialogResult = DialogResult.Cancel
        End Select
    End Sub

End Class

End Namespace
