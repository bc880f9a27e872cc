<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnhancedCheckboxTextbox
    Inherits System.Windows.Forms.UserControl

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.InnerCheckbox = New System.Windows.Forms.CheckBox
        Me.InnerTextBox = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'InnerCheckbox
        '
        Me.InnerCheckbox.AutoSize = True
        Me.InnerCheckbox.Location = New System.Drawing.Point(7, 11)
        Me.InnerCheckbox.Name = "InnerCheckbox"
        Me.InnerCheckbox.Size = New System.Drawing.Size(15, 14)
        Me.InnerCheckbox.TabIndex = 0
        Me.InnerCheckbox.UseVisualStyleBackColor = True
        '
        'InnerTextBox
        '
        Me.InnerTextBox.Location = New System.Drawing.Point(28, 8)
        Me.InnerTextBox.Name = "InnerTextBox"
        Me.InnerTextBox.Size = New System.Drawing.Size(176, 20)
        Me.InnerTextBox.TabIndex = 1
        '
        'EnhancedCheckboxTextbox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Controls.Add(Me.InnerTextBox)
        Me.Controls.Add(Me.InnerCheckbox)
        Me.Name = "EnhancedCheckboxTextbox"
        Me.Size = New System.Drawing.Size(211, 35)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents InnerCheckbox As System.Windows.Forms.CheckBox
    Public WithEvents InnerTextBox As System.Windows.Forms.TextBox



End Class
