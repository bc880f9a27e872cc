''' <summary>
''' Base form of the tool windows: scales itself by the screen's DPI (designer code of a derived
''' form may choose its own AutoScaleMode).
''' </summary>
Public Class clsDPIAwarenessForm
    Inherits Form

    Public Sub New()
        MyBase.New()
        Me.AutoScaleDimensions = New SizeF(96.0F, 96.0F)
        Me.AutoScaleMode = AutoScaleMode.Dpi
    End Sub

End Class
