' Runs a two-stage license activation dialog on top of an activation object supplied by the
' caller. In the product-key stage the user types a 12-character hex product key. OK then checks
' its length, optionally limits it to an allowed product list, and asks the activation object to
' compute a request key. On success setFormSettings switches the same form to the activation-key
' stage, where the request key is shown read-only and an 8-character activation key is either
' typed in or fetched from a web service with Get Key. OK in that stage verifies the key and
' closes with DialogResult.OK, while Cancel closes with DialogResult.Cancel.
Imports System.Threading
Imports System.Windows.Forms
Imports System.Windows.Forms.Application

Imports System.Text

Public Class ApplicationActivationDialog

    ''' <summary>
    ''' The dialog writes ProductKey and ActivationKey onto this object and calls its key
    ''' calculation and check methods; calcSoftwareRequestKey and checkSoftwareActivationKey count
    ''' as successful only when they return 0.
    ''' </summary>
    Private _oSWActivation As clsSoftwareActivation
    ''' <summary>
    ''' Current stage. btnOK_Click and showWrongCharacterAlert read it to choose validation and
    ''' messages, and only setFormSettings changes it.
    ''' </summary>
    Private _oRole As enActivationFormFunction
    ''' <summary>
    ''' Set only when OK is pressed with a 12-character key, before the product check runs.
    ''' </summary>
    Private _strProductKey As String = ""

    '----New 2011-09-25

    Private oWS As clsActivationWebService
    Private _strActivationWebServiceURL As String = ""
    '-- END ------------------------------

    ' 2012-02-28
    Private _AllowedProducts As List(Of enLDProducts) = New List(Of enLDProducts)


    ''' <summary>
    ''' Starts in the product-key stage and limits accepted product keys to lstAllowedProducts. A
    ''' Nothing or empty list turns the limit off (see checkProductLimitations).
    ''' </summary>
    Public Sub New(ByVal lstAllowedProducts As List(Of enLDProducts), ByRef oSWActivation As clsSoftwareActivation, ByVal strActivationWebServiceURL As String)

        Me.New(enActivationFormFunction.ApplicationProductKeyDialog, oSWActivation, strActivationWebServiceURL)

        Me.AllowedProducts = lstAllowedProducts

    End Sub


    ''' <summary>
    ''' Fills labels and buttons from localized strings with English fallbacks, then passes the role
    ''' and activation object to setFormSettings, which sets the layout for that stage.
    ''' </summary>
    Public Sub New(ByVal oRole As enActivationFormFunction, ByRef oSWActivation As clsSoftwareActivation, ByVal strActivationWebServiceURL As String)

        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()

        ' Keeps the dialog above other windows.
        Me.TopMost = True

        'Constructor is only called once on start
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

        ' Must run after the text setup above, because it overwrites lblKey1, lblKey2 and lblAlert
        ' for the chosen stage.
        setFormSettings(oRole, oSWActivation, strActivationWebServiceURL)
    End Sub

    Private Sub ApplicationActivationDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

    ''' <summary>
    ''' oWS is only created by Get Key, so a request is aborted only if one was started. Any failure
    ''' from the abort is ignored, and the close then pauses 250 ms.
    ''' </summary>
    Private Sub ApplicationActivationDialog_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If oWS IsNot Nothing Then
                oWS.Abort()
            End If
        Catch ex As Exception

        End Try
        System.Threading.Thread.Sleep(250)
    End Sub

    ''' <summary>
    ''' Records the stage and activation object and lays out the form for that stage. It is called
    ''' from the constructor and again from btnOK_Click after a request key has been computed. Both
    ''' branches set the same group of controls, so switching stages fully replaces the previous
    ''' layout.
    ''' </summary>
    Private Sub setFormSettings(ByVal oRole As enActivationFormFunction, ByRef oSWActivation As clsSoftwareActivation, ByVal strActivationWebServiceURL As String)

        _oRole = oRole
        _oSWActivation = oSWActivation
        _strActivationWebServiceURL = strActivationWebServiceURL

        ' Clears any alert left from the previous stage.
        lblAlert.Visible = False
        lblAlert.Text = ""

        Me.Text = CultureSettings.getRMAStringSafe("RegistrationTitleString", "Application Activation Dialog")

        Select Case oRole

            Case enActivationFormFunction.ApplicationProductKeyDialog

                lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString", "Please enter your product key:")
                lblKey1.Visible = True

                tbKey1.Text = ""
                ' Product keys are 12 characters, matching the length check in btnOK_Click.
                tbKey1.MaxLength = 12
                setTextbox(tbKey1, True, True)
                lblKey2.Text = ""
                lblKey2.Visible = False
                tbKey2.Text = ""
                setTextbox(tbKey2, False, False)

                btnGetActivationKey.Visible = False
                gbGetKey.Visible = False
                llbSendEmail.Visible = False
                lblSendEmail.Visible = False
                lblActivationWebService.Visible = False
                lblTelContact.Visible = False


            Case enActivationFormFunction.ApplicationActivationKeyDialog
                'Set Name
                lblKey1.Text = CultureSettings.getRMAStringSafe("RegistrationYourRequestActivationKeyString", "Your request activation key is:")
                lblKey1.Visible = True

                ' Shows the computed request key as read-only text. Get Key sends this box's text
                ' to the web service.
                tbKey1.Text = _oSWActivation.RequestKey
                tbKey1.MaxLength = 16
                setTextbox(tbKey1, False, True)

                lblKey2.Text = CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKeyString", "Please enter your software activation key here:")
                lblKey2.Visible = True
                tbKey2.Text = ""
                ' Activation keys are 8 characters. The same length is required in btnOK_Click and
                ' for a web service reply to be accepted.
                tbKey2.MaxLength = 8
                setTextbox(tbKey2, True, True)

                btnGetActivationKey.Visible = True
                ' Re-enabled here because a successful Get Key disables it.
                btnGetActivationKey.Enabled = True
                gbGetKey.Visible = True
                llbSendEmail.Visible = True
                lblSendEmail.Visible = True
                lblActivationWebService.Visible = True
                lblTelContact.Visible = True

        End Select

    End Sub

    ''' <summary>
    ''' Editable boxes become writable and orange, and non-editable ones become read-only and dark
    ''' gray. Visibility is set separately, so a box can be shown but read-only, as tbKey1 is in the
    ''' activation stage.
    ''' </summary>
    Private Sub setTextbox(ByRef tb As System.Windows.Forms.TextBox, ByVal bEnable As Boolean, ByVal bVisible As Boolean)

        tb.ReadOnly = Not bEnable
        tb.Visible = bVisible
        If bEnable = True Then
            tb.BackColor = Color.Orange
        Else
            tb.BackColor = Color.DarkGray
        End If

    End Sub


    '-- PROPERTIES -----------------------

    Private Shared ReadOnly Property CultureSettings() As clsCultureSettings
        Get
            ' Each access fetches the shared instance through getInstance.
            Return clsCultureSettings.getInstance()
        End Get
    End Property

    ''' <summary>
    ''' Empty by default, which lets any product key through. Only the list-taking constructor
    ''' replaces it.
    ''' </summary>
    Private Property AllowedProducts() As List(Of enLDProducts)
        Get
            Return _AllowedProducts
        End Get

        Set(ByVal Value As List(Of enLDProducts))
            _AllowedProducts = Value
        End Set
    End Property

    Property ProductKey() As String
        Get
            Return _strProductKey
        End Get
        Set(ByVal Value As String)
            _strProductKey = Value
        End Set
    End Property


    '-------------------------------------------

    Private Sub setAlert(ByVal strAlertText As String)

        ' Empty text hides the alert label and any other text shows it. Update repaints at once,
        ' so wait messages appear before the blocking calls that follow them in the click
        ' handlers.
        lblAlert.Text = strAlertText
        lblAlert.Visible = If(Not strAlertText = "", True, False)
        Me.Update()
    End Sub

    ''' <summary>
    ''' Fetches the activation key online by sending the request key from tbKey1. Codes ERR_80 to
    ''' ERR_85 map to localized alerts, some with the code appended. Any other reply is accepted
    ''' only if it is exactly 8 characters. An accepted key is stored, shown in tbKey2 and checked.
    ''' On success the button is disabled and OK is clicked from code, which checks tbKey2 again and
    ''' closes the dialog.
    ''' </summary>
    Private Sub btnGetActivationKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetActivationKey.Click

        'WS 2010-12-21 START
        Dim strReturnString As String = ""

        setAlert(CultureSettings.getRMAStringSafe("RegistrationWaitSoftwareActivationKeyString", "Please wait while getting your software activation key..."))
        System.Threading.Thread.Sleep(250)
        Try

            ' Kept in a field so FormClosing can abort the request.
            oWS = New clsActivationWebService
            strReturnString = oWS.activate(tbKey1.Text, "")

            Select Case strReturnString

                Case "ERR_80"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError80NotEnoughLicencesString", "Not enough licenses available - please contact GARROVIK"))
                Case "ERR_81"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError81NoConnectionWebServiceString", "Not successful - no internet connection to web service") & " (ERR_81)")
                Case "ERR_82"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError82RAKInvalidString", "Request activation key could not be verified") & " (ERR_82-INVRAK)")
                Case "ERR_83"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError83RAKCIDInvalidString", "Request activation key could not be verified") & " (ERR_83-CID)")
                Case "ERR_84"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError84RAKPIDInvalidString", "Request activation key could not be verified") & " (ERR_84-PID)")
                Case "ERR_85"
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationError85RAKGeneralErrorInvalidString", "Request activation key could not be verified") & " (ERR_85-UNDEF)")
                Case Else

                    ' For example, a reply of "ERR_99" has 6 characters and falls through to the
                    ' enter-key prompt, as does an empty reply.
                    If Not strReturnString = "" And strReturnString.Length = 8 Then
                        'Key retrieved from server
                        _oSWActivation.ActivationKey = strReturnString
                        tbKey2.Text = strReturnString
                        If _oSWActivation.checkSoftwareActivationKey() = 0 Then
                            setAlert("")
                            btnGetActivationKey.Enabled = False
                            btnOK.PerformClick()
                        Else
                            setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidSoftwareActivationKeyString", "Your software activation key is not valid!"))
                        End If

                    Else
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterSoftwareActivationKey2String", "Please enter your software activation key!") & " (" & 8 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                    End If

            End Select

        Catch ex As Exception

            ' Any exception while creating or calling the service ends up here with a connection
            ' hint instead of propagating.
            setAlert(CultureSettings.getRMAStringSafe("RegistrationErrorGettingActivationKeyString", "Error while getting Activation Key") & ControlChars.NewLine & CultureSettings.getRMAStringSafe("RegistrationCheckInternetFirewallString", "Please check your internet connection/firewall settings"))

        End Try
        'WS END

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ''' <summary>
    ''' Product stage: a 12-character key, an allowed product and a request-key return code of 0
    ''' move the form to the activation stage without closing it. Activation stage: an 8-character
    ''' key with a check result of 0 closes the dialog with OK. Every other outcome shows an alert
    ''' and leaves the dialog open.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click

        Select Case _oRole

            Case enActivationFormFunction.ApplicationProductKeyDialog

                If Not tbKey1.Text = "" And tbKey1.Text.Length = 12 Then
                    ' Both the activation object and ProductKey receive the key before the product
                    ' check, so they keep it even if the check then rejects it.
                    _oSWActivation.ProductKey = tbKey1.Text
                    Me.ProductKey = tbKey1.Text

                    If checkProductLimitations(Me.ProductKey) Then

                        ' The wait cursor covers only the request-key calculation and is reset
                        ' right after it.
                        Cursor.Current = Cursors.WaitCursor

                        setAlert(CultureSettings.getRMAStringSafe("RegistrationWaitSoftwareRequestKeyString", "Please wait while generating your software request key..."))
                        Me.Update()

                        Dim iRetCode As Integer
                        iRetCode = _oSWActivation.calcSoftwareRequestKey()
                        setAlert("")

                        Cursor.Current = Cursors.Default

                        If iRetCode = 0 Then
                            setAlert("")
                            ' The same form is reused, so the dialog stays open for the activation
                            ' key.
                            setFormSettings(enActivationFormFunction.ApplicationActivationKeyDialog, _oSWActivation, _strActivationWebServiceURL)
                        Else
                            setAlert(CultureSettings.getRMAStringSafe("RegistrationInvalidProductKeyString", "Your product key is not valid!"))
                        End If

                    Else
                        setAlert(CultureSettings.getRMAStringSafe("RegistrationUnsupportedProductKeyString", "Your product key is not supported!"))
                    End If

                Else
                    setAlert(CultureSettings.getRMAStringSafe("RegistrationEnterProductKeyString2", "Please enter your product key!") & " (" & 12 & " " & CultureSettings.getRMAStringSafe("DigitsString", "digits") & ")")
                End If

            Case enActivationFormFunction.ApplicationActivationKeyDialog

                If Not tbKey2.Text = "" And tbKey2.Text.Length = 8 Then
                    _oSWActivation.ActivationKey = tbKey2.Text
                    If _oSWActivation.checkSoftwareActivationKey() = 0 Then
                        Me.DialogResult = System.Windows.Forms.DialogResult.OK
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
    ''' Returns True when no product list is set. Otherwise the key must pass checkProductKey, and
    ''' the text then left in sProductID is parsed as a hexadecimal integer and cast to enLDProducts
    ''' for the list lookup. For example, "1A" gives &amp;H1A = 26, which is allowed only if the
    ''' list holds the enum value 26. An ID that cannot be parsed raises an exception and is treated
    ''' as not allowed.
    ''' </summary>
    Private Function checkProductLimitations(ByVal sProductKey As String) As Boolean

        ' 2012-02-28
        If AllowedProducts IsNot Nothing AndAlso AllowedProducts.Count > 0 Then

            Dim sProductName As String = ""
            Dim sProductID As String = ""

            If _oSWActivation.checkProductKey(sProductKey, sProductName, sProductID) Then

                Dim bAllowed As Boolean = False

                Try
                    Dim oProduct As enLDProducts = CType(CInt("&H" & sProductID), enLDProducts)

                    bAllowed = AllowedProducts.Contains(oProduct)

                Catch ex As Exception
                    bAllowed = False
                End Try

                Return bAllowed
            Else

                Return False
            End If

        Else
            Return True
        End If

    End Function

    Private Sub llbSendEmail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llbSendEmail.LinkClicked
        ' %0A is the URL encoding of a line break, giving blank lines between the key entries in
        ' the mail body.
        Dim strBody As String = "This email is sent by customer to get a personalized Software Activation Key for GARROVIK ConfigTool:%0A%0A"
        strBody += "Product Key: " & _oSWActivation.ProductKey & "%0A%0A"
        strBody += "Request Activation Key: " & _oSWActivation.RequestKey & "%0A%0A"

        Dim strURL As String = "mailto:activation@vendor-support.example?subject='Customer Request to obtain a Software Activation Key for GARROVIK ConfigTool'&body=" & strBody
        ' Opens the mailto link with the default mail handler. If that fails to start, nothing is
        ' shown.
        Try
            Process.Start(strURL)
        Catch ex As Exception
        End Try
    End Sub


    Private Sub tbKey1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles tbKey1.KeyDown

    End Sub

    ''' <summary>
    ''' Shared filter for both key boxes. It lets through three control characters, Backspace,
    ''' Enter/Return, the Keys.Delete code and hexadecimal digits (0-9, a-f, A-F), clearing the
    ''' alert. Any other character is dropped by setting Handled, and an alert for the current stage
    ''' is shown.
    ''' </summary>
    Private Sub tbKey1_tbKey2_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles tbKey1.KeyPress, tbKey2.KeyPress
        If e.KeyChar.Equals(Convert.ToChar(3)) Or e.KeyChar.Equals(Convert.ToChar(22)) Or e.KeyChar.Equals(Convert.ToChar(24)) Or e.KeyChar = ChrW(Keys.Back) Or e.KeyChar = ChrW(Keys.Enter) Or e.KeyChar = ChrW(Keys.Return) Or e.KeyChar = ChrW(Keys.Delete) OrElse System.Uri.IsHexDigit(Convert.ToChar(e.KeyChar)) Then
            setAlert("")
        Else
            showWrongCharacterAlert()
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' The text depends on the stage because tbKey1 holds the product key in one stage and the
    ''' request key in the other.
    ''' </summary>
    Private Sub showWrongCharacterAlert()
        Select Case _oRole

            Case enActivationFormFunction.ApplicationProductKeyDialog
                setAlert(CultureSettings.getRMAStringSafe("RegistrationWrongCharacterProductKeyString", "Product key may only contain digits and letters from 'A' to 'F'."))

            Case enActivationFormFunction.ApplicationActivationKeyDialog
                setAlert(CultureSettings.getRMAStringSafe("RegistrationWrongCharacterRequestActivationKeyString", "Request activation key may only contain digits and letters from 'A' to 'F'."))
        End Select
    End Sub

    Private Sub tbKey1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbKey1.TextChanged
    End Sub

    Private Sub tbKey2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbKey2.TextChanged
    End Sub

    Private Function checkHexInStringOnly(ByVal sText As String) As Boolean
        ' True only for a non-empty string made entirely of hex digits. For example, "1aF"
        ' matches, while "" and "1G" do not.
        Return System.Text.RegularExpressions.Regex.IsMatch(sText, "\A\b[0-9a-fA-F]+\b\Z")

    End Function

End Class
