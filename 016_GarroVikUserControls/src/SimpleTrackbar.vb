''' <summary>
''' The plain trackbar inside EnhancedTrackbar: range, value, ticks, step sizes and the Scroll and
''' ValueChanged events are TrackBar's own. Like a container it carries AutoScaleDimensions and
''' AutoScaleMode; with AutoScaleMode None it keeps its size when its parent is scaled.
''' </summary>
Public Class SimpleTrackbar
    Inherits TrackBar

    Private oAutoScaleDimensions As SizeF = SizeF.Empty
    Private oAutoScaleMode As AutoScaleMode = AutoScaleMode.Inherit

    Public Property AutoScaleDimensions() As SizeF
        Get
            Return oAutoScaleDimensions
        End Get
        Set(ByVal value As SizeF)
            oAutoScaleDimensions = value
        End Set
    End Property

    Public Property AutoScaleMode() As AutoScaleMode
        Get
            Return oAutoScaleMode
        End Get
        Set(ByVal value As AutoScaleMode)
            oAutoScaleMode = value
        End Set
    End Property

    Protected Overrides Sub ScaleControl(ByVal factor As SizeF, ByVal specified As BoundsSpecified)
        If oAutoScaleMode = AutoScaleMode.None Then
            Return
        End If
        MyBase.ScaleControl(factor, specified)
    End Sub

End Class
