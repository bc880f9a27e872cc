Partial Class EnhancedTextbox
    Inherits Windows.Forms.TextBox

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not Me.bDisposed Then
                If disposing Then
                    Me.Tag = Nothing
                    If Not (Me.components Is Nothing) Then
                        Me.components.Dispose()
                    End If
                End If
            End If
        Finally
            Me.bDisposed = True
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
    End Sub

End Class
