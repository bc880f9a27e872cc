Partial Class EnhancedProgressbar
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents TmrAutoProgress As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.TmrAutoProgress = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'EnhancedProgressbar
        '
        Me.DoubleBuffered = True
        Me.Name = "EnhancedProgressbar"
        Me.Size = New System.Drawing.Size(257, 20)
        Me.ResumeLayout(False)

    End Sub

    Public Overloads Sub Dispose()
        System.GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If myDisposed Then
                Throw New System.ObjectDisposedException("Disposed")
            End If
            If Not components Is Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(Disposing)

        End If
    End Sub

    Protected Overloads Overrides Sub Finalize()
        Dispose(False)
    End Sub

#End Region

End Class
