' A modal replacement for the standard message box, built on a designer form. The constructor
' copies the caller's texts into the label and text boxes. It then maps the MessageBoxButtons
' choice onto three fixed buttons, and each button's caption decides its DialogResult. It also
' picks a system icon and resizes the layout when a size other than the default is asked for.
' doShowDialog shows the prepared form modally, first moving onto the form's own thread when
' called from another one. After the dialog closes, callers read DialogResult and
' DontShowMessageboxAgain.
Namespace UserControls
Public Class MessageDialog
    Private oOwnerForm As Form = Nothing
    ''' <summary>
    ''' These defaults serve both as the optional parameter values and as the test for whether
    ''' setSize runs at all.
    ''' </summary>
    Private Const C_DEFAULTWIDTH As Integer = 440
    Private Const C_DEFAULTHEIGHT As Integer = 330

    ''' <summary>
    ''' Pixel margins that setSize subtracts from the form size to fit the title, group box and text
    ''' boxes inside it.
    ''' </summary>
    Private Const C_TOPBORDER As Integer = 41
    Private Const C_BOTTOMBORDER As Integer = 95
    Private Const C_LEFTBORDER As Integer = 45
    Private Const C_RIGHTBORDER As Integer = 20
    Private Const C_INNERBORDERRIGHT As Integer = 15
    Private Const C_INNERBORDERBOTTOM As Integer = 20

    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, _
                    ByVal oMessageBoxIcon As MessageBoxIcon _
                    , ByVal oButtons As MessageBoxButtons _
                    , ByVal oDefaultButton As UserDefaultButtonEnum _
                    , Optional ByVal strAdditionalInfo As String = "" _
                    , Optional ByVal intWidth As Integer = C_DEFAULTWIDTH _
                    , Optional ByVal intHeight As Integer = C_DEFAULTHEIGHT _
                    , Optional ByVal oFormStartPosition As FormStartPosition = FormStartPosition.CenterParent _
                    , Optional ByVal bDontShowAgainMessageControl As Boolean = False _
                    , Optional ByVal oShowQuestionScrollbars As ScrollBars = ScrollBars.None _
                    , Optional ByVal oShowAdditionalInfoScrollbars As ScrollBars = ScrollBars.None)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Text = strTopTitle
        Me.lblTitle.Text = strTitle
        Me.tbQuestion.Text = strText




        'Set scrollbars of question and additional info textboxes
        Me.tbQuestion.ScrollBars = oShowQuestionScrollbars
        Me.tbAdditionalInfo.ScrollBars = oShowAdditionalInfoScrollbars


        'Set text property of additional info textbox
        Me.tbAdditionalInfo.Text = strAdditionalInfo
        ' Because VB string comparison treats Nothing as equal to "", a Nothing argument also
        ' hides the box.
        If strAdditionalInfo = "" Then
            Me.tbAdditionalInfo.Visible = False
        Else
            Me.tbAdditionalInfo.Visible = True
        End If

        'Set don't show again control Visibility
        Me.cbDontShowMessageAgain.Visible = bDontShowAgainMessageControl
        ' The box always starts unticked, so DontShowMessageboxAgain stays False unless the user
        ' ticks it.
        Me.cbDontShowMessageAgain.Checked = False

        'Set StartPositon Property
        Me.StartPosition = oFormStartPosition

        ' Add any initialization after the InitializeComponent() call.
        With Me
            ' Buttons fill from the right: Button3 is used in every listed case, Button2 also in
            ' two-button sets, and Button1 only in three-button sets; unused buttons are hidden.
            ' The Accept and Cancel buttons chosen here may be replaced below by oDefaultButton.
            Select Case oButtons
                Case MessageBoxButtons.AbortRetryIgnore
                    .Button1.Text = "&Abort"
                    .Button2.Text = "&Retry"
                    .Button3.Text = "&Ignore"
                    ' For Abort/Retry/Ignore, Enter means Retry and Esc means Ignore.
                    .AcceptButton = .Button2
                    .CancelButton = .Button3
                Case MessageBoxButtons.OK
                    .Button3.Text = "OK"
                    .Button2.Visible = False
                    .Button1.Visible = False
                    .AcceptButton = .Button3
                Case MessageBoxButtons.OKCancel
                    .Button3.Text = "Cancel"
                    .Button2.Text = "OK"
                    .Button1.Visible = False
                    .AcceptButton = .Button2
                    .CancelButton = .Button3
                Case MessageBoxButtons.RetryCancel
                    .Button3.Text = "Cancel"
                    .Button2.Text = "&Retry"
                    .Button1.Visible = False
                    .AcceptButton = .Button2
                    .CancelButton = .Button3
                Case MessageBoxButtons.YesNo
                    .Button3.Text = "&No"
                    .Button2.Text = "&Yes"
                    .Button1.Visible = False
                    .AcceptButton = .Button2
                    .CancelButton = .Button3
                Case MessageBoxButtons.YesNoCancel
                    .Button3.Text = "Cancel"
                    .Button2.Text = "&No"
                    .Button1.Text = "&Yes"
                    .CancelButton = .Button3
                    ' For Yes/No/Cancel, Enter means Yes and Esc means Cancel.
                    .AcceptButton = .Button1
            End Select
        End With

        ' Results are worked out from the captions set above, for example "&Retry" becomes "retry"
        ' and then Retry. A caption that matches nothing gives None.
        Button1.DialogResult = doDetermineDialogResult(Button1.Text)
        Button2.DialogResult = doDetermineDialogResult(Button2.Text)
        Button3.DialogResult = doDetermineDialogResult(Button3.Text)

        ' Aliased enum values such as Hand, Stop, Warning and Asterisk share values with the
        ' listed members, so they match those cases. None and any other value fall back to the
        ' Information image.
        Select Case oMessageBoxIcon
            Case MessageBoxIcon.Error
                pbIcon.Image = SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Exclamation
                pbIcon.Image = SystemIcons.Exclamation.ToBitmap
            Case MessageBoxIcon.Information
                pbIcon.Image = SystemIcons.Information.ToBitmap
            Case MessageBoxIcon.Question
                pbIcon.Image = SystemIcons.Question.ToBitmap
            Case Else
                pbIcon.Image = SystemIcons.Information.ToBitmap
        End Select

        'Set default Button
        Select Case oDefaultButton
            ' Default matches no case, so the Accept button from the button-set switch stays.
            ' Otherwise the chosen button replaces it and gets TabIndex 0.
            Case UserDefaultButtonEnum.Button1
                Me.AcceptButton = Me.Button1
                Me.Button1.TabIndex = 0
            Case UserDefaultButtonEnum.Button2
                Me.AcceptButton = Me.Button2
                Me.Button2.TabIndex = 0
            Case UserDefaultButtonEnum.Button3
                Me.AcceptButton = Me.Button3
                Me.Button3.TabIndex = 0
        End Select

        ' The designer layout is kept as is for exactly 440 by 330; if either value differs, every
        ' dependent control is resized.
        If intWidth <> C_DEFAULTWIDTH _
        Or intHeight <> C_DEFAULTHEIGHT Then
            setSize(intWidth, intHeight)
        End If

        ' Keeps the dialog above other top-level windows while it is shown.
        Me.TopMost = True
    End Sub

    ''' <summary>
    ''' Sizes are derived from the form size minus fixed margins. For example, 600 by 400 gives a
    ''' title and group box 535 wide, text boxes 520 wide, a group box 264 high and a question box
    ''' 244 high.
    ''' </summary>
    Private Sub setSize(ByVal intWidth As Integer, ByVal intHeight As Integer)

        'Adjust Widht and Heigth of this form
        Me.Height = intHeight
        Me.Width = intWidth

        'Adjust Widht and Heigth of controls
        Me.lblTitle.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER
        Me.gbGroupBox.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER

        Me.gbGroupBox.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER

        Me.tbQuestion.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER - C_INNERBORDERRIGHT

        Me.tbQuestion.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER - (C_INNERBORDERBOTTOM)

        Me.tbAdditionalInfo.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER - C_INNERBORDERRIGHT
        ' The info box is about a 3.45th of the question height; with 244, that is 70.72, which
        ' CInt rounds to 71.
        Me.tbAdditionalInfo.Height = CInt(tbQuestion.Height / 3.45)
        ' Bottom-aligns the info box with the group box, so it follows the new group box height.
        Me.tbAdditionalInfo.Top = Me.gbGroupBox.Top + Me.gbGroupBox.Height - tbAdditionalInfo.Height

    End Sub


    ''' <summary>
    ''' Strips "&amp;" mnemonic markers and lowercases the caption, so "&amp;No", "No" and "NO" all
    ''' give No. Any caption that is not listed returns None, the same as "none".
    ''' </summary>
    Private Function doDetermineDialogResult(ByVal strButtonText As String) As System.Windows.Forms.DialogResult
        strButtonText = strButtonText.Replace("&", "")
        Dim strInput As String = strButtonText.ToLower
        Select Case strInput
            Case "abort"
                Return DialogResult.Abort
            Case "cancel"
                Return DialogResult.Cancel
            Case "ignore"
                Return DialogResult.Ignore
            Case "no"
                Return DialogResult.No
            Case "none"
                Return DialogResult.None
            Case "ok"
                Return DialogResult.OK
            Case "retry"
                Return DialogResult.Retry
            Case "yes"
                Return DialogResult.Yes
        End Select
        Return DialogResult.None
    End Function

    ''' <summary>
    ''' Default (0) leaves the Accept button chosen from the button set in the constructor.
    ''' </summary>
    Public Enum UserDefaultButtonEnum
        [Default] = 0
        Button1 = 1
        Button2 = 2
        Button3 = 3
    End Enum

    ''' <summary>
    ''' Has the same parameters as doShowDialog, so Invoke can call that method again through this
    ''' delegate.
    ''' </summary>
    Public Delegate Sub SetCallback(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, _
                 ByVal oMessageBoxIcon As MessageBoxIcon _
                 , ByVal oButtons As MessageBoxButtons _
                 , ByVal oDefaultButton As UserDefaultButtonEnum _
                 , ByVal oParent As Form _
                 , ByVal strAdditionalInfo As String _
                 , ByVal intWidth As Integer _
                 , ByVal intHeight As Integer _
                 , ByVal oFormStartPosition As FormStartPosition _
                 , ByVal bDontShowAgainMessageControl As Boolean _
                 , ByVal oShowQuestionScrollbars As ScrollBars _
                 , ByVal oShowAdditionalInfoScrollbars As ScrollBars _
                 )

    'Checks if the form has been created and access it from the correct thread
    Public Sub doShowDialog(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, _
                             ByVal oMessageBoxIcon As MessageBoxIcon _
                             , ByVal oButtons As MessageBoxButtons _
                             , ByVal oDefaultButton As UserDefaultButtonEnum _
                             , ByVal oParent As Form _
                             , Optional ByVal strAdditionalInfo As String = "" _
                             , Optional ByVal intWidth As Integer = C_DEFAULTWIDTH _
                             , Optional ByVal intHeight As Integer = C_DEFAULTHEIGHT _
                             , Optional ByVal oFormStartPosition As FormStartPosition = FormStartPosition.CenterParent _
                             , Optional ByVal bDontShowAgainMessageControl As Boolean = False _
                             , Optional ByVal oShowQuestionScrollbars As ScrollBars = ScrollBars.None _
                             , Optional ByVal oShowAdditionalInfoScrollbars As ScrollBars = ScrollBars.None)

        'Calls this method with the arguments given above or else it's called again
        If Me.InvokeRequired Then
            ' Off the UI thread, Invoke runs doShowDialog again synchronously on the thread that
            ' owns the form's handle. There InvokeRequired is False and the else branch shows the
            ' dialog.
            Dim d As New SetCallback(AddressOf doShowDialog)
            Me.Invoke(d, _
                      strTopTitle,
                      strTitle,
                      strText,
                      oMessageBoxIcon,
                      oButtons,
                      oDefaultButton,
                      oParent,
                      strAdditionalInfo,
                      intWidth,
                      intHeight,
                      oFormStartPosition,
                      bDontShowAgainMessageControl,
                      oShowQuestionScrollbars,
                      oShowAdditionalInfoScrollbars
                      )
        Else
            ' Blocks until the form closes; oParent becomes the owner used by CenterParent
            ' positioning.
            Me.ShowDialog(oParent)
        End If
    End Sub

#Region "Public Properties"
    ''' <summary>
    ''' Meaningful once ShowDialog has returned; it reflects the checkbox at that time.
    ''' </summary>
    Public ReadOnly Property DontShowMessageboxAgain() As Boolean
        Get
            Return Me.cbDontShowMessageAgain.Checked
        End Get
    End Property

    ''' <summary>
    ''' Replaces the designer caption of the checkbox; set it before showing the dialog.
    ''' </summary>
    Public WriteOnly Property DontShowMessageboxAgainText() As String
        Set(ByVal strText As String)
            Me.cbDontShowMessageAgain.Text = strText
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Sets the result from the current caption, so it matches what the constructor gave the
    ''' button, then closes the modal form so ShowDialog returns.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = doDetermineDialogResult(Me.Button1.Text)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same mapping as Button1, for Button2's caption.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.DialogResult = doDetermineDialogResult(Me.Button2.Text)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same mapping as Button1, for Button3's caption, which carries OK or Cancel in most layouts.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Me.DialogResult = doDetermineDialogResult(Me.Button3.Text)
        Me.Close()
    End Sub

End Class
End Namespace
