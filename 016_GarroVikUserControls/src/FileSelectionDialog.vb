''' <summary>
''' A picker form that shows a title, an archive name and a list of file names, and lets the user
''' choose one file with a message-box-style set of buttons and an icon. The constructor fills the
''' list and selects its first entry. It then maps the requested MessageBoxButtons set onto three
''' buttons, captions them, and gives each button a DialogResult taken from its caption through
''' determineDialogResult. oAcceptResult holds the result that a double-click on the list returns.
''' The caller reads SelectedFile after the form closes, and pressing any button with no entry
''' selected returns Cancel.
''' </summary>
Public Class FileSelectionDialog

#Region " Constants "
    ''' <summary>
    ''' Size of the designer layout; the constructor calls setSize only when the caller asks for a
    ''' different width or height.
    ''' </summary>
    Private Const C_DEFAULTWIDTH As Integer = 440
    Private Const C_DEFAULTHEIGHT As Integer = 340

    ''' <summary>
    ''' Margins that setSize subtracts from the form size to fit the inner controls, e.g. a width of
    ''' 600 gives lblTitle and the group box 600-45-20=535 and the list box 535-15=520.
    ''' </summary>
    Private Const C_TOPBORDER As Integer = 41
    Private Const C_BOTTOMBORDER As Integer = 85
    Private Const C_LEFTBORDER As Integer = 45
    Private Const C_RIGHTBORDER As Integer = 20
    Private Const C_INNERBORDERRIGHT As Integer = 15
    Private Const C_INNERBORDERBOTTOM As Integer = 20
#End Region

#Region "Enumerations"
    Public Enum UserDefaultButtonEnum As Integer
        [Default] = 0
        Button1 = 1
        Button2 = 2
        Button3 = 3
    End Enum
#End Region

#Region " Declarations "

    Dim oAcceptResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK ' This also determines the resulting DialogResult after double-clicking into list-box.
#End Region

#Region " Constructors "

    Public Sub New(ByVal strTopTitle As String, _
                    ByVal strTitle As String, _
                    ByVal strZipFile As String, _
                    ByVal lstFiles As List(Of String), _
                    ByVal oMessageBoxIcon As MessageBoxIcon, _
                    ByVal oButtons As MessageBoxButtons, _
                    ByVal oDefaultButton As UserDefaultButtonEnum, _
                    Optional ByVal intWidth As Integer = C_DEFAULTWIDTH, _
                    Optional ByVal intHeight As Integer = C_DEFAULTHEIGHT)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.Text = strTopTitle
        lblTitle.Text = strTitle
        lblZIPFileName.Text = strZipFile

        lbFiles.Items.Clear()
        ' Selecting the first entry means SelectedFile is not Nothing at once, so a button press
        ' returns that button's own result rather than Cancel.
        lbFiles.Items.AddRange(lstFiles.ToArray)
        If lbFiles.Items.Count > 0 Then lbFiles.SelectedIndex = 0

        ' Button3 gets the last button of each set, Button2 the one before it and Button1 the
        ' first, and unused buttons are hidden; a set not listed here keeps the designer captions.
        Select Case oButtons
            Case MessageBoxButtons.OK
                Button3.Text = "OK"
                Button2.Visible = False
                Button1.Visible = False
                Me.AcceptButton = Button3
                Me.oAcceptResult = DialogResult.OK
            Case MessageBoxButtons.OKCancel
                Button3.Text = "Cancel"
                Button2.Text = "OK"
                Button1.Visible = False
                Me.AcceptButton = Button2
                Me.CancelButton = Button3
                Me.oAcceptResult = DialogResult.OK
            Case MessageBoxButtons.AbortRetryIgnore
                Button1.Text = "&Abort"
                Button2.Text = "&Retry"
                Button3.Text = "&Ignore"
                Me.AcceptButton = Button2
                Me.CancelButton = Button3
                Me.oAcceptResult = DialogResult.Retry
            Case MessageBoxButtons.YesNoCancel
                Button3.Text = "Cancel"
                Button2.Text = "&No"
                Button1.Text = "&Yes"
                Me.CancelButton = Button3
                Me.AcceptButton = Button1
                Me.oAcceptResult = DialogResult.Yes
            Case MessageBoxButtons.YesNo
                Button3.Text = "&No"
                Button2.Text = "&Yes"
                Button1.Visible = False
                Me.AcceptButton = Button2
                Me.CancelButton = Button3
                Me.oAcceptResult = DialogResult.Yes
            Case MessageBoxButtons.RetryCancel
                Button3.Text = "Cancel"
                Button2.Text = "&Retry"
                Button1.Visible = False
                Me.AcceptButton = Button2
                Me.CancelButton = Button3
                Me.oAcceptResult = DialogResult.Retry
        End Select

        ' This must follow the captioning above, because each result comes from the caption; a
        ' hidden button keeps its designer caption and gets None unless that text matches a known
        ' word.
        Button1.DialogResult = Me.determineDialogResult(Button1.Text)
        Button2.DialogResult = Me.determineDialogResult(Button2.Text)
        Button3.DialogResult = Me.determineDialogResult(Button3.Text)

        Select Case oMessageBoxIcon
            Case MessageBoxIcon.Error        ' Also same value as MessageBoxIcon.Hand and MessageBoxIcon.Stop
                pbIcon.Image = SystemIcons.Error.ToBitmap
            Case MessageBoxIcon.Warning      ' Same value as MessageBoxIcon.Exclamation
                pbIcon.Image = SystemIcons.Exclamation.ToBitmap
            Case MessageBoxIcon.Information  ' Same value as MessageBoxIcon.Asterisk
                pbIcon.Image = SystemIcons.Information.ToBitmap
            Case MessageBoxIcon.Question
                pbIcon.Image = SystemIcons.Question.ToBitmap
            Case MessageBoxIcon.None
                ' Don't draw any icon
            Case Else
                pbIcon.Image = SystemIcons.Information.ToBitmap
        End Select

        ' Runs after the button set so an explicit choice overrides its AcceptButton; Default
        ' keeps the set's choice, and TabIndex 0 puts the chosen button first in tab order.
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

        ' Or evaluates both sides, so changing only one value, e.g. 440 x 500, still resizes the
        ' whole layout.
        If Not intWidth = C_DEFAULTWIDTH Or Not intHeight = C_DEFAULTHEIGHT Then
            setSize(intWidth, intHeight)
        End If

        Me.TopMost = True

    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Sizes the inner controls from the new form size, e.g. a height of 500 gives the group box
    ''' 500-41-85=374 and the list box 374-20=354.
    ''' </summary>
    Private Sub setSize(ByVal intWidth As Integer, ByVal intHeight As Integer)
        Me.Height = intHeight
        Me.Width = intWidth

        lblTitle.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER

        gbGroupBox.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER
        gbGroupBox.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER

        lbFiles.Width = intWidth - C_LEFTBORDER - C_RIGHTBORDER - C_INNERBORDERRIGHT
        lbFiles.Height = intHeight - C_TOPBORDER - C_BOTTOMBORDER - C_INNERBORDERBOTTOM

    End Sub

    ''' <summary>
    ''' Strips the mnemonic ampersand and lower-cases the caption, so "&amp;Retry" becomes "retry"
    ''' and gives Retry; any caption not listed gives None.
    ''' </summary>
    Private Function determineDialogResult(ByVal strButtonText As String) As System.Windows.Forms.DialogResult
        strButtonText = strButtonText.Replace("&", "")

        Select Case strButtonText.ToLower
            Case "abort"
                Return System.Windows.Forms.DialogResult.Abort
            Case "cancel"
                Return System.Windows.Forms.DialogResult.Cancel
            Case "ignore"
                Return System.Windows.Forms.DialogResult.Ignore
            Case "no"
                Return System.Windows.Forms.DialogResult.No
            Case "none"
                Return System.Windows.Forms.DialogResult.None
            Case "ok"
                Return System.Windows.Forms.DialogResult.OK
            Case "retry"
                Return System.Windows.Forms.DialogResult.Retry
            Case "yes"
                Return System.Windows.Forms.DialogResult.Yes
            Case Else
                Return System.Windows.Forms.DialogResult.None
        End Select

    End Function

    ''' <summary>
    ''' Returns Nothing when no list entry is selected, which the button handlers read as Cancel.
    ''' </summary>
    Public ReadOnly Property SelectedFile() As String
        Get
            If lbFiles.SelectedItem IsNot Nothing Then
                Return lbFiles.SelectedItem.ToString
            Else
                Return Nothing
            End If

        End Get
    End Property
#End Region

    Private Sub lbFiles_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbFiles.DoubleClick
        Try
            ' The null-conditional gives Nothing when nothing is selected, and that counts as
            ' False, as does a zero length, so the dialog stays open in either case.
            If lbFiles.SelectedItem?.ToString.Length Then
                ' Returns the result chosen for the button set, e.g. Yes for YesNo, instead of the
                ' result of whichever button was clicked.
                Me.DialogResult = Me.oAcceptResult
                Me.Close()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The result is read again from the caption, not from Button1.DialogResult, and with no
    ''' selection even a Yes or OK button returns Cancel.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Me.SelectedFile IsNot Nothing Then
            Me.DialogResult = Me.determineDialogResult(Button1.Text)
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same rule as Button1: the caption's result when a file is selected, otherwise Cancel.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If Me.SelectedFile IsNot Nothing Then
            Me.DialogResult = Me.determineDialogResult(Button2.Text)
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Same rule as Button1; for the OK set this is the only visible button.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If Me.SelectedFile IsNot Nothing Then
            Me.DialogResult = Me.determineDialogResult(Button3.Text)
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        Me.Close()
    End Sub

End Class
