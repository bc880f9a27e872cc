Partial Class EnhancedTabControl
    Inherits System.Windows.Forms.TabControl

    'EnhancedTabControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not bDisposed Then
                If disposing Then
                    ' Dispose UI Objects
                    For Each ctrControl As System.Windows.Forms.Control In Me.Controls
                        ctrControl.Dispose()
                    Next
                End If
            End If
        Finally
            ' This must be done outside the check or strange errors may be experienced.
            bDisposed = True

            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'EnhancedTabControl
        '
        Me.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.ResumeLayout(False)

    End Sub

End Class
