Imports System.Drawing.Drawing2D

Namespace UserControls

''' <summary>
''' Title label of MessageDialog: a gradient background with a 3D border. Only what the dialog sets
''' is here; the full control is GarroVik.UserControls.EnhancedLabel (016), which this library
''' cannot reference because 016 builds on it.
''' </summary>
Friend Class EnhancedLabel
    Inherits Label

    Enum GradientModeEnum
        HorizontalCenter
    End Enum

    Public Property _GradientColorOne As Color = Color.White
    Public Property _GradientColorTwo As Color = Color.Orange
    Public Property _GradientMode As GradientModeEnum = GradientModeEnum.HorizontalCenter
    Public Property _BorderStyle3D As Border3DStyle = Border3DStyle.Bump

    ''' <summary>
    ''' HorizontalCenter: the left half fades ColorOne to ColorTwo, the right half fades back.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(pevent As PaintEventArgs)
        Dim half As Integer = Math.Max(1, Me.Width \ 2)
        Dim rectLeft As New Rectangle(0, 0, half, Me.Height)
        Dim rectRight As New Rectangle(half, 0, Math.Max(1, Me.Width - half), Me.Height)
        Using brushLeft As New LinearGradientBrush(rectLeft, _GradientColorOne, _GradientColorTwo, LinearGradientMode.Horizontal)
            pevent.Graphics.FillRectangle(brushLeft, rectLeft)
        End Using
        Using brushRight As New LinearGradientBrush(rectRight, _GradientColorTwo, _GradientColorOne, LinearGradientMode.Horizontal)
            pevent.Graphics.FillRectangle(brushRight, rectRight)
        End Using
        ControlPaint.DrawBorder3D(pevent.Graphics, Me.ClientRectangle, _BorderStyle3D)
    End Sub

End Class

End Namespace
