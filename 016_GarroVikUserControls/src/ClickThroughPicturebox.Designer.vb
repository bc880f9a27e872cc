<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ClickThroughPicturebox
	''' <summary> 
	''' Benötigte Designervariable.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary> 
	''' Verwendete Ressourcen bereinigen.
	''' </summary>
	''' <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen, andernfalls False.</param>
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	#Region "Vom Designer generierter Code"
	''' <summary> 
	''' Erforderliche Methode für die Designerunterstützung. 
	''' Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
	''' </summary>
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'ClickThroughPicturebox
        '
        Me.Name = "ClickThroughPicturebox"
        Me.ResumeLayout(False)

    End Sub
    #End Region

End Class
