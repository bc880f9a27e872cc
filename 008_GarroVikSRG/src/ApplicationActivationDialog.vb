' Runs a two-stage licensing dialog over one shared clsSoftwareActivation object. In the
' product-key stage the user enters a 12-character hex key. OK checks its length, tests it against
' AllowedProducts, has the activation object compute a request key, and then re-runs
' setFormSettings to switch the same form into the activation-key stage. There the request key is
' shown read-only, and the user types, pastes or fetches an 8-character activation key through a
' SOAP web service. A key the activation object accepts closes the dialog with DialogResult.OK.
' Every handler branches on _oRole, and all alerts go through setAlert, which marshals the update
' onto the label's thread.
Imports System.Threading
Imports GarroVik.Tools2
Imports GarroVik.Tools2.Utilities

''' Master dialog for appilation activation
Public Class ApplicationActivationDialog

    ''' <summary>
    ''' Shared activation state: the dialog writes ProductKey and ActivationKey into it and reads
    ''' RequestKey back, so the caller sees the results through the same object it passed in.
    ''' </summary>
    Private _oSWActivation As clsSoftwareActivation
    ''' <summary>
    ''' Current stage of the dialog. It changes only in setFormSettings, and OK, paste, copy, key
    ''' filtering and the alert wording all branch on it.
    ''' </summary>
    Private _oRole As enActivationFormFunction
    Private Shared ReadOnly Property CultureSettings As clsCultureSettings
        Get
            ' All visible texts come from this shared instance through getRMAStringSafe, with the
            ' English second argument as the fallback text.
            Return clsCultureSettings.GetInstance
        End Get
    End Property

    '' User defined data
    Private _strProductKey As String = ""
    ''' <summary>
    ''' Kept so that the switch to the activation-key stage can pass the same URL back into
    ''' setFormSettings.
    ''' </summary>
    Private _strActivationWebServiceURL As String = ""
    ''' <summary>
    ''' An empty list means no product restriction, because checkProductLimitations returns True
    ''' when there are no entries.
    ''' </summary>
    Private Property AllowedProducts As New List(Of enLDProducts)


    Private Sub ApplicationActivationDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub


    ''' <summary>
    ''' Shows a dialog with one(1) textbox only for licensing
    ''' </summary>
    Public Sub New(lstAllowedProducts As List(Of enLDProducts), ByRef oSWActivation As clsSoftwareActivation, strActivationWebServiceURL As String)
        ' Chains to the role constructor in the product-key stage and only then stores the allowed
        ' list. That order works because the list is read only when OK is clicked.
        Me.New(enActivationFormFunction.ApplicationProductKeyDialog, oSWActivation, strActivationWebServiceURL)
        Me.AllowedProducts = lstAllowedProducts

    End Sub
    ''' <summary>
    ''' Callers may start directly in the activation-key stage. setFormSettings then reads
    ''' oSWActivation.RequestKey at once, so the object must be set and already hold its request
    ''' key.
    ''' </summary>
    Public Sub New(oRole As enActivationFormFunction, ByRef oSWActivation As clsSoftwareActivation, strActivationWebServiceURL As String)

        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.TopMost = True
        ' These texts are set first, and setFormSettings then overwrites lblKey1, lblKey2 and the
        ' title to suit the role.
        Me.lblHeader.Text = CultureSettings.getRMAStringSafe("RegistrationValidLicenceNeededString", "This application needs a valid license to run." & vbCrLf & "Please contact GARROVIK for support.")
        Me.lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString", "Please enter your product key:")
        Me.lblKey2.Text = CultureSettings.getRMAStringSafe("RegistrationYourRequestActivationKeyString", "Your request activation key is:")
        Me.gbGetKey.Text = CultureSettings.getRMAStringSafe("RegistrationOptionsSoftwareActivationKeyString", "Your options to get your software activation key:")
        Me.lblActivationWebService.Text = CultureSettings.getRMAStringSafe("RegistrationViaWebServiceString", "...via GARROVIK web service (internet connection necessary)")
        Me.lblSendEmail.Text = CultureSettings.getRMAStringSafe("RegistrationViaEmailString", "...to send an email with required information")
        Me.lblTelContact.Text = CultureSettings.getRMAStringSafe("RegistrationViaPhoneString", "or feel free to contact your GARROVIK contact person via phone")
        Me.lblAlert.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString2", "Please enter your product key!")
        Me.btnGetActivationKey.Text = CultureSettings.getRMAStringSafe("RegistrationButtonGetKeyString", "Get Key")
        Me.btnOK.Text = CultureSettings.getRMAStringSafe("RegistrationButtonOKString", "OK")
        Me.btnCancel.Text = CultureSettings.getRMAStringSafe("RegistrationButtonCancelString", "Cancel")

        ' Runs last so that the role-specific visibility, lengths and texts take precedence over
        ' the defaults above.
        setFormSettings(oRole, oSWActivation, strActivationWebServiceURL)

    End Sub

    ''' <summary>
    ''' Filled by OK in the product-key stage, so the caller can read the entered key after the
    ''' dialog closes.
    ''' </summary>
    Public Property ProductKey As String
        Get
            Return _strProductKey
        End Get
        Set(value As String)
            _strProductKey = value
        End Set
    End Property

    Private Sub setAlert(strAlertText As String)
        ' Invoke runs the update on the thread that owns the label. The web-service handler
        ' resumes after ConfigureAwait(False) and may not be on the UI thread. An empty text hides
        ' the label, and Update repaints at once so a wait message shows before blocking work
        ' starts.
        lblAlert.Invoke(New Action(Sub()
                                       lblAlert.Text = strAlertText
                                       lblAlert.Visible = (strAlertText <> "")
                                       Me.Update()
                                   End Sub))
    End Sub
    Private Sub ApplicationActivationDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    '########################################################################################################
    '   Wizard Routines
    '########################################################################################################
    Private Sub setFormSettings(oRole As enActivationFormFunction, ByRef oSWActivation As clsSoftwareActivation, strActivationWebServiceURL As String)
        ' Stores the arguments for the later handlers, so that a stage switch fully replaces the
        ' role, the activation object and the URL.
        _oRole = oRole
        _oSWActivation = oSWActivation
        _strActivationWebServiceURL = strActivationWebServiceURL

        ' Any alert is cleared at each stage change.
        Me.lblAlert.Visible = False
        Me.lblAlert.Text = ""
        Me.Text = CultureSettings.getRMAStringSafe("RegistrationTitleString", "Application Activation Dialog")

        Select Case oRole
            Case enActivationFormFunction.ApplicationProductKeyDialog
                Me.lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString", "Please enter your product key:")
                Me.lblKey1.Visible = True
                Me.btnKey1_Copy.Visible = False
                Me.btnKey1_Paste.Visible = True
                Me.tbKey1.Text = ""
                ' A product key is 12 characters. This matches the length test in btnOK_Click and
                ' the truncation in both paste paths.
                Me.tbKey1.MaxLength = 12
                ' The box is editable and visible, and orange marks it as the field to fill.
                setTextbox(Me.tbKey1, True, True)

                Me.lblKey2.Text = ""
                Me.lblKey2.Visible = False
                Me.btnKey2_Paste.Visible = False
                Me.tbKey2.Text = ""
                ' The second box stays hidden and read-only during the product-key stage.
                setTextbox(Me.tbKey2, False, False)
                Me.btnGetActivationKey.Visible = False
                Me.gbGetKey.Visible = False
                Me.llbSendEmail.Visible = False
                Me.lblSendEmail.Visible = False
                Me.lblActivationWebService.Visible = False
                Me.lblTelContact.Visible = False
            Case enActivationFormFunction.ApplicationActivationKeyDialog
                Me.lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationYourRequestActivationKeyString", "Your request activation key is:")
                Me.lblKey1.Visible = True
                Me.btnKey1_Copy.Visible = True
                Me.btnKey1_Paste.Visible = False
                ' The request key, produced by calcSoftwareRequestKey in the product-key stage, is
                ' shown read-only so the user can copy it. MaxLength only limits typing, not this
                ' assignment.
                Me.tbKey1.Text = Me._oSWActivation.RequestKey
                Me.tbKey1.MaxLength = 16
                setTextbox(Me.tbKey1, False, True)

                Me.lblKey2.Text = CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKeyString", "Please enter your software activation key here:")
                Me.lblKey2.Visible = True
                Me.btnKey2_Paste.Visible = True
                Me.tbKey2.Text = ""
                ' An activation key is 8 characters. This matches the OK check and the check on
                ' the web-service result.
                Me.tbKey2.MaxLength = 8
                setTextbox(Me.tbKey2, True, True)
                Me.btnGetActivationKey.Visible = True
                Me.btnGetActivationKey.Enabled = True
                Me.gbGetKey.Visible = True
                Me.llbSendEmail.Visible = True
                Me.lblSendEmail.Visible = True
                Me.lblActivationWebService.Visible = True
                Me.lblTelContact.Visible = True

        End Select
    End Sub

    ''' <summary>
    ''' Uses ReadOnly rather than Enabled, so a locked box can still be selected and copied from.
    ''' Orange marks editable boxes and dark gray marks locked ones.
    ''' </summary>
    Private Sub setTextbox(ByRef tb As TextBox, bEnable As Boolean, bVisible As Boolean)
        tb.ReadOnly = Not bEnable
        tb.Visible = bVisible

        If bEnable Then
            tb.BackColor = Color.Orange
        Else
            tb.BackColor = Color.DarkGray
        End If
    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' DialogResult is set explicitly, so the caller sees Cancel whatever way Close is reached.
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    '########################################################################################################
    '   OK-Button
    '########################################################################################################
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Select Case _oRole
            Case enActivationFormFunction.ApplicationProductKeyDialog
                ' A length of 12 already implies the text is not empty. The characters are not
                ' re-checked here, because typing and pasting are filtered by the KeyPress and
                ' paste handlers.
                If tbKey1.Text <> "" And tbKey1.Text.Length = 12 Then
                    ' The key is stored on the activation object and on ProductKey before the
                    ' product limits are checked.
                    _oSWActivation.ProductKey = tbKey1.Text
                    Me.ProductKey = tbKey1.Text

                    If checkProductLimitations(Me.ProductKey) Then
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationWaitSoftwareRequestKeyString", "Please wait while generating your software request key..."))

                        Me.Update()
                        ' Runs synchronously on the UI thread, which is why the wait cursor and
                        ' alert are shown first. A result of 0 means success, and any other value
                        ' is reported as an invalid product key.
                        Dim iResult As Integer = _oSWActivation.calcSoftwareRequestKey()
                        setAlert("")
                        System.Windows.Forms.Cursor.Current = Cursors.Default
                        If iResult = 0 Then
                            setAlert("")
                            ' The dialog stays open and is reconfigured in place for the
                            ' activation-key stage, reusing the same activation object and URL.
                            setFormSettings(enActivationFormFunction.ApplicationActivationKeyDialog, _oSWActivation, _strActivationWebServiceURL)
                        Else
                            setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidProductKeyString", "Your product key is not valid!"))
                        End If
                    Else
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationUnsupportedProductKeyString", "Your product key is not supported!"))
                    End If

                Else
                    ' The message appends the expected length, for example "Please enter your
                    ' product key! (12 digits)".
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString2", "Please enter your product key!") & " (" & 12 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                End If
            Case enActivationFormFunction.ApplicationActivationKeyDialog
                If tbKey2.Text <> "" And tbKey2.Text.Length = 8 Then
                    _oSWActivation.ActivationKey = tbKey2.Text
                    ' A result of 0 from checkSoftwareActivationKey is the only way, here or
                    ' through the web service's PerformClick, that the dialog closes with OK.
                    If _oSWActivation.checkSoftwareActivationKey() = 0 Then
                        DialogResult = DialogResult.OK
                        Me.Close()
                    Else
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidSoftwareActivationKeyString", "Your software activation key is not valid!"))
                    End If
                Else
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKey2String", "Please enter your software activation key!") & " (" & 8 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Returns True when no allowed list is set. Otherwise the key must pass checkProductKey, and
    ''' the section name it reports is read as a hex number and looked up in AllowedProducts. For
    ''' example, section "1A" becomes "&amp;H1A", which is 26, and the key is allowed only if the
    ''' list contains the enum value 26. An invalid key or an unparsable section returns False.
    ''' </summary>
    Private Function checkProductLimitations(sProductKey As String) As Boolean
        ' With a Nothing list the comparison yields Nothing, which If treats as False, so a
        ' missing list also means no restriction.
        If AllowedProducts?.Count > 0 Then
            Dim sSectionName As String = ""
            Dim sCustomerInfo As String = ""
            Dim bKeyValid = _oSWActivation.checkProductKey(sProductKey, sCustomerInfo, sSectionName)

            If bKeyValid Then
                Dim bProductTypeAllowed As Boolean = False
                Try
                    ' CInt of "&H" plus the section name parses it as hexadecimal. An empty or
                    ' non-hex name throws, which the Catch turns into "not allowed".
                    Dim oProduct As enLDProducts = CInt("&H" & sSectionName)
                    bProductTypeAllowed = AllowedProducts.Contains(oProduct)
                Catch ex As Exception
                    bProductTypeAllowed = False
                End Try

                Return bProductTypeAllowed
            End If

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds a mailto URI whose body carries the product key and the request key, using %0A for
    ''' line breaks. Process.Start hands it to the default mail handler, and any failure is ignored.
    ''' </summary>
    Private Sub llbSendEmail_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles llbSendEmail.LinkClicked
        Dim strEmailBody As String
        strEmailBody = "This email is sent by customer to get a personalized Software Activation Key for GARROVIK ConfigTool:%0A%0A" & "Product Key: " & _oSWActivation.ProductKey & "%0A%0A" & "Request Activation Key: " & _oSWActivation.RequestKey & "%0A%0A"

        Dim sMailTo As String
        sMailTo = "mailto:activation@vendor.example?subject='Customer Request to obtain a Software Activation Key for GARROVIK ConfigTool'" & "&body=" & strEmailBody
        Try
            System.Diagnostics.Process.Start(sMailTo)
        Catch ex As Exception
            'Nothing to do
        End Try
    End Sub

    Private Sub tbKey1_KeyDown(sender As Object, e As KeyEventArgs) Handles tbKey1.KeyDown
    End Sub

    ''' <summary>
    ''' Copying is active only in the activation-key stage, where tbKey1 holds the read-only request
    ''' key.
    ''' </summary>
    Private Sub btnKey1_Copy_Click(sender As Object, e As EventArgs) Handles btnKey1_Copy.Click
        Select Case _oRole
            Case enActivationFormFunction.ApplicationProductKeyDialog
            Case enActivationFormFunction.ApplicationActivationKeyDialog
                Try
                    Clipboard.SetDataObject(Me.tbKey1.Text)
                Catch ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Specific Paste handler for Key1
    ''' cuts the clipboard text to the key length, checks it for hex characters and finally pastes it to key1
    ''' </summary>
    Private Sub btnKey1_Paste_Click(sender As Object, e As EventArgs) Handles btnKey1_Paste.Click
        ' Paste into tbKey1 is allowed only in the product-key stage.
        Select Case Me._oRole
            Case enActivationFormFunction.ApplicationProductKeyDialog
            Case Else
                Exit Sub
        End Select


        If System.Windows.Forms.Clipboard.GetDataObject().GetDataPresent(DataFormats.StringFormat) Then

            ' The clipboard text is trimmed and cut to 12 characters, so "  0123456789ABCDEF "
            ' becomes "0123456789AB". The result replaces the whole box rather than being
            ' inserted, and non-hex or empty text raises the wrong-character alert.
            Dim str As String = CStr(System.Windows.Forms.Clipboard.GetDataObject().GetData(DataFormats.StringFormat)).Trim
            If str.Length > 12 Then str = str.Substring(0, 12)
            If Me.checkHexInStringOnly(str) Then
                Me.tbKey1.SelectAll()
                Me.tbKey1.Text = str.Trim
            Else
                Me.showWrongCharacterAlert()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the tbKey1 paste, but only in the activation-key stage and cut to 8 characters.
    ''' </summary>
    Private Sub btnKey2_Paste_Click(sender As Object, e As EventArgs) Handles btnKey2_Paste.Click
        Select Case Me._oRole
            Case enActivationFormFunction.ApplicationActivationKeyDialog
            Case Else
                Exit Sub
        End Select

        If System.Windows.Forms.Clipboard.GetDataObject().GetDataPresent(DataFormats.StringFormat) Then

            Dim str As String = CStr(System.Windows.Forms.Clipboard.GetDataObject().GetData(DataFormats.StringFormat)).Trim
            If str.Length > 8 Then str = str.Substring(0, 8)
            If Me.checkHexInStringOnly(str) Then
                Me.tbKey2.SelectAll()
                Me.tbKey2.Text = str.Trim
            Else
                Me.showWrongCharacterAlert()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Filters keystrokes in both boxes. It lets through control codes 3 (Ctrl+C), 22 (Ctrl+V) and
    ''' 24 (Ctrl+X), backspace, Enter and hex digits. Any other key is swallowed and triggers the
    ''' wrong-character alert.
    ''' </summary>
    Private Sub tbKey1_tbKey2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles tbKey1.KeyPress, tbKey2.KeyPress
        If e.KeyChar.Equals(Convert.ToChar(3)) Or e.KeyChar.Equals(Convert.ToChar(22)) Or e.KeyChar.Equals(Convert.ToChar(24)) Or AscW(e.KeyChar) = 8 Or e.KeyChar = ChrW(Keys.Enter) Or e.KeyChar = ChrW(Keys.Return) Or e.KeyChar = ChrW(Keys.Delete) OrElse Uri.IsHexDigit(Convert.ToChar(e.KeyChar)) Then
            setAlert("")
            Dim tb As TextBox = CType(sender, TextBox)
            ' Ctrl+V is always marked handled, so the textbox's own paste never runs. The
            ' clipboard text is instead trimmed, truncated, hex-checked and written only into the
            ' box that is editable in the current stage.
            If e.KeyChar.Equals(Convert.ToChar(22)) Then
                If System.Windows.Forms.Clipboard.GetDataObject().GetDataPresent(DataFormats.StringFormat) Then
                    Dim str As String = CType(Clipboard.GetDataObject.GetData(DataFormats.StringFormat), String).Trim
                    Select Case Me._oRole
                        Case enActivationFormFunction.ApplicationProductKeyDialog
                            If tb.Equals(Me.tbKey1) Then
                                If str.Length > 12 Then str = str.Substring(0, 12)
                                If Me.checkHexInStringOnly(str) Then
                                    tb.SelectAll()
                                    tb.Text = str.Trim
                                Else
                                    Me.showWrongCharacterAlert()
                                End If
                            End If
                        Case enActivationFormFunction.ApplicationActivationKeyDialog
                            If tb.Equals(Me.tbKey2) Then
                                If str.Length > 8 Then str = str.Substring(0, 8)
                                If Me.checkHexInStringOnly(str) Then
                                    tb.SelectAll()
                                    tb.Text = str.Trim
                                Else
                                    Me.showWrongCharacterAlert()
                                End If
                            End If
                    End Select
                Else
                    ' A clipboard that holds no text is reported as a wrong character.
                    Me.showWrongCharacterAlert()
                End If

                e.Handled = True
            ElseIf e.KeyChar.Equals(Convert.ToChar(3)) Then
                Select Case Me._oRole
                    Case enActivationFormFunction.ApplicationActivationKeyDialog
                        If tb.Equals(Me.tbKey1) Then
                            Try
                                Clipboard.SetDataObject(tb.Text)
                            Catch ex As Exception

                            End Try
                            e.Handled = True
                        End If
                End Select
            End If
        Else
            showWrongCharacterAlert()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The wording depends on the stage. Outside the two known roles, nothing is shown.
    ''' </summary>
    Private Sub showWrongCharacterAlert()
        Select Case Me._oRole
            Case enActivationFormFunction.ApplicationProductKeyDialog
                Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationWrongCharacterProductKeyString", "Product key may only contain digits and letters from 'A' to 'F'."))
            Case enActivationFormFunction.ApplicationActivationKeyDialog
                Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationWrongCharacterRequestActivationKeyString", "Request activation key may only contain digits and letters from 'A' to 'F'."))
        End Select
    End Sub

    Private Sub tbKey1_TextChanged(sender As Object, e As EventArgs) Handles tbKey1.TextChanged
    End Sub

    Private Sub tbKey2_TextChanged(sender As Object, e As EventArgs) Handles tbKey2.TextChanged
    End Sub

    Private Function checkHexInStringOnly(sText As String) As Boolean
        ' \A and \Z anchor the pattern to the whole string, and + needs at least one character, so
        ' an empty string fails. \Z would allow a trailing newline, but every caller trims first.
        Return System.Text.RegularExpressions.Regex.IsMatch(sText, "\A\b[0-9a-fA-F]+\b\Z")
    End Function

    ''' <summary>
    ''' Getting software activation key
    ''' </summary>
    Private Async Sub btnGetActivationKey_Click(sender As Object, e As EventArgs) Handles btnGetActivationKey.Click
        Dim status As Integer
        Dim aktivationkey As String = ""
        Dim Hash As String = Me.GetType.Name.ToUpper
        Dim strURL As String
        Dim strAction As String
        Dim strSoapMessage As String
        Dim dictParam As Dictionary(Of String, String)

        Dim strResultNodename As String
        Dim lstResultNodenames As List(Of String)

        Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationWaitSoftwareActivationKeyString", "Please wait while getting your software activation key..."))
        ' Blocks the UI thread for 250 ms. setAlert has already repainted, so the wait message
        ' stays visible meanwhile.
        Thread.Sleep(250)

        Try
            Dim result As Dictionary(Of String, String)

            Hash += "*=="
            result = New Dictionary(Of String, String)
            strURL = Utilities.clsCryptor.Decrypt(My.Settings.URL, Hash)
            strAction = Utilities.clsCryptor.Decrypt(My.Settings.ACTION, Hash)
            strSoapMessage = ""
            dictParam = New Dictionary(Of String, String) From {
                {Utilities.clsCryptor.Decrypt(My.Settings.PARAM, Hash), Me.tbKey1.Text}
            }
            strResultNodename = Utilities.clsCryptor.Decrypt(My.Settings.RESULT, Hash)
            lstResultNodenames = New List(Of String) From {
                strResultNodename
            }

            Try
                ' ConfigureAwait(False) lets the rest run off the UI thread, so every control
                ' access below goes through setAlert's Invoke or Me.Invoke.
                result = Await SOAPRequestHelper.SendSOAPRequest(strURL, strAction, dictParam, lstResultNodenames, strSoapMessage, False) _
                                      .ConfigureAwait(False)

                ' A Nothing result, a missing result node or any exception during the request is
                ' treated as ERR_81.
                If result?.ContainsKey(strResultNodename) Then
                    aktivationkey = result(strResultNodename)
                Else
                    aktivationkey = "ERR_81"
                End If
            Catch ex As Exception
                aktivationkey = "ERR_81"
            End Try

            ' Known service codes ERR_80 to ERR_85 map to their own localized alerts, with the
            ' code appended for ERR_81 to ERR_85.
            Select Case aktivationkey
                Case "ERR_80"
                    Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationError80NotEnoughLicencesString", "Not enough licenses available - please contact GARROVIK"))
                Case "ERR_81"
                    Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationError81NoConnectionWebServiceString", "Not successful - no internet connection to web service") & " (ERR_81)")
                Case "ERR_82"
                    Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationError82RAKInvalidString", "Request activation key could not be verified") & " (ERR_82-INVRAK)")
                Case "ERR_83"
                    Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationError83RAKCIDInvalidString", "Request activation key could not be verified") & " (ERR_83-CID)")
                Case "ERR_84"
                    Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationError84RAKPIDInvalidString", "Request activation key could not be verified") & " (ERR_84-PID)")
                Case "ERR_85"
                    Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationError85RAKGeneralErrorInvalidString", "Request activation key could not be verified") & " (ERR_85-UNDEF)")
                Case Else
                    ' Only an 8-character reply is taken as an activation key. Any other reply
                    ' gets the "enter your key" alert.
                    If aktivationkey <> "" And aktivationkey.Length = 8 Then
                        ' Runs on the UI thread. It stores and shows the key and validates it, and
                        ' on success disables the button and clicks OK. OK re-checks tbKey2 and
                        ' closes the dialog with DialogResult.OK.
                        Me.Invoke(New Action(Sub()
                                                 _oSWActivation.ActivationKey = aktivationkey
                                                 Me.tbKey2.Text = aktivationkey

                                                 status = _oSWActivation.checkSoftwareActivationKey()
                                                 If status = 0 Then
                                                     Me.setAlert("")
                                                     Me.btnGetActivationKey.Enabled = False
                                                     Me.btnOK.PerformClick()
                                                 Else
                                                     Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidSoftwareActivationKeyString", "Your software activation key is not valid!"))
                                                 End If
                                             End Sub))
                    Else
                        Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKey2String", "Please enter your software activation key!") & " (" & 8 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                    End If
            End Select
        Catch ex As Exception
            ' Catches failures outside the request itself, such as decrypting the settings or the
            ' Invoke block, and shows a connection and firewall hint.
            Me.setAlert(CultureSettings.getRMAStringSafe("RegistrationErrorGettingActivationKeyString", "Error while getting Activation Key") & vbNewLine & CultureSettings.getRMAStringSafe("RegistrationCheckInternetFirewallString", "Please check your internet connection/firewall settings"))
        End Try
    End Sub
End Class
