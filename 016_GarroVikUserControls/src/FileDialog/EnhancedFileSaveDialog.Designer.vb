Namespace FileDialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnhancedFileSaveDialog
    Inherits System.Windows.Forms.UserControl

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.btnChooseFile = New System.Windows.Forms.Button()
        Me.tbFilePath = New System.Windows.Forms.TextBox()
        Me.pbValidSelection = New System.Windows.Forms.PictureBox()
        Me.ttNameToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(0, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(125, 13)
        Me.lblTitle.TabIndex = 16
        Me.lblTitle.Text = "Please choose your file..."
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'btnChooseFile
        '
        Me.btnChooseFile.BackColor = System.Drawing.Color.White
        Me.btnChooseFile.Location = New System.Drawing.Point(270, 22)
        Me.btnChooseFile.Name = "btnChooseFile"
        Me.btnChooseFile.Size = New System.Drawing.Size(100, 24)
        Me.btnChooseFile.TabIndex = 14
        Me.btnChooseFile.Text = "Choose File..."
        Me.btnChooseFile.UseVisualStyleBackColor = False
        '
        'tbFilePath
        '
        Me.tbFilePath.Location = New System.Drawing.Point(0, 25)
        Me.tbFilePath.Name = "tbFilePath"
        Me.tbFilePath.ReadOnly = True
        Me.tbFilePath.Size = New System.Drawing.Size(264, 20)
        Me.tbFilePath.TabIndex = 15
        '
        'pbValidSelection
        '
        Me.pbValidSelection.Image = My.Resources.Resources.plain_red
        Me.pbValidSelection.Location = New System.Drawing.Point(352, 2)
        Me.pbValidSelection.Name = "pbValidSelection"
        Me.pbValidSelection.Size = New System.Drawing.Size(16, 16)
        Me.pbValidSelection.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbValidSelection.TabIndex = 17
        Me.pbValidSelection.TabStop = False
        '
        'EnhancedFileSaveDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.pbValidSelection)
        Me.Controls.Add(Me.btnChooseFile)
        Me.Controls.Add(Me.tbFilePath)
        Me.MinimumSize = New System.Drawing.Size(150, 25)
        Me.Name = "EnhancedFileSaveDialog"
        Me.Size = New System.Drawing.Size(371, 48)
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents pbValidSelection As System.Windows.Forms.PictureBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnChooseFile As System.Windows.Forms.Button
    Friend WithEvents tbFilePath As System.Windows.Forms.TextBox
    Friend WithEvents ttNameToolTip As System.Windows.Forms.ToolTip

End Class
End Namespace
