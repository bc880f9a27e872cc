''' <summary>
''' Panel that paints double buffered, so views built from many child controls do not flicker.
''' </summary>
Public Class DoubleBufferPanel
    Inherits Panel

    Public Sub New()
        MyBase.New()
        Me.DoubleBuffered = True
        Me.SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
    End Sub

End Class
