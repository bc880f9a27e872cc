''' <summary>
''' Guides the user through a two-step license activation. In the request role, a 12-character
''' product key is handed to the activation object, which computes a request key, and the dialog
''' then switches itself into the activation role. In the activation role, the request key is shown
''' read-only and an 8-character activation key is accepted, either typed in or fetched from the web
''' service. The dialog closes with OK only once checkSoftwareActivationKey returns 0.
''' setFormSettings must run before the dialog is shown, because it stores the role and the
''' activation object that every button handler reads, and the caller's activation object receives
''' ProductKey and ActivationKey as side effects.
''' </summary>
Public Class ApplicationActivationDialog

    ''' <summary>
    ''' Activation object supplied by setFormSettings and shared with the caller: ProductKey and
    ''' ActivationKey are written to it, and RequestKey is read back from it after
    ''' calcSoftwareRequestKey.
    ''' </summary>
    Private _oSWActivation As clsSoftwareActivation
    ''' <summary>
    ''' Current role; it decides which branch btnOK_Click takes, and btnOK_Click switches it to the
    ''' activation role after a request key is generated.
    ''' </summary>
    Private _oRole As enActivationFormFunction
    Private _strProductKey As String = ""

    ''' <summary>
    ''' Created anew on each Get Key click and kept as a field so that FormClosing can abort an
    ''' outstanding call.
    ''' </summary>
    Private oWS As clsActivationWebService
    Private _strActivationWebServiceURL As String = ""

    ''' <summary>
    ''' Fills every caption with localized text, falling back to the English literal;
    ''' setFormSettings later overwrites several of these, including the alert text and the key
    ''' labels.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        TopMost = True
        lblHeader.Text = CultureSettings.getRMAStringSafe("RegistrationValidLicenceNeededString", "This application needs a valid license to run." & Chr(13) & Chr(10) & "Please contact GARROVIK for support.")
        lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString", "Please enter your product key:")
        lblKey2.Text = CultureSettings.getRMAStringSafe("RegistrationYourRequestActivationKeyString", "Your request activation key is:")
        gbGetKey.Text = CultureSettings.getRMAStringSafe("RegistrationOptionsSoftwareActivationKeyString", "Your options to get your software activation key:")
        lblActivationWebService.Text = CultureSettings.getRMAStringSafe("RegistrationViaWebServiceString", "...via GARROVIK web service (internet connection necessary)")
        lblSendEmail.Text = CultureSettings.getRMAStringSafe("RegistrationViaEmailString", "...to send an email with required information")
        lblTelContact.Text = CultureSettings.getRMAStringSafe("RegistrationViaPhoneString", "or feel free to contact your GARROVIK contact person via phone")
        lblAlert.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString2", "Please enter your product key!")
        btnGetActivationKey.Text = CultureSettings.getRMAStringSafe("RegistrationButtonGetKeyString", "Get Key")
        btnOK.Text = CultureSettings.getRMAStringSafe("RegistrationButtonOKString", "OK")
        btnCancel.Text = CultureSettings.getRMAStringSafe("RegistrationButtonCancelString", "Cancel")
    End Sub

    Private Sub ApplicationActivationDialog_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Errors from Abort are swallowed so that closing can never be blocked, and a fixed 250 ms
    ''' pause follows in every case, even when no web service was ever created.
    ''' </summary>
    Private Sub ApplicationActivationDialog_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '' Make sure web service thread is terminated when form is closing
        Try
            If (Not oWS Is Nothing) Then
                oWS.Abort()
            End If
        Catch ex As Exception
            ' Ignore any errors
        End Try
        System.Threading.Thread.Sleep(250)
    End Sub

    ''' <summary>
    ''' Also called by btnOK_Click with the same object and URL to move from the request role to the
    ''' activation role. The MaxLength values match the exact-length checks in btnOK_Click (12 and
    ''' 8), so the user cannot type past the accepted length; 16 only bounds the displayed request
    ''' key.
    ''' </summary>
    Public Sub setFormSettings(oRole As enActivationFormFunction, ByRef oSWActivation As clsSoftwareActivation, strActivationWebServiceURL As String)
        _oRole = oRole
        _oSWActivation = oSWActivation
        _strActivationWebServiceURL = strActivationWebServiceURL

        lblAlert.Visible = False
        lblAlert.Text = ""

        Me.Text = CultureSettings.getRMAStringSafe("RegistrationTitleString", "Application Activation Dialog")

        Select Case oRole
            Case enActivationFormFunction.ApplicationRequestKeyDialog
                lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString", "Please enter your product key:")
                lblKey1.Visible = True
                tbKey1.Text = ""
                tbKey1.MaxLength = 12
                Call setTextbox(tbKey1, True, True)
                lblKey2.Text = ""
                lblKey2.Visible = False
                tbKey2.Text = ""
                Call setTextbox(tbKey2, False, False)
                btnGetActivationKey.Visible = False
                gbGetKey.Visible = False
                llbSendEmail.Visible = False
                lblSendEmail.Visible = False
                lblActivationWebService.Visible = False
                lblTelContact.Visible = False
            Case enActivationFormFunction.ApplicationActivationKeyDialog
                lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationYourRequestActivationKeyString", "Your request activation key is:")
                lblKey1.Visible = True
                ' Read-only display of the key that calcSoftwareRequestKey produced during the
                ' request step.
                tbKey1.Text = _oSWActivation.RequestKey
                tbKey1.MaxLength = 16
                Call setTextbox(tbKey1, False, True)
                lblKey2.Text = CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKeyString", "Please enter your software activation key here:")
                lblKey2.Visible = True
                tbKey2.Text = ""
                tbKey2.MaxLength = 8
                Call setTextbox(tbKey2, True, True)
                btnGetActivationKey.Visible = True
                btnGetActivationKey.Enabled = True
                gbGetKey.Visible = True
                llbSendEmail.Visible = True
                lblSendEmail.Visible = True
                lblActivationWebService.Visible = True
                lblTelContact.Visible = True
        End Select
    End Sub

    ''' <summary>
    ''' Editable boxes are painted orange and locked ones dark gray; ReadOnly is used instead of
    ''' Enabled, so a locked key such as the request key can still be selected and copied.
    ''' </summary>
    Private Sub setTextbox(ByRef tb As TextBox, bEnable As Boolean, bVisible As Boolean)
        tb.ReadOnly = Not bEnable
        tb.Visible = bVisible
        If (bEnable) Then
            tb.BackColor = Color.Orange
        Else
            tb.BackColor = Color.DarkGray
        End If
    End Sub

    Private Shared ReadOnly Property CultureSettings() As clsCultureSettings
        Get
            Return clsCultureSettings.getInstance
        End Get
    End Property

    Public Property ProductKey() As String
        Get
            Return Me._strProductKey
        End Get
        Set(ByVal Value As String)
            Me._strProductKey = Value
        End Set
    End Property

    ''' <summary>
    ''' An empty string hides the label. Update forces an immediate repaint so the message is
    ''' visible before any blocking call that follows on the UI thread.
    ''' </summary>
    Private Sub setAlert(strAlertText As String)
        lblAlert.Text = strAlertText
        lblAlert.Visible = strAlertText <> ""
        Me.Update()
    End Sub

    ''' <summary>
    ''' Calls the web service synchronously on the UI thread with the request key. The six known
    ''' codes ERR_80 to ERR_85 each show a message and leave. Any other reply is accepted only if it
    ''' is exactly 8 characters; for example, a 10-character reply produces the "enter your key (8
    ''' digits)" alert. A valid reply is stored and checked, and on success the handler disables
    ''' itself and triggers OK.
    ''' </summary>
    Private Sub btnGetActivationKey_Click(sender As System.Object, e As System.EventArgs) Handles btnGetActivationKey.Click
        Dim iRet As Integer = 0
        Dim strActivationKey As String = ""

        setAlert(CultureSettings.getRMAStringSafe("RegistrationWaitSoftwareActivationKeyString", "Please wait while getting your software activation key..."))
        ' The wait message has already been painted by setAlert, so the user sees it during this
        ' pause and the blocking call that follows.
        Threading.Thread.Sleep(250)

        Try
            oWS = New clsActivationWebService
            strActivationKey = oWS.activate(tbKey1.Text, "")

            Select Case strActivationKey
                Case "ERR_80"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError80NotEnoughLicencesString", "Not enough licenses available - please contact GARROVIK"))
                    Exit Sub
                Case "ERR_81"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError81NoConnectionWebServiceString", "Not successful - no internet connection to web service") & " (ERR_81)")
                    Exit Sub
                Case "ERR_82"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError82RAKInvalidString", "Request activation key could not be verified") & " (ERR_82-INVRAK)")
                    Exit Sub
                Case "ERR_83"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError83RAKCIDInvalidString", "Request activation key could not be verified") & " (ERR_83-CID)")
                    Exit Sub
                Case "ERR_84"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError84RAKPIDInvalidString", "Request activation key could not be verified") & " (ERR_84-PID)")
                    Exit Sub
                Case "ERR_85"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError85RAKGeneralErrorInvalidString", "Request activation key could not be verified") & " (ERR_85-UNDEF)")
                    Exit Sub
            End Select
            If (strActivationKey <> "") And (strActivationKey.Length = 8) Then
                _oSWActivation.ActivationKey = strActivationKey
                tbKey2.Text = strActivationKey
                iRet = _oSWActivation.checkSoftwareActivationKey
                If iRet = 0 Then
                    setAlert("")
                    btnGetActivationKey.Enabled = False
                    ' Runs btnOK_Click in the activation role, which re-reads tbKey2, checks the
                    ' key a second time and closes the dialog with DialogResult.OK.
                    btnOK.PerformClick()
                Else
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidSoftwareActivationKeyString", "Your software activation key is not valid!"))
                End If
            Else
                setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKey2String", "Please enter your software activation key!") & " (" & 8 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
            End If
        Catch ex As Exception
            ' Any exception, including a network failure inside activate, ends up here; the dialog
            ' stays open so the user can retry or type the key manually.
            setAlert(CultureSettings.getRMAStringSafe("RegistrationErrorGettingActivationKeyString", "Error while getting Activation Key") & vbNewLine & CultureSettings.getRMAStringSafe("RegistrationCheckInternetFirewallString", "Please check your internet connection/firewall settings"))
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Cancel is reported to the caller through DialogResult; no state on the activation object is
    ''' reset.
    ''' </summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Request role: a 12-character entry is stored in both the activation object and ProductKey,
    ''' and a request key is computed, where 0 means success. Activation role: an 8-character entry
    ''' is checked, and only a result of 0 closes the dialog. Wrong lengths never reach the
    ''' activation object.
    ''' </summary>
    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Dim iRet As Integer = 0

        Select Case _oRole
            Case enActivationFormFunction.ApplicationRequestKeyDialog
                If (tbKey1.Text <> "") And (tbKey1.Text.Length = 12) Then
                    _oSWActivation.ProductKey = tbKey1.Text
                    Me.ProductKey = tbKey1.Text
                    ' The wait cursor and alert bracket calcSoftwareRequestKey because it blocks
                    ' the UI thread.
                    Cursor.Current = Cursors.WaitCursor
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationWaitSoftwareRequestKeyString", "Please wait while generating your software request key..."))
                    Me.Update()
                    iRet = _oSWActivation.calcSoftwareRequestKey
                    setAlert("")
                    Cursor.Current = Cursors.Default
                    If iRet = 0 Then
                        setAlert("")
                        ' Re-running setFormSettings swaps the layout in place, so tbKey1 now
                        ' shows the freshly computed RequestKey and tbKey2 opens for the
                        ' activation key.
                        Call setFormSettings(enActivationFormFunction.ApplicationActivationKeyDialog, _oSWActivation, _strActivationWebServiceURL)
                    Else
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidProductKeyString", "Your product key is not valid!"))
                    End If
                Else
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString2", "Please enter your product key!") & " (" & 12 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                End If
            Case enActivationFormFunction.ApplicationActivationKeyDialog
                If (tbKey2.Text <> "") And (tbKey2.Text.Length = 8) Then
                    _oSWActivation.ActivationKey = tbKey2.Text
                    iRet = _oSWActivation.checkSoftwareActivationKey
                    If iRet = 0 Then
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
                        Me.Close()
                    Else
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidSoftwareActivationKeyString", "Your software activation key is not valid!"))
                    End If
                Else
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKey2String", "Please enter your software activation key!") & " (" & 8 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                End If
        End Select
        Exit Sub
    End Sub

    ''' <summary>
    ''' Builds a mailto URI whose body carries the product key and request key, the two values
    ''' needed to issue an activation key; %0A encodes a line break inside the URI. Process.Start
    ''' passes it to the default mail handler, and any failure is ignored, leaving the phone contact
    ''' as the fallback.
    ''' </summary>
    Private Sub llbSendEmail_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbSendEmail.LinkClicked

        Dim strBody As String
        Dim strMailTo As String

        '' Create new email
        strBody = "This email is sent by customer to get a personalized Software Activation Key for GARROVIK ConfigTool:%0A%0AProduct Key: " & _oSWActivation.ProductKey & "%0A%0ARequest Activation Key: " & _oSWActivation.RequestKey & "%0A%0A"
        strMailTo = "mailto:activation@licensing.example?subject='Customer Request to obtain a Software Activation Key for GARROVIK ConfigTool'&body=" & strBody

        Try
            System.Diagnostics.Process.Start(strMailTo)
        Catch ex As Exception
            ' Ignoring email error ;-)
        End Try
    End Sub

End Class
