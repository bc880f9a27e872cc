Namespace FileDialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnhancedFileChooseDialog
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(disposing As Boolean)
        Try
            If Not Me.bDisposed Then
                If disposing Then
                    For Each c As Control In Me.Controls
                        c.Dispose()
                    Next
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
            End If
        Finally
            Me.bDisposed = True
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnChooseFile = New System.Windows.Forms.Button()
        Me.tbFilePath = New System.Windows.Forms.TextBox()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.pbValidSelection = New System.Windows.Forms.PictureBox()
        Me.cbRelativePath = New System.Windows.Forms.CheckBox()
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnChooseFile
        '
        Me.btnChooseFile.BackColor = System.Drawing.Color.White
        Me.btnChooseFile.Location = New System.Drawing.Point(270, 22)
        Me.btnChooseFile.Name = "btnChooseFile"
        Me.btnChooseFile.Size = New System.Drawing.Size(100, 24)
        Me.btnChooseFile.TabIndex = 0
        Me.btnChooseFile.Text = "Choose File..."
        Me.btnChooseFile.UseVisualStyleBackColor = False
        '
        'tbFilePath
        '
        Me.tbFilePath.Location = New System.Drawing.Point(0, 25)
        Me.tbFilePath.Name = "tbFilePath"
        Me.tbFilePath.ReadOnly = True
        Me.tbFilePath.Size = New System.Drawing.Size(264, 20)
        Me.tbFilePath.TabIndex = 1
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(0, 5)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(125, 13)
        Me.lblTitle.TabIndex = 2
        Me.lblTitle.Text = "Please choose your file..."
        '
        'pbValidSelection
        '
        Me.pbValidSelection.Image = My.Resources.Resources.plain_red
        Me.pbValidSelection.Location = New System.Drawing.Point(352, 3)
        Me.pbValidSelection.Name = "pbValidSelection"
        Me.pbValidSelection.Size = New System.Drawing.Size(16, 16)
        Me.pbValidSelection.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbValidSelection.TabIndex = 9
        Me.pbValidSelection.TabStop = False
        '
        'cbRelativePath
        '
        Me.cbRelativePath.AutoSize = True
        Me.cbRelativePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRelativePath.Location = New System.Drawing.Point(270, 4)
        Me.cbRelativePath.Name = "cbRelativePath"
        Me.cbRelativePath.Size = New System.Drawing.Size(78, 16)
        Me.cbRelativePath.TabIndex = 10
        Me.cbRelativePath.Text = "RelativePath"
        Me.cbRelativePath.UseVisualStyleBackColor = True
        Me.cbRelativePath.Visible = False
        '
        'EnhancedFileChooseDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.pbValidSelection)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.tbFilePath)
        Me.Controls.Add(Me.btnChooseFile)
        Me.Controls.Add(Me.cbRelativePath)
        Me.MinimumSize = New System.Drawing.Size(150, 25)
        Me.Name = "EnhancedFileChooseDialog"
        Me.Size = New System.Drawing.Size(371, 48)
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
