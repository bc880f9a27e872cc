<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FileSelectionDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FileSelectionDialog))
        Me.pbIcon = New System.Windows.Forms.PictureBox()
        Me.gbGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.lblZIPFileName = New System.Windows.Forms.Label()
        Me.lblZIPFileTitle = New System.Windows.Forms.Label()
        Me.lbFiles = New System.Windows.Forms.ListBox()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.lblTitle = New GarroVik.UserControls.EnhancedLabel()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbGroupBox.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'pbIcon
        '
        Me.pbIcon.Image = My.Resources.Resources.logo55
        Me.pbIcon.Location = New System.Drawing.Point(8, 10)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbIcon.TabIndex = 6
        Me.pbIcon.TabStop = False
        '
        'gbGroupBox
        '
        Me.gbGroupBox.Controls.Add(Me.lblInfo)
        Me.gbGroupBox.Controls.Add(Me.lblZIPFileName)
        Me.gbGroupBox.Controls.Add(Me.lblZIPFileTitle)
        Me.gbGroupBox.Controls.Add(Me.lbFiles)
        Me.gbGroupBox.Location = New System.Drawing.Point(45, 47)
        Me.gbGroupBox.Name = "gbGroupBox"
        Me.gbGroupBox.Size = New System.Drawing.Size(375, 215)
        Me.gbGroupBox.TabIndex = 7
        Me.gbGroupBox.TabStop = False
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(6, 182)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(360, 30)
        Me.lblInfo.TabIndex = 3
        Me.lblInfo.Text = "Zip file contains more than one embedded file. Please select file and click 'OK'" & _
            "-button to load file."
        '
        'lblZIPFileName
        '
        Me.lblZIPFileName.AutoEllipsis = True
        Me.lblZIPFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZIPFileName.Location = New System.Drawing.Point(76, 12)
        Me.lblZIPFileName.Name = "lblZIPFileName"
        Me.lblZIPFileName.Size = New System.Drawing.Size(285, 13)
        Me.lblZIPFileName.TabIndex = 2
        '
        'lblZIPFileTitle
        '
        Me.lblZIPFileTitle.AutoSize = True
        Me.lblZIPFileTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblZIPFileTitle.Location = New System.Drawing.Point(6, 11)
        Me.lblZIPFileTitle.Name = "lblZIPFileTitle"
        Me.lblZIPFileTitle.Size = New System.Drawing.Size(55, 13)
        Me.lblZIPFileTitle.TabIndex = 1
        Me.lblZIPFileTitle.Text = "ZIP-File:"
        '
        'lbFiles
        '
        Me.lbFiles.FormattingEnabled = True
        Me.lbFiles.Location = New System.Drawing.Point(9, 32)
        Me.lbFiles.Name = "lbFiles"
        Me.lbFiles.ScrollAlwaysVisible = True
        Me.lbFiles.Size = New System.Drawing.Size(357, 147)
        Me.lbFiles.Sorted = True
        Me.lbFiles.TabIndex = 0
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 3
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 91.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.Button3, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button2, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Button1, 0, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(143, 268)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(279, 46)
        Me.TableLayoutPanel1.TabIndex = 8
        '
        'Button3
        '
        Me.Button3.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button3.BackColor = System.Drawing.Color.White
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button3.Location = New System.Drawing.Point(192, 5)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(83, 36)
        Me.Button3.TabIndex = 2
        Me.Button3.Text = "Button3"
        Me.Button3.UseVisualStyleBackColor = False
        '
        'Button2
        '
        Me.Button2.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button2.BackColor = System.Drawing.Color.White
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button2.Location = New System.Drawing.Point(98, 5)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(85, 36)
        Me.Button2.TabIndex = 1
        Me.Button2.Text = "Button2"
        Me.Button2.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Button1.BackColor = System.Drawing.Color.White
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(4, 5)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(85, 36)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Button1"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'lblTitle
        '
        Me.lblTitle._BorderStyle3D = System.Windows.Forms.Border3DStyle.Etched
        Me.lblTitle._GradientColorOne = System.Drawing.Color.WhiteSmoke
        Me.lblTitle._GradientMode = GarroVik.UserControls.EnhancedLabel.GradientModeEnum.HorizontalCenter
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(45, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(375, 35)
        Me.lblTitle.TabIndex = 4
        Me.lblTitle.Text = "Title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FileSelectionDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(434, 320)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.gbGroupBox)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.pbIcon)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileSelectionDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "File Selection"
        Me.TopMost = True
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbGroupBox.ResumeLayout(False)
        Me.gbGroupBox.PerformLayout()
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblTitle As GarroVik.UserControls.EnhancedLabel
    Friend WithEvents pbIcon As System.Windows.Forms.PictureBox
    Friend WithEvents gbGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblZIPFileName As System.Windows.Forms.Label
    Friend WithEvents lblZIPFileTitle As System.Windows.Forms.Label
    Friend WithEvents lbFiles As System.Windows.Forms.ListBox
    Friend WithEvents lblInfo As System.Windows.Forms.Label
End Class
