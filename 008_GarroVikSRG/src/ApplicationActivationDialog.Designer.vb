<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ApplicationActivationDialog
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ApplicationActivationDialog))
        Me.imgLDLogo = New System.Windows.Forms.PictureBox()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lblKey2 = New System.Windows.Forms.Label()
        Me.tbKey2 = New System.Windows.Forms.TextBox()
        Me.tbKey1 = New System.Windows.Forms.TextBox()
        Me.lblKey1 = New System.Windows.Forms.Label()
        Me.lblAlert = New System.Windows.Forms.Label()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.llbSendEmail = New System.Windows.Forms.LinkLabel()
        Me.lblTelContact = New System.Windows.Forms.Label()
        Me.gbGetKey = New System.Windows.Forms.GroupBox()
        Me.lblSendEmail = New System.Windows.Forms.Label()
        Me.btnGetActivationKey = New System.Windows.Forms.Button()
        Me.lblActivationWebService = New System.Windows.Forms.Label()
        Me.btnKey1_Copy = New System.Windows.Forms.Button()
        Me.btnKey2_Paste = New System.Windows.Forms.Button()
        Me.btnKey1_Paste = New System.Windows.Forms.Button()
        CType(Me.imgLDLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.gbGetKey.SuspendLayout()
        Me.SuspendLayout()
        '
        'imgLDLogo
        '
        Me.imgLDLogo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imgLDLogo.Image = CType(resources.GetObject("imgLDLogo.Image"), System.Drawing.Image)
        Me.imgLDLogo.Location = New System.Drawing.Point(32, 32)
        Me.imgLDLogo.Name = "imgLDLogo"
        Me.imgLDLogo.Size = New System.Drawing.Size(452, 98)
        Me.imgLDLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.imgLDLogo.TabIndex = 3
        Me.imgLDLogo.TabStop = False
        '
        'lblHeader
        '
        Me.lblHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(32, 143)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(452, 41)
        Me.lblHeader.TabIndex = 11
        Me.lblHeader.Text = "This application needs a valid license to run." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Please contact GARROVIK for support."
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblKey2
        '
        Me.lblKey2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKey2.Location = New System.Drawing.Point(4, 248)
        Me.lblKey2.Name = "lblKey2"
        Me.lblKey2.Size = New System.Drawing.Size(521, 25)
        Me.lblKey2.TabIndex = 10
        Me.lblKey2.Text = "Your request activation key is:"
        Me.lblKey2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblKey2.Visible = False
        '
        'tbKey2
        '
        Me.tbKey2.BackColor = System.Drawing.Color.DarkGray
        Me.tbKey2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbKey2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tbKey2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbKey2.Location = New System.Drawing.Point(156, 278)
        Me.tbKey2.MaxLength = 7
        Me.tbKey2.Name = "tbKey2"
        Me.tbKey2.ReadOnly = True
        Me.tbKey2.Size = New System.Drawing.Size(203, 22)
        Me.tbKey2.TabIndex = 9
        Me.tbKey2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.tbKey2.Visible = False
        '
        'tbKey1
        '
        Me.tbKey1.BackColor = System.Drawing.Color.Orange
        Me.tbKey1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.tbKey1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.tbKey1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbKey1.Location = New System.Drawing.Point(156, 215)
        Me.tbKey1.MaxLength = 12
        Me.tbKey1.Name = "tbKey1"
        Me.tbKey1.Size = New System.Drawing.Size(203, 22)
        Me.tbKey1.TabIndex = 9
        Me.tbKey1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblKey1
        '
        Me.lblKey1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblKey1.Location = New System.Drawing.Point(2, 186)
        Me.lblKey1.Name = "lblKey1"
        Me.lblKey1.Size = New System.Drawing.Size(524, 25)
        Me.lblKey1.TabIndex = 10
        Me.lblKey1.Text = "Please enter your product key:"
        Me.lblKey1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblAlert
        '
        Me.lblAlert.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAlert.ForeColor = System.Drawing.Color.Red
        Me.lblAlert.Location = New System.Drawing.Point(-1, 467)
        Me.lblAlert.Name = "lblAlert"
        Me.lblAlert.Size = New System.Drawing.Size(527, 38)
        Me.lblAlert.TabIndex = 10
        Me.lblAlert.Text = "Please enter your product key!"
        Me.lblAlert.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblAlert.Visible = False
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel2.ColumnCount = 2
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.btnOK, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.btnCancel, 1, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(168, 418)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 1
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(179, 47)
        Me.TableLayoutPanel2.TabIndex = 18
        '
        'btnOK
        '
        Me.btnOK.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnOK.BackColor = System.Drawing.Color.White
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnOK.Location = New System.Drawing.Point(3, 6)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(83, 34)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnCancel.BackColor = System.Drawing.Color.White
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(92, 6)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(84, 34)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'llbSendEmail
        '
        Me.llbSendEmail.AutoSize = True
        Me.llbSendEmail.Location = New System.Drawing.Point(9, 50)
        Me.llbSendEmail.Name = "llbSendEmail"
        Me.llbSendEmail.Size = New System.Drawing.Size(32, 13)
        Me.llbSendEmail.TabIndex = 20
        Me.llbSendEmail.TabStop = True
        Me.llbSendEmail.Text = "Email"
        Me.llbSendEmail.Visible = False
        '
        'lblTelContact
        '
        Me.lblTelContact.AutoSize = True
        Me.lblTelContact.Location = New System.Drawing.Point(101, 77)
        Me.lblTelContact.Name = "lblTelContact"
        Me.lblTelContact.Size = New System.Drawing.Size(319, 13)
        Me.lblTelContact.TabIndex = 22
        Me.lblTelContact.Text = "or feel free to contact your GARROVIK contact person via phone"
        Me.lblTelContact.Visible = False
        '
        'gbGetKey
        '
        Me.gbGetKey.Controls.Add(Me.lblSendEmail)
        Me.gbGetKey.Controls.Add(Me.lblTelContact)
        Me.gbGetKey.Controls.Add(Me.llbSendEmail)
        Me.gbGetKey.Controls.Add(Me.btnGetActivationKey)
        Me.gbGetKey.Controls.Add(Me.lblActivationWebService)
        Me.gbGetKey.Location = New System.Drawing.Point(32, 312)
        Me.gbGetKey.Name = "gbGetKey"
        Me.gbGetKey.Size = New System.Drawing.Size(452, 98)
        Me.gbGetKey.TabIndex = 23
        Me.gbGetKey.TabStop = False
        Me.gbGetKey.Text = "Your options to get your software activation key:"
        Me.gbGetKey.Visible = False
        '
        'lblSendEmail
        '
        Me.lblSendEmail.AutoSize = True
        Me.lblSendEmail.Location = New System.Drawing.Point(93, 50)
        Me.lblSendEmail.Name = "lblSendEmail"
        Me.lblSendEmail.Size = New System.Drawing.Size(210, 13)
        Me.lblSendEmail.TabIndex = 22
        Me.lblSendEmail.Text = "...to send an email with required information"
        Me.lblSendEmail.Visible = False
        '
        'btnGetActivationKey
        '
        Me.btnGetActivationKey.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.btnGetActivationKey.BackColor = System.Drawing.Color.White
        Me.btnGetActivationKey.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnGetActivationKey.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnGetActivationKey.Location = New System.Drawing.Point(10, 19)
        Me.btnGetActivationKey.Name = "btnGetActivationKey"
        Me.btnGetActivationKey.Size = New System.Drawing.Size(70, 24)
        Me.btnGetActivationKey.TabIndex = 0
        Me.btnGetActivationKey.Text = "Get Key"
        Me.btnGetActivationKey.UseVisualStyleBackColor = False
        Me.btnGetActivationKey.Visible = False
        '
        'lblActivationWebService
        '
        Me.lblActivationWebService.AutoSize = True
        Me.lblActivationWebService.Location = New System.Drawing.Point(93, 24)
        Me.lblActivationWebService.Name = "lblActivationWebService"
        Me.lblActivationWebService.Size = New System.Drawing.Size(305, 13)
        Me.lblActivationWebService.TabIndex = 22
        Me.lblActivationWebService.Text = "...via GARROVIK web service (internet connection necessary)"
        Me.lblActivationWebService.Visible = False
        '
        'btnKey1_Copy
        '
        Me.btnKey1_Copy.BackColor = System.Drawing.Color.White
        Me.btnKey1_Copy.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnKey1_Copy.ForeColor = System.Drawing.Color.Black
        Me.btnKey1_Copy.Location = New System.Drawing.Point(366, 215)
        Me.btnKey1_Copy.Margin = New System.Windows.Forms.Padding(4)
        Me.btnKey1_Copy.Name = "btnKey1_Copy"
        Me.btnKey1_Copy.Size = New System.Drawing.Size(52, 22)
        Me.btnKey1_Copy.TabIndex = 24
        Me.btnKey1_Copy.Text = "Copy"
        Me.btnKey1_Copy.UseVisualStyleBackColor = False
        Me.btnKey1_Copy.Visible = False
        '
        'btnKey2_Paste
        '
        Me.btnKey2_Paste.BackColor = System.Drawing.Color.White
        Me.btnKey2_Paste.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnKey2_Paste.ForeColor = System.Drawing.Color.Black
        Me.btnKey2_Paste.Location = New System.Drawing.Point(366, 278)
        Me.btnKey2_Paste.Margin = New System.Windows.Forms.Padding(4)
        Me.btnKey2_Paste.Name = "btnKey2_Paste"
        Me.btnKey2_Paste.Size = New System.Drawing.Size(52, 22)
        Me.btnKey2_Paste.TabIndex = 25
        Me.btnKey2_Paste.Text = "Paste"
        Me.btnKey2_Paste.UseVisualStyleBackColor = False
        Me.btnKey2_Paste.Visible = False
        '
        'btnKey1_Paste
        '
        Me.btnKey1_Paste.BackColor = System.Drawing.Color.White
        Me.btnKey1_Paste.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnKey1_Paste.ForeColor = System.Drawing.Color.Black
        Me.btnKey1_Paste.Location = New System.Drawing.Point(366, 215)
        Me.btnKey1_Paste.Margin = New System.Windows.Forms.Padding(4)
        Me.btnKey1_Paste.Name = "btnKey1_Paste"
        Me.btnKey1_Paste.Size = New System.Drawing.Size(52, 22)
        Me.btnKey1_Paste.TabIndex = 26
        Me.btnKey1_Paste.Text = "Paste"
        Me.btnKey1_Paste.UseVisualStyleBackColor = False
        Me.btnKey1_Paste.Visible = False
        '
        'ApplicationActivationDialog
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(524, 505)
        Me.Controls.Add(Me.btnKey1_Copy)
        Me.Controls.Add(Me.btnKey1_Paste)
        Me.Controls.Add(Me.btnKey2_Paste)
        Me.Controls.Add(Me.gbGetKey)
        Me.Controls.Add(Me.TableLayoutPanel2)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.lblKey1)
        Me.Controls.Add(Me.lblAlert)
        Me.Controls.Add(Me.lblKey2)
        Me.Controls.Add(Me.tbKey1)
        Me.Controls.Add(Me.tbKey2)
        Me.Controls.Add(Me.imgLDLogo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ApplicationActivationDialog"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Application Activation"
        CType(Me.imgLDLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.gbGetKey.ResumeLayout(False)
        Me.gbGetKey.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents imgLDLogo As PictureBox
    Friend WithEvents lblHeader As Label
    Friend WithEvents lblKey2 As Label
    Friend WithEvents tbKey2 As TextBox
    Friend WithEvents tbKey1 As TextBox
    Friend WithEvents lblKey1 As Label
    Friend WithEvents lblAlert As Label
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents btnOK As Button
    Friend WithEvents btnCancel As Button
    Friend WithEvents llbSendEmail As LinkLabel
    Friend WithEvents lblTelContact As Label
    Friend WithEvents gbGetKey As GroupBox
    Friend WithEvents btnGetActivationKey As Button
    Friend WithEvents lblActivationWebService As Label
    Friend WithEvents lblSendEmail As Label
    Friend WithEvents btnKey1_Copy As Button
    Friend WithEvents btnKey2_Paste As Button
    Friend WithEvents btnKey1_Paste As Button
End Class
