''' <summary>
''' Shows the product key the application is registered with. After a new activation it shows the
''' restart alert; for an application that was already registered it offers to enter a new license
''' (DeLicensingRequested).
''' </summary>
Public Class ApplicationRegisteredAppDialog
    Inherits System.Windows.Forms.Form

    Friend WithEvents lblHeader As Label
    Friend WithEvents tbProductKey As TextBox
    Friend WithEvents lblAlert As Label
    Friend WithEvents btnOK As Button
    Friend WithEvents btnDeLicense As Button

    Private _bDeLicensingRequested As Boolean = False

    Private Shared ReadOnly Property CultureSettings As clsCultureSettings
        Get
            Return clsCultureSettings.GetInstance
        End Get
    End Property

    Public Sub New(ByVal bAlreadyRegistered As Boolean)
        InitializeComponent()
        Me.TopMost = True
        Me.Text = CultureSettings.getRMAStringSafe("RegistrationTitleString", "Application Activation Dialog")
        Me.lblHeader.Text = CultureSettings.getRMAStringSafe("RegistrationRegisteredWithProductKeyString", "This application is registered with the product key:")
        Me.btnOK.Text = CultureSettings.getRMAStringSafe("RegistrationButtonOKString", "OK")
        Me.btnDeLicense.Text = CultureSettings.getRMAStringSafe("RegistrationButtonNewLicenseString", "New license...")
        ' Only an application that was registered before can ask for a new license here.
        Me.btnDeLicense.Visible = bAlreadyRegistered
    End Sub

    Public ReadOnly Property DeLicensingRequested As Boolean
        Get
            Return _bDeLicensingRequested
        End Get
    End Property

    Public Sub showRestartAlert()
        lblAlert.Text = CultureSettings.getRMAStringSafe("RegistrationRestartAlertString", "Your license is activated. Please restart the application.")
        lblAlert.Visible = True
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnDeLicense_Click(sender As Object, e As EventArgs) Handles btnDeLicense.Click
        _bDeLicensingRequested = True
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub InitializeComponent()
        Me.lblHeader = New Label With {.Location = New Point(12, 15), .Size = New Size(400, 20), .TextAlign = ContentAlignment.MiddleCenter}
        Me.tbProductKey = New TextBox With {.Location = New Point(106, 42), .Size = New Size(212, 22), .ReadOnly = True, .BackColor = Color.DarkGray,
                                            .TextAlign = HorizontalAlignment.Center, .BorderStyle = BorderStyle.FixedSingle}
        Me.lblAlert = New Label With {.Location = New Point(12, 72), .Size = New Size(400, 36), .ForeColor = Color.Red, .TextAlign = ContentAlignment.MiddleCenter, .Visible = False}
        Me.btnOK = New Button With {.Location = New Point(318, 116), .Size = New Size(94, 26)}
        Me.btnDeLicense = New Button With {.Location = New Point(12, 116), .Size = New Size(140, 26)}
        Me.ClientSize = New Size(424, 154)
        Me.FormBorderStyle = FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = FormStartPosition.CenterScreen
        Me.AcceptButton = Me.btnOK
        Me.Controls.AddRange(New Control() {Me.lblHeader, Me.tbProductKey, Me.lblAlert, Me.btnOK, Me.btnDeLicense})
    End Sub
End Class
