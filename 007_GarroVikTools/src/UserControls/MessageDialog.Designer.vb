Namespace UserControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MessageDialog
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MessageDialog))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.tbQuestion = New System.Windows.Forms.TextBox
        Me.pbIcon = New System.Windows.Forms.PictureBox
        Me.gbGroupBox = New System.Windows.Forms.GroupBox
        Me.tbAdditionalInfo = New System.Windows.Forms.TextBox
        Me.cbDontShowMessageAgain = New System.Windows.Forms.CheckBox
        Me.lblTitle = New Garrovik.Tools.UserControls.EnhancedLabel
        Me.TableLayoutPanel1.SuspendLayout()
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbGroupBox.SuspendLayout()
        Me.SuspendLayout()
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
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(156, 249)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(279, 46)
        Me.TableLayoutPanel1.TabIndex = 0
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
        'tbQuestion
        '
        Me.tbQuestion.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tbQuestion.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbQuestion.Location = New System.Drawing.Point(6, 13)
        Me.tbQuestion.Multiline = True
        Me.tbQuestion.Name = "tbQuestion"
        Me.tbQuestion.ReadOnly = True
        Me.tbQuestion.Size = New System.Drawing.Size(363, 183)
        Me.tbQuestion.TabIndex = 2
        '
        'pbIcon
        '
        Me.pbIcon.Image = My.Resources.Resources.logo55
        Me.pbIcon.Location = New System.Drawing.Point(8, 10)
        Me.pbIcon.Name = "pbIcon"
        Me.pbIcon.Size = New System.Drawing.Size(32, 32)
        Me.pbIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pbIcon.TabIndex = 3
        Me.pbIcon.TabStop = False
        '
        'gbGroupBox
        '
        Me.gbGroupBox.Controls.Add(Me.tbAdditionalInfo)
        Me.gbGroupBox.Controls.Add(Me.tbQuestion)
        Me.gbGroupBox.Location = New System.Drawing.Point(45, 41)
        Me.gbGroupBox.Name = "gbGroupBox"
        Me.gbGroupBox.Size = New System.Drawing.Size(390, 202)
        Me.gbGroupBox.TabIndex = 4
        Me.gbGroupBox.TabStop = False
        '
        'tbAdditionalInfo
        '
        Me.tbAdditionalInfo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.tbAdditionalInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.tbAdditionalInfo.Location = New System.Drawing.Point(6, 149)
        Me.tbAdditionalInfo.Multiline = True
        Me.tbAdditionalInfo.Name = "tbAdditionalInfo"
        Me.tbAdditionalInfo.ReadOnly = True
        Me.tbAdditionalInfo.Size = New System.Drawing.Size(379, 48)
        Me.tbAdditionalInfo.TabIndex = 5
        '
        'cbDontShowMessageAgain
        '
        Me.cbDontShowMessageAgain.AutoSize = True
        Me.cbDontShowMessageAgain.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cbDontShowMessageAgain.Location = New System.Drawing.Point(45, 251)
        Me.cbDontShowMessageAgain.Name = "cbDontShowMessageAgain"
        Me.cbDontShowMessageAgain.Size = New System.Drawing.Size(95, 16)
        Me.cbDontShowMessageAgain.TabIndex = 5
        Me.cbDontShowMessageAgain.Text = "Don't show again"
        Me.cbDontShowMessageAgain.UseVisualStyleBackColor = True
        Me.cbDontShowMessageAgain.Visible = False
        '
        'lblTitle
        '
        Me.lblTitle._BorderStyle3D = System.Windows.Forms.Border3DStyle.Etched
        Me.lblTitle._GradientColorOne = System.Drawing.Color.WhiteSmoke
        Me.lblTitle._GradientMode = Garrovik.Tools.UserControls.EnhancedLabel.GradientModeEnum.HorizontalCenter
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(45, 9)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(391, 35)
        Me.lblTitle.TabIndex = 1
        Me.lblTitle.Text = "Title"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'MessageDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(444, 302)
        Me.Controls.Add(Me.cbDontShowMessageAgain)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.gbGroupBox)
        Me.Controls.Add(Me.pbIcon)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MessageDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        Me.TableLayoutPanel1.ResumeLayout(False)
        CType(Me.pbIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbGroupBox.ResumeLayout(False)
        Me.gbGroupBox.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents lblTitle As EnhancedLabel
    Friend WithEvents pbIcon As System.Windows.Forms.PictureBox
    Friend WithEvents gbGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents tbAdditionalInfo As System.Windows.Forms.TextBox
    Friend WithEvents cbDontShowMessageAgain As System.Windows.Forms.CheckBox
    Public WithEvents tbQuestion As System.Windows.Forms.TextBox
End Class
End Namespace
