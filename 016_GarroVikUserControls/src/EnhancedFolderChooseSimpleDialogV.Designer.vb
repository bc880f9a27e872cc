<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnhancedFolderChooseSimpleDialogV
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pbValidSelection = New System.Windows.Forms.PictureBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnChooseFolder = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.tbFilePath = New System.Windows.Forms.TextBox()
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbValidSelection
        '
        Me.pbValidSelection.Image = My.Resources.Resources.plain_red
        Me.pbValidSelection.Location = New System.Drawing.Point(244, 4)
        Me.pbValidSelection.Name = "pbValidSelection"
        Me.pbValidSelection.Size = New System.Drawing.Size(16, 16)
        Me.pbValidSelection.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbValidSelection.TabIndex = 12
        Me.pbValidSelection.TabStop = False
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(0, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(115, 13)
        Me.lblTitle.TabIndex = 11
        Me.lblTitle.Text = "Please choose folder..."
        '
        'btnChooseFolder
        '
        Me.btnChooseFolder.BackColor = System.Drawing.Color.White
        Me.btnChooseFolder.Location = New System.Drawing.Point(160, 48)
        Me.btnChooseFolder.Name = "btnChooseFolder"
        Me.btnChooseFolder.Size = New System.Drawing.Size(100, 24)
        Me.btnChooseFolder.TabIndex = 9
        Me.btnChooseFolder.Text = "Choose Folder..."
        Me.btnChooseFolder.UseVisualStyleBackColor = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'tbFilePath
        '
        Me.tbFilePath.Location = New System.Drawing.Point(0, 25)
        Me.tbFilePath.Name = "tbFilePath"
        Me.tbFilePath.ReadOnly = True
        Me.tbFilePath.Size = New System.Drawing.Size(260, 20)
        Me.tbFilePath.TabIndex = 10
        '
        'EnhancedFolderChooseSimpleDialogV
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.pbValidSelection)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.btnChooseFolder)
        Me.Controls.Add(Me.tbFilePath)
        Me.MinimumSize = New System.Drawing.Size(125, 75)
        Me.Name = "EnhancedFolderChooseSimpleDialogV"
        Me.Size = New System.Drawing.Size(264, 75)
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents pbValidSelection As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents btnChooseFolder As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents tbFilePath As System.Windows.Forms.TextBox

End Class
