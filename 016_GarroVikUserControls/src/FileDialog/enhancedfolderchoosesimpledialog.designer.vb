Namespace FileDialog
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EnhancedFolderChooseSimpleDialog
    Inherits System.Windows.Forms.UserControl

    ' Ueberschreibt UserControl.Dispose(bDisposing As Boolean)
    ' gibt geschaltete Resourcen frei. Im Anschluss wird shared Variable "bDisposed" gesetzt
    ' damit kein 2. mal auf bereits freigegebene Resource zugegriffen wird.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not Me.bDisposed Then
                If disposing Then
                    ' disposeCode
                    For Each ctx As Control In Me.Controls
                        ctx.Dispose()
                    Next ctx

                    If Me.components IsNot Nothing Then
                        Me.components.Dispose()
                    End If
                End If


            End If

        Finally
            bDisposed = True
            MyBase.Dispose(disposing)

        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.pbValidSelection = New System.Windows.Forms.PictureBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.btnChooseFolder = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.tbFilePath = New System.Windows.Forms.TextBox()
        Me.cbRelativePath = New System.Windows.Forms.CheckBox()
        Me.ttNameToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.pbValidSelection, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pbValidSelection
        '
        Me.pbValidSelection.Image = My.Resources.Resources.plain_red
        Me.pbValidSelection.Location = New System.Drawing.Point(348, 3)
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
        Me.btnChooseFolder.Location = New System.Drawing.Point(266, 22)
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
        'cbRelativePath
        '
        Me.cbRelativePath.AutoSize = True
        Me.cbRelativePath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbRelativePath.Location = New System.Drawing.Point(264, 5)
        Me.cbRelativePath.Name = "cbRelativePath"
        Me.cbRelativePath.Size = New System.Drawing.Size(78, 16)
        Me.cbRelativePath.TabIndex = 13
        Me.cbRelativePath.Text = "RelativePath"
        Me.cbRelativePath.UseVisualStyleBackColor = True
        Me.cbRelativePath.Visible = False
        '
        'EnhancedFolderChooseSimpleDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.Controls.Add(Me.pbValidSelection)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.btnChooseFolder)
        Me.Controls.Add(Me.tbFilePath)
        Me.Controls.Add(Me.cbRelativePath)
        Me.MinimumSize = New System.Drawing.Size(150, 25)
        Me.Name = "EnhancedFolderChooseSimpleDialog"
        Me.Size = New System.Drawing.Size(368, 48)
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
    Friend WithEvents cbRelativePath As System.Windows.Forms.CheckBox
    Friend WithEvents ttNameToolTip As System.Windows.Forms.ToolTip
End Class
End Namespace
