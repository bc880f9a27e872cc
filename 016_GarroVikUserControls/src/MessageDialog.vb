''' <summary>
''' Shows a configurable replacement for the standard message box as a modal form. Every constructor
''' overload funnels into the full constructor. It fills the titles, the question text (one text
''' box, or a tab per entry), the optional additional-info box and the "don't show again" check box.
''' It then maps a MessageBoxButtons value onto three fixed buttons, picks the icon, applies the
''' default button and sizes the layout through setSize. The result each button returns comes from
''' its caption via determineDialogResult, both at construction and on click. After construction,
''' showDialogForm displays the form modally on the form's own thread, and the caller can then read
''' DontShowMessageboxAgain.
''' </summary>
Public Class MessageDialog


    ''' <summary>
    ''' Its signature matches the list overload of showDialogForm exactly, so AddressOf can bind
    ''' that overload when the call must be marshalled through Invoke.
    ''' </summary>
    Delegate Sub SetCallback(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As List(Of sMessageText), ByVal oMessageBoxIcon As MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum,
                             ByVal oParent As Form, ByVal strAdditionalInfo As String, ByVal intWidth As Integer, ByVal intHeight As Integer, ByVal oFormStartPosition As FormStartPosition, ByVal bDontShowAgainMessageControl As Boolean, ByVal oShowQuestionScrollbars As ScrollBars, ByVal oShowAdditionalInfoScrollbars As ScrollBars)

    ''' <summary>
    ''' One question page: sText is the body, and sTitel becomes the tab caption when more than one
    ''' entry is shown; with a single entry sTitel is not displayed.
    ''' </summary>
    Public Structure sMessageText
        Public sText As String
        Public sTitel As String

        ''' <summary>
        ''' Single-text form; the title is set to an empty string so the field is never Nothing.
        ''' </summary>
        Public Sub New(ByVal sText As String)
            Me.sText = sText
            Me.sTitel = ""
        End Sub

        Public Sub New(ByVal sText As String, ByVal sTitel As String)
            Me.sText = sText
            Me.sTitel = sTitel
        End Sub
    End Structure

    ''' <summary>
    ''' Default keeps the accept button chosen by the button layout; Button1 to Button3 override it
    ''' after the layout is applied.
    ''' </summary>
    Enum UserDefaultButtonEnum
        [Default]
        Button1
        Button2
        Button3
    End Enum

    Private oOwnerForm As Form = Nothing
    ''' <summary>
    ''' The default size: the optional defaults for showDialogForm and the size the constructors
    ''' without a width and height pass.
    ''' </summary>
    Const C_DEFAULTWIDTH As Integer = 480
    ''' <summary>
    ''' The border constants are subtracted from the requested form size in setSize to size the
    ''' inner controls.
    ''' </summary>
    Const C_DEFAULTHEIGHT As Integer = 370
    Const C_TOPBORDER As Integer = 41
    Const C_BOTTOMBORDER As Integer = 110
    Const C_LEFTBORDER As Integer = 45
    Const C_RIGHTBORDER As Integer = 30
    Const C_INNERBORDERRIGHT As Integer = 15
    Const C_INNERBORDERBOTTOM As Integer = 20

    ''' <summary>
    ''' Convenience overload that wraps the text in a one-entry list and uses the 480 by 370 size,
    ''' CenterParent, no check box and no scroll bars.
    ''' </summary>
    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, "", C_DEFAULTWIDTH, C_DEFAULTHEIGHT, FormStartPosition.CenterParent, False, ScrollBars.None, ScrollBars.None)
    End Sub

    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, C_DEFAULTWIDTH, C_DEFAULTHEIGHT, FormStartPosition.CenterParent, False, ScrollBars.None, ScrollBars.None)
    End Sub

    ''' <summary>
    ''' Same as the additional-info overload, but lets the caller show the "don't show again" check
    ''' box.
    ''' </summary>
    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String, ByVal bDontShowAgainMessageControl As Boolean)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, C_DEFAULTWIDTH, C_DEFAULTHEIGHT, FormStartPosition.CenterParent, bDontShowAgainMessageControl, ScrollBars.None, ScrollBars.None)
    End Sub

    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                   ByVal oFormStartPosition As FormStartPosition)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, C_DEFAULTWIDTH, C_DEFAULTHEIGHT, oFormStartPosition, False, ScrollBars.None, ScrollBars.None)
    End Sub

    ''' <summary>
    ''' Scroll bars passed here apply only to the question text; the additional-info box keeps none.
    ''' </summary>
    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                   ByVal oFormStartPosition As FormStartPosition, ByVal oShowQuestionScrollbars As ScrollBars)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, C_DEFAULTWIDTH, C_DEFAULTHEIGHT, oFormStartPosition, False, oShowQuestionScrollbars, ScrollBars.None)
    End Sub

    ''' <summary>
    ''' Custom size with CenterParent; the width and height go straight to setSize without a minimum
    ''' check.
    ''' </summary>
    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                   ByVal intWidth As Integer, ByVal intHeight As Integer)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, intWidth, intHeight, FormStartPosition.CenterParent, False, ScrollBars.None, ScrollBars.None)
    End Sub

    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                   ByVal intWidth As Integer, ByVal intHeight As Integer, ByVal oFormStartPosition As FormStartPosition, ByVal oShowQuestionScrollbars As ScrollBars)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, intWidth, intHeight, oFormStartPosition, False, oShowQuestionScrollbars, ScrollBars.None)
    End Sub

    ''' <summary>
    ''' List variant: several entries produce one tab page each instead of a single text box.
    ''' </summary>
    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal lstText As List(Of sMessageText), ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                    ByVal intWidth As Integer, ByVal intHeight As Integer, ByVal oFormStartPosition As FormStartPosition, ByVal oShowQuestionScrollbars As ScrollBars)
        Me.New(strTopTitle, strTitle, lstText, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, intWidth, intHeight, oFormStartPosition, False, oShowQuestionScrollbars, ScrollBars.None)
    End Sub

    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                   ByVal intWidth As Integer, ByVal intHeight As Integer, ByVal oFormStartPosition As FormStartPosition, ByVal bDontShowAgainMessageControl As Boolean, ByVal oShowQuestionScrollbars As ScrollBars, ByVal oShowAdditionalInfoScrollbars As ScrollBars)
        Me.New(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, strAdditionalInfo, intWidth, intHeight, oFormStartPosition, bDontShowAgainMessageControl, oShowQuestionScrollbars, oShowAdditionalInfoScrollbars)
    End Sub

    ''' <summary>
    ''' Full constructor that every other overload delegates to; lstText must not be Nothing,
    ''' because its Count is read without a check.
    ''' </summary>
    Public Sub New(ByVal strTopTitle As String, ByVal strTitle As String, ByVal lstText As List(Of sMessageText), ByVal oMessageBoxIcon As System.Windows.Forms.MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal strAdditionalInfo As String,
                   ByVal intWidth As Integer, ByVal intHeight As Integer, ByVal oFormStartPosition As FormStartPosition, ByVal bDontShowAgainMessageControl As Boolean, ByVal oShowQuestionScrollbars As ScrollBars, ByVal oShowAdditionalInfoScrollbars As ScrollBars)

        InitializeComponent()

        'Set titles
        Me.Text = strTopTitle
        lblTitle.Text = strTitle

        tbAdditionalInfo.ScrollBars = oShowAdditionalInfoScrollbars
        tbAdditionalInfo.Text = strAdditionalInfo
        ' VB string comparison treats Nothing as equal to "", so both an empty and a missing
        ' additional-info string hide the box.
        tbAdditionalInfo.Visible = (strAdditionalInfo <> "")

        ' With an empty list only the titles and additional info are applied; buttons, icon, start
        ' position, size and TopMost keep their designer values.
        If lstText.Count <> 0 Then
            If lstText.Count = 1 Then
                tbQuestion.Visible = True
                etcTabControl.Visible = False
                tbQuestion.ScrollBars = oShowQuestionScrollbars
                tbQuestion.Text = lstText(0).sText
            Else
                tbQuestion.Visible = False
                etcTabControl.Visible = True
                ' Designer tab pages are removed first, so exactly one page exists per entry, in
                ' list order.
                etcTabControl.TabPages.Clear()
                For Each stemp In lstText
                    ' Each page gets its own multiline text box docked to fill the page, using the
                    ' same scroll-bar setting as the single-box case.
                    Dim tbTemp As New TextBox
                    Dim tbTabPage As New TabPage

                    tbTemp.Multiline = True
                    tbTemp.Dock = DockStyle.Fill
                    tbTemp.Text = stemp.sText
                    tbTemp.BackColor = Color.WhiteSmoke
                    tbTemp.ScrollBars = oShowQuestionScrollbars
                    tbTabPage.Text = stemp.sTitel
                    tbTabPage.Controls.Add(tbTemp)
                    etcTabControl.TabPages.Add(tbTabPage)
                Next
            End If

            cbDontShowMessageAgain.Visible = bDontShowAgainMessageControl
            cbDontShowMessageAgain.Checked = False

            StartPosition = oFormStartPosition

            ' Buttons fill from the right: Button3 is always used, Button2 is used by every layout
            ' except OK, and Button1 only by the three-button layouts. The ampersand marks the
            ' Alt-key mnemonic letter. For YesNoCancel the accept button is Yes on Button1, while
            ' the two-button layouts accept on Button2.
            Select Case oButtons
                Case MessageBoxButtons.AbortRetryIgnore
                    Button1.Text = "&Abort"
                    Button2.Text = "&Retry"
                    Button3.Text = "&Ignore"
                    Me.AcceptButton = Button2
                    Me.CancelButton = Button3
                Case MessageBoxButtons.OK
                    Button3.Text = "OK"
                    Button2.Visible = False
                    Button1.Visible = False
                    Me.AcceptButton = Button3
                Case MessageBoxButtons.OKCancel
                    Button3.Text = "Cancel"
                    Button2.Text = "OK"
                    Button1.Visible = False
                    Me.AcceptButton = Button2
                    Me.CancelButton = Button3
                Case MessageBoxButtons.RetryCancel
                    Button3.Text = "Cancel"
                    Button2.Text = "&Retry"
                    Button1.Visible = False
                    Me.AcceptButton = Button2
                    Me.CancelButton = Button3
                Case MessageBoxButtons.YesNo
                    Button3.Text = "&No"
                    Button2.Text = "&Yes"
                    Button1.Visible = False
                    Me.AcceptButton = Button2
                    Me.CancelButton = Button3
                Case MessageBoxButtons.YesNoCancel
                    Button3.Text = "Cancel"
                    Button2.Text = "&No"
                    Button1.Text = "&Yes"
                    Me.CancelButton = Button3
                    Me.AcceptButton = Button1
            End Select

            ' Each DialogResult is derived from the final caption, for example "&Retry" becomes
            ' "retry" and then DialogResult.Retry. Hidden buttons keep whatever their designer
            ' caption maps to.
            Button1.DialogResult = determineDialogResult(Button1.Text)
            Button2.DialogResult = determineDialogResult(Button2.Text)
            Button3.DialogResult = determineDialogResult(Button3.Text)

            ' Hand, Stop, Warning and Asterisk share the values of Error, Exclamation and
            ' Information, so they match those cases; only None (or an undefined value) reaches
            ' Case Else and shows the Information icon.
            Select Case oMessageBoxIcon
                Case MessageBoxIcon.Error
                    pbIcon.Image = System.Drawing.SystemIcons.Error.ToBitmap
                Case MessageBoxIcon.Exclamation
                    pbIcon.Image = System.Drawing.SystemIcons.Exclamation.ToBitmap
                Case MessageBoxIcon.Information
                    pbIcon.Image = System.Drawing.SystemIcons.Information.ToBitmap
                Case MessageBoxIcon.Question
                    pbIcon.Image = System.Drawing.SystemIcons.Question.ToBitmap
                Case Else
                    pbIcon.Image = System.Drawing.SystemIcons.Information.ToBitmap
            End Select

            ' Runs after the button layout, so an explicit choice replaces the layout's
            ' AcceptButton; the chosen button also moves to tab index 0.
            Select Case oDefaultButton
                Case UserDefaultButtonEnum.Button1
                    Me.AcceptButton = Button1
                    Button1.TabIndex = 0
                Case UserDefaultButtonEnum.Button2
                    Me.AcceptButton = Button2
                    Button2.TabIndex = 0
                Case UserDefaultButtonEnum.Button3
                    Me.AcceptButton = Button3
                    Button3.TabIndex = 0
            End Select

            ' Sizing runs last so the inner controls match the requested form size, not the
            ' designer size.
            setSize(intWidth, intHeight)

            ' Keeps the dialog above other windows even when the owner is not in front.
            Me.TopMost = True

      End If
   End Sub


   Private Sub MessageDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

   End Sub

   ''' <summary>
   ''' Sizes the inner controls from the requested form size. For the default 480 by 370: title and
   ''' group box width 480-45-30=405, group box height 370-41-110=219, question box 390 by 199. The
   ''' additional-info box is then CInt(199/3.75)=53 high and placed at the group box top plus
   ''' 219-53-40=126.
   ''' </summary>
   Private Sub setSize(ByVal intWidth As Integer, ByVal intHeight As Integer)
      Me.Height = intHeight
      Me.Width = intWidth

      lblTitle.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER
      gbGroupBox.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER
      gbGroupBox.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER
      tbQuestion.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER - C_INNERBORDERRIGHT
      tbQuestion.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER - C_INNERBORDERBOTTOM
      tbAdditionalInfo.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER - C_INNERBORDERRIGHT
      ' The additional-info box is a fixed fraction of the question box height. CInt rounds to the
      ' nearest integer, with halves going to the even value.
      tbAdditionalInfo.Height = CInt(tbQuestion.Height / 3.75)
      ' The box is placed against the bottom of the group box, leaving a 40-pixel margin below it
      ' inside the group box.
      tbAdditionalInfo.Top = gbGroupBox.Top + gbGroupBox.Height - tbAdditionalInfo.Height - 40
   End Sub

   ''' <summary>
   ''' Turns a button caption into the result the dialog returns: mnemonic ampersands are stripped
   ''' and the text is lower-cased before matching. Any caption not listed, including an empty one,
   ''' yields DialogResult.None.
   ''' </summary>
   Private Function determineDialogResult(ByVal strButtonText As String) As DialogResult
      strButtonText = strButtonText.Replace("&", "")
      Select Case strButtonText.ToLower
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
         Case Else
            Return DialogResult.None
      End Select
   End Function

   ''' <summary>
   ''' Single-text variant that wraps the text in a one-entry list and forwards all arguments to the
   ''' list overload.
   ''' </summary>
   Public Sub showDialogForm(ByVal strTopTitle As String, ByVal strTitle As String, ByVal strText As String, ByVal oMessageBoxIcon As MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal oParent As Form,
                             Optional ByVal strAdditionalInfo As String = "", Optional ByVal intWidth As Integer = C_DEFAULTWIDTH, Optional ByVal intHeight As Integer = C_DEFAULTHEIGHT, Optional ByVal oFormStartPosition As FormStartPosition = FormStartPosition.CenterParent, Optional ByVal bDontShowAgainMessageControl As Boolean = False,
                             Optional ByVal oShowQuestionScrollbars As ScrollBars = ScrollBars.None, Optional ByVal oShowAdditionalInfoScrollbars As ScrollBars = ScrollBars.None)

    showDialogForm(strTopTitle, strTitle, New List(Of sMessageText) From {New sMessageText(strText)}, oMessageBoxIcon, oButtons, oDefaultButton, oParent, strAdditionalInfo, intWidth, intHeight, oFormStartPosition, bDontShowAgainMessageControl, oShowQuestionScrollbars, oShowAdditionalInfoScrollbars)

  End Sub

  ''' <summary>
  ''' Shows the already-constructed form modally, with oParent as its owner.
  ''' </summary>
  Public Sub showDialogForm(ByVal strTopTitle As String, ByVal strTitle As String, ByVal lstText As List(Of sMessageText), ByVal oMessageBoxIcon As MessageBoxIcon, ByVal oButtons As MessageBoxButtons, ByVal oDefaultButton As UserDefaultButtonEnum, ByVal oParent As Form,
                             Optional ByVal strAdditionalInfo As String = "", Optional ByVal intWidth As Integer = C_DEFAULTWIDTH, Optional ByVal intHeight As Integer = C_DEFAULTHEIGHT, Optional ByVal oFormStartPosition As FormStartPosition = FormStartPosition.CenterParent, Optional ByVal bDontShowAgainMessageControl As Boolean = False,
                             Optional ByVal oShowQuestionScrollbars As ScrollBars = ScrollBars.None, Optional ByVal oShowAdditionalInfoScrollbars As ScrollBars = ScrollBars.None)

    ' When called from a thread other than the one that created the form, the call is re-run
    ' through Invoke. On the form's thread InvokeRequired is False, so the recursion ends in
    ' ShowDialog. Invoke waits, so the calling thread blocks until the dialog closes.
    If Me.InvokeRequired Then
      Dim d As New SetCallback(AddressOf showDialogForm)
      Me.Invoke(d, strTopTitle, strTitle, lstText, oMessageBoxIcon, oButtons, oDefaultButton, oParent, strAdditionalInfo, intWidth, intHeight, oFormStartPosition, bDontShowAgainMessageControl, oShowQuestionScrollbars, oShowAdditionalInfoScrollbars)
    Else
      ' ShowDialog returns only after a button sets DialogResult or the form is closed. The caller
      ' reads DialogResult or DontShowMessageboxAgain afterwards.
      Me.ShowDialog(oParent)
    End If
  End Sub

  ''' <summary>
  ''' Reflects the user's tick. The constructor resets it to False, so it is only meaningful after
  ''' the dialog has been shown.
  ''' </summary>
  Public ReadOnly Property DontShowMessageboxAgain() As Boolean
      Get
         Return cbDontShowMessageAgain.Checked
      End Get
   End Property

   ''' <summary>
   ''' Sets the caption of the "don't show again" check box; it can be set before the dialog is
   ''' shown.
   ''' </summary>
   Public WriteOnly Property DontShowMessageboxAgainText() As String
      Set(ByVal value As String)
         cbDontShowMessageAgain.Text = value
      End Set
   End Property

   ''' <summary>
   ''' The click handlers recompute the result from the caption, so the returned value always
   ''' matches the text the user clicked, regardless of the button's DialogResult property.
   ''' </summary>
   Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
      Me.DialogResult = determineDialogResult(Button1.Text)
      Me.Close()
   End Sub

   Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
      Me.DialogResult = determineDialogResult(Button2.Text)
            Me.Close()
   End Sub

    ''' <summary>
    ''' Button3 carries OK, Cancel, Ignore or No depending on the layout. Because it is the
    ''' CancelButton in most layouts, Escape also ends here.
    ''' </summary>
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Me.DialogResult = determineDialogResult(Button3.Text)
        Me.Close()
    End Sub
End Class
