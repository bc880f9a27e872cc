<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnhancedTabControl
    Inherits System.Windows.Forms.TabControl

    'Component overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not bDisposed Then
                If disposing Then
                    Dim oControl As Control
                    For Each oControl In Controls
                        oControl.Dispose()
                    Next
                End If
            End If
        Finally
            bDisposed = True
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()

        Me.SuspendLayout()
        '
        'EnhancedTabControl
        '
        Me.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed
        Me.ResumeLayout(False)

    End Sub

End Class
