''' <summary>
''' A user control that lets the user pick a file path to save to and shows whether that choice is
''' valid. Clicking the button, or calling doChooseFileSave, gets a path in one of two ways: from a
''' caller-supplied dialog delegate, or from a SaveFileDialog whose filter is built from
''' FileExtension and FileExtensionDescription. An optional check delegate can then reject the path.
''' The selected path, the validity flag and the last used folder are kept in fields that later
''' choices reuse. After each choice the control refreshes the coloured indicator and the shortened
''' path text, then raises ValidSelectionEvent with the result.
''' </summary>
Public Class EnhancedFileSaveDialogV
    Private _frmSaveFileDialog As SaveFileDialog
    ''' <summary>
    ''' When set, this delegate replaces the built-in dialog entirely, so the filter, extension and
    ''' folder settings have no effect.
    ''' </summary>
    Private _dFileSaveDialogDelegate As delegateFileSaveDialog
    Private _dCheckValidFile As delegateCheckValidFile

#Region "File Extension and Description"
    Private _strFileExtension As String = "dorterio"
    Private _strFileExtensionDescription As String = "Garrovik differential parameter file"
    Private imgValid As Image = My.Resources.plain_green, imgNotValid As Image = My.Resources.plain_red
#End Region
#Region "Selected File Path"
    Private _bValidSelection As Boolean = False
    Private _strSelectedFilePath As String = ""
    Private Const C_CONTROLINDENT As Integer = 7
    Private colButton As Color = System.Drawing.Color.White
    Private strTitle As String = "Please choose your file..."
    Private _strButtonText As String = "Choose File..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Both fields start at "c:\". The folder is replaced after every non-empty choice, so the next
    ''' dialog opens where the last file was saved.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath

#End Region

    Public Delegate Sub ValidSelectionEventEventHandler(ByVal bValid As Boolean)
    Public Event ValidSelectionEvent As ValidSelectionEventEventHandler

    ''' <summary>
    ''' Receives the full chosen path and returns False to reject it. A rejection makes the
    ''' selection invalid.
    ''' </summary>
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
    Public Delegate Function delegateFileSaveDialog() As String

#Region "Constructors"
    Public Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        InitializeComponent()
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub

    ''' <summary>
    ''' The extension and description keep their defaults here, because they are only used when no
    ''' dialog delegate is present.
    ''' </summary>
    Public Sub New(ByRef dFileSaveDialogDelegate As delegateFileSaveDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        _dFileSaveDialogDelegate = dFileSaveDialogDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub
    Public Sub New(ByVal frmSaveFileDialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        InitializeComponent()
        _frmSaveFileDialog = frmSaveFileDialog
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub

    Public Sub New(ByVal frmSaveFileDialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        _frmSaveFileDialog = frmSaveFileDialog
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
        _dCheckValidFile = dCheckValidFile
    End Sub
#End Region
    <ComponentModel.Description("Title"), ComponentModel.Category("UserDefined Settings")> _
    Public Property Title As String
        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set
    End Property

    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property

    <ComponentModel.Browsable(False)> _
    WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal value As delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property

#Region "Properties"
    <ComponentModel.Description("Selected folder at startup"), ComponentModel.Category("UserDefined Settings")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal value As String)

            ' A folder that does not exist falls back to the default "c:\" instead of being
            ' stored.
            If My.Computer.FileSystem.DirectoryExists(value) = True Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property
    <ComponentModel.Description("Selected path to file"), ComponentModel.Category("UserDefined Settings")> _
    Public ReadOnly Property SelectedFilePath() As String
        Get
            ' Callers see an empty string whenever the last choice failed or was rejected, even if
            ' a path is still held internally.
            If ValidSelection Then
                Return _strSelectedFilePath
            End If
            Return ""
        End Get
    End Property
    <ComponentModel.Description("File extension"), ComponentModel.Category("UserDefined Settings")> _
    Public Property FileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal value As String)
            ' Strips wildcards and dots so the filter can be rebuilt uniformly, e.g. "*.dat"
            ' becomes "dat".
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
    End Property

    <ComponentModel.Description("Desription of file format"), ComponentModel.Category("UserDefined Settings")> _
    Public Property FileExtensionDescription() As String
        Get
            Return _strFileExtensionDescription
        End Get
        Set(ByVal value As String)
            _strFileExtensionDescription = value
        End Set
    End Property

    <ComponentModel.DefaultValue(GetType(Color), "White"), _
    ComponentModel.Description("Color of the button"), _
    ComponentModel.Category("UserDefined Settings")> _
    Public Property _BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(ByVal value As Color)
            colButton = value
            ' The stored colour is applied to the choose button's background, and the control is
            ' repainted.
            btnChooseFile.BackColor = colButton
            Invalidate()
        End Set
    End Property
    <ComponentModel.Description("Button Text"), ComponentModel.Category("UserDefined Settings")> _
    Public Property ButtonText() As String
        Get
            Return _strButtonText
        End Get
        Set(ByVal value As String)
            _strButtonText = value
            btnChooseFile.Text = _strButtonText
        End Set
    End Property
#End Region

    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Pins the button 2 pixels from the right edge, e.g. control width 300 and button width 90
        ' give X = 208 and a text box width of 203. The indicator's right edge is aligned with the
        ' button's right edge.
        btnChooseFile.Location = New System.Drawing.Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Me.Width - btnChooseFile.Width - 7
        pbValidSelection.Location = New System.Drawing.Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    Private Sub btnChooseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        ' Reset the valid selection flag.
        _bValidSelection = False

        ' Update the valid selection.
        doChooseFileSave()
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' Resets the selection and the indicator but raises no ValidSelectionEvent, so listeners are
    ''' not told of the change.
    ''' </summary>
    Public Sub clearPath()
        _strSelectedFilePath = ""
        _bValidSelection = False

        updateValidityIndicator()
    End Sub
    Private Sub updateValidityIndicator()
        If ValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        ' Uses SelectedFilePath rather than the raw field, so the text box goes blank whenever the
        ' selection is invalid.
        setGUIFilePath(SelectedFilePath)
    End Sub

    Private Sub setGUIFilePath(ByVal strFilePath As String)
        tbFilePath.Text = doShortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub

    ''' <summary>
    ''' Must run after the flag and path are final, since both the indicator and the event read
    ''' ValidSelection.
    ''' </summary>
    Private Sub doRefreshValidity()
        ' Update the validity indicator.
        updateValidityIndicator()

        ' Send validity event.
        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub

    Public Sub doChooseFileSave()
        doChooseFileSave("")
    End Sub
    ''' <summary>
    ''' A non-empty strInitialDirectory is used only if it exists. In that case the previous file
    ''' name is not preselected; that happens only on the remembered-folder branch.
    ''' </summary>
    Public Sub doChooseFileSave(ByVal strInitialDirectory As String)
        If _dFileSaveDialogDelegate IsNot Nothing Then
            ' An empty string returned by the dialog delegate counts as a cancelled choice.
            _strSelectedFilePath = _dFileSaveDialogDelegate.Invoke()
            ' With a custom dialog delegate, a non-empty returned name is valid unless the check
            ' delegate rejects it.
            _bValidSelection = _strSelectedFilePath <> "" AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))

        Else
            ' Create the dialog.
            If _frmSaveFileDialog Is Nothing Then _frmSaveFileDialog = New SaveFileDialog

            ' Check that this the user enters a valid path.
            _frmSaveFileDialog.CheckPathExists = True

            ' Automatically add this file extension.
            _frmSaveFileDialog.AddExtension = True

            ' Don't restore the current directory after the dialog is shown.
            _frmSaveFileDialog.RestoreDirectory = False

            ' Set the filter.
            _frmSaveFileDialog.Filter = FileExtensionDescription & " (*." & FileExtension & ")|*." & FileExtension

            ' Set the deault extension to the file extension used in this application.
            _frmSaveFileDialog.DefaultExt = FileExtension

            ' Check for valid initial directory
            If strInitialDirectory <> "" Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmSaveFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmSaveFileDialog.InitialDirectory = _strFolderPath
                End If
                ' Preselect the name of the previously chosen file.
                Try
                    If _strSelectedFilePath <> "" Then
                        ' Only the file name part is preselected; the folder comes from
                        ' InitialDirectory.
                        _frmSaveFileDialog.FileName = System.IO.Path.GetFileName(_strSelectedFilePath)
                    End If
                Catch ex As Exception
                End Try
            End If

            ' Show the save file dialog.
            If _frmSaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                ' Check that the directory contained within this file really exists!
                If My.Computer.FileSystem.DirectoryExists(IO.Path.GetDirectoryName(_frmSaveFileDialog.FileName)) Then
                    _strSelectedFilePath = _frmSaveFileDialog.FileName
                    ' Check if this is a valid file.
                    If _dCheckValidFile IsNot Nothing Then
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) = True Then
                            _bValidSelection = True
                        Else
                            ' A rejected path is cleared so it is neither displayed nor
                            ' remembered.
                            _strSelectedFilePath = ""
                            _bValidSelection = False
                        End If
                    Else
                        _bValidSelection = True
                    End If

                Else
                    _strSelectedFilePath = ""
                    _bValidSelection = False
                End If
            Else
                ' Cancelling the dialog also discards any earlier valid selection.
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If
        End If
        ' The folder is remembered before the display refresh, so the next call starts from it.
        doRememberPath(_strSelectedFilePath)
        ' doRefreshValidity sets this text again afterwards from SelectedFilePath.
        tbFilePath.Text = doShortenToElipsisString(_strSelectedFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
        doRefreshValidity()
    End Sub
    Private Sub doRememberPath(ByVal strFilePath As String)
        Try
            ' An empty path leaves the remembered folder unchanged.
            If strFilePath <> "" Then
                Dim oFileInfo As New System.IO.FileInfo(strFilePath)
                ' FileInfo derives the folder from the path string; the file itself need not exist
                ' yet.
                _strFolderPath = oFileInfo.DirectoryName
            End If
        Catch ex As Exception
            ' Don't throw an exception. There's nothing much the user can do about that problem. Just clear the settings.
            _strFolderPath = ""
        End Try
    End Sub
    ' Function returning a shortened string using elipses.
    Private Shared Function doShortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Font, Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        ' The ModifyString flag makes MeasureText write the shortened text into the passed
        ' string's own buffer. Copying first keeps the caller's string unchanged.
        Dim strShortString As String = String.Copy(strString)
        ' A height of 0 limits only the width. PathEllipsis replaces middle folders with "..." so
        ' the drive and file name stay visible.
        TextRenderer.MeasureText(strShortString, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strShortString
    End Function


    Private Sub EnhancedFileSaveDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub
End Class
