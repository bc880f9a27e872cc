Public Class EnhancedFileSaveDialog

    Inherits UserControl

#Region "Choose File Dialog Interface Description"
    ' Events and functions
    ' - Event ValidSelection: Returns the result the user selected in the File save dialog
    '   If this event is raised the result has changed
    ' - Function ClearPath(): Resets the selection
    ' - Function ChooseFileSave(): Triggers raising the File Save dialog; Triggers raising the ValidSelection event
    ' - Function doChooseFileSave(ByVal strInitialDirectory As String): Triggers raising the File save dialog; Files will be searched and saved in strInitialDirectory; Triggers raising the ValidSelection event
    '
    ' Properties
    ' - Property ValidSelection: Returns the result the user selected in the File Save dialog ( set with function ChooseFileSave() or the File Save dialog
    ' - Property Title: Returns or sets the Title shown in the control (Lable above the button to start the FileSave dialog)
    ' - Property SelectedFilePath: Returns the target path the user selected in the File Save dialog
    ' - Property FileExtension: Expects a file extension, used to set the SaveFileDialog.Filter
    ' - Property FileExtensionDescription: Returns or sets the file extension (description)
    ' - Property _BorderColor: Set or returns the color of the button
    ' - Property ButtonText: Returns or sets the Text displayed in the control (button to trigger the FileSave dialog)
    '
    ' Delegates
    ' - dFileSaveDialogDelegate: The ChooseFileSave() function triggers this delegate, this enables the user control to work without an
    '   external FileSave dialog
    ' - dCheckValidFile: Delegate to receive feedback in the control if the chosen file is valid or not
    '
    ' Constructors
    ' - New(): Sets default properties; Text button: 'Choose file ...', File extension 'dorterio'
    ' - New(ByVal strFileExtension As String, ByVal strFileExtensionDescriptionAs String): Constructor to set the file extension and file description
    ' - New(ByRef dFileSaveDialogDelegate As Garrovik.UserControls.EnhancedFileSaveDialog.delegateFileSaveDialog, ByRef dCheckValidFile As Garrovik.UserControls.EnhancedFileSaveDialog.delegateCheckValidFile): Used to externalize the OpenDialog
    ' - New(ByVal frmSaveFileDAialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String): Constructor to set the file extension, file description and a FileSave dialog frame to use rather than the internal predefined
    ' - New(frmSaveFileDialog As SaveFileDialog, strFileExtension As String, strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile): Used to handover an existing SaveFileDailo frame
    '
#End Region

#Region "ValidSelectionEvent Event"
    'Object event: Is raised when the user has selected and approved a file
    Public Event ValidSelectionEvent(ByVal bValid As Boolean)
#End Region

#Region "Member variables used in the class"
    ' External openFileDialog handling
    Private _frmSaveFileDialog As SaveFileDialog 'controls the possibility to externalting the file open dialog, every control gets its own to enable several parallel selections
    'Delegate external FileSaveDialog handling
    Public Delegate Function delegateFileSaveDialog() As String
    ''' <summary>
    ''' When set, this delegate replaces the dialog completely: filter, extension, initial directory
    ''' and the stored folder are not used.
    ''' </summary>
    Private _dFileSaveDialogDelegate As delegateFileSaveDialog
    'Delegate to receive feedback in the control if the chosen file is okay or not
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
    ''' <summary>
    ''' Consulted for both the SaveFileDialog and the delegate path; when Nothing, the dialog path
    ''' accepts any name whose folder exists.
    ''' </summary>
    Private _dCheckValidFile As delegateCheckValidFile

    'Specify file extension filter
    Private _strFileExtension As String = "dorterio"
    Private _strFileExtensionDescription As String = "Garrovik differential parameter file"

    'Images showing validity of selection
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red

    'Results of selection
    Private _bValidSelection As Boolean = False
    Private _strSelectedFilePath As String = ""

    ' Gui
    Private Const C_CONTROLINDENT As Integer = 7
    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose your file..."
    Private _strButtonText As String = "Choose File..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Starts at the default folder and is later overwritten by doRememberPath.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath    'Stores from the last call on the folder chosen folder
#End Region

#Region "Constructors"
    Public Sub New()
        'This calls is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        'This calls is required by the Windows Form Designer.
        InitializeComponent()

        'Set file extension
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub

    Public Sub New(ByRef dFileSaveDialogDelegate As delegateFileSaveDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        'This calls is required by the Windows Form Designer.
        InitializeComponent()

        'Register delegate
        _dFileSaveDialogDelegate = dFileSaveDialogDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub

    ''' <summary>
    ''' CheckPathExists, AddExtension, RestoreDirectory, Filter and DefaultExt of the supplied
    ''' dialog are overwritten on every doChooseFileSave call.
    ''' </summary>
    Public Sub New(ByVal frmSaveFileDialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        'This calls is required by the Windows Form Designer.
        InitializeComponent()

        'Register dialog
        _frmSaveFileDialog = frmSaveFileDialog

        'Set file extension
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub

    Public Sub New(ByVal frmSaveFileDialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        ' This calls is required by the Windows Form Designer.
        InitializeComponent()

        ' register dialog
        _frmSaveFileDialog = frmSaveFileDialog

        ' set file extension
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription

        ' register delegate to check if the file is valid
        _dCheckValidFile = dCheckValidFile
    End Sub

#End Region

#Region "Class properties"
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Title")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
            lblTitle.Text = strTitle
        End Set
    End Property

    ' returns the result the user selected in the FileSave dialog
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property

    ' Set delegate to check if the chosen file is valid
    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal Value As delegateCheckValidFile)
            _dCheckValidFile = Value
        End Set
    End Property

    ' Property to specify which folder has preset selection for FileSaveDialog
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Selected folder at startup")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal Value As String)
            ' A folder that does not exist falls back to the default instead of being kept.
            If My.Computer.FileSystem.DirectoryExists(Value) = True Then
                _strFolderPath = Value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property

    ' Returns the selected file path
    ' @return: selected file path; if not valid selection "" 
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Selected path to file")> _
    Public ReadOnly Property SelectedFilePath() As String
        Get
            ' The stored path stays hidden while the selection is invalid.
            If ValidSelection = True Then
                Return _strSelectedFilePath
            Else
                Return ""
            End If
        End Get
    End Property

    'File extension
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("File extension")> _
    Public Property FileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal Value As String)
            'Removed * and . before extension
            _strFileExtension = Value.Replace("*", "").Replace(".", "")
        End Set
    End Property

    'Description of file format
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Desription of file format")> _
    Public Property FileExtensionDescription() As String
        Get
            Return _strFileExtensionDescription
        End Get
        Set(ByVal Value As String)
            _strFileExtensionDescription = Value
        End Set
    End Property

    'Color of the Button
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Color of the button"), System.ComponentModel.DefaultValue(GetType(Color), "White")> _
    Public Property _BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(ByVal Value As Color)
            colButton = Value
            btnChooseFile.BackColor = colButton
            Invalidate()
        End Set
    End Property

    'Text of the button
    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Button Text")> _
    Public Property ButtonText() As String
        Get
            Return _strButtonText
        End Get
        Set(ByVal Value As String)
            _strButtonText = Value
            btnChooseFile.Text = _strButtonText
        End Set
    End Property

#End Region

#Region "Change Look of Element"

#Region "Layout"
    ''' <summary>
    ''' Keeps the button 2 px from the right edge; for example a width of 371 places a 100 px button
    ''' at x = 269.
    ''' </summary>
    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        'Adjust size
        btnChooseFile.Location = New Point(Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Width - tbFilePath.Location.X - (Width - (btnChooseFile.Location.X + btnChooseFile.Width))
        ' Right-aligns the marker with the button; with the button at 269 and width 100, a 16 px
        ' image sits at x = 353.
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    ' Handles Click on Button btnChooseFile: Call open file dialog and update components
    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        ' SelectedFilePath returns "" while this flag is False, so the dialog pre-fills the
        ' previous file name from the stored path.
        _bValidSelection = False    'reset valid selection status

        ' Open FileSaveDialong 
        doChooseFileSave()
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

#End Region

#Region "Subs which ChangeLook"
    ' Clears the selected file path and sets the gui
    Public Sub clearPath()
        'Remove all
        _strSelectedFilePath = ""
        ' Resets state without raising ValidSelectionEvent, so listeners keep the last reported
        ' value.
        _bValidSelection = False

        updateValidityIndicator()   'Updates validity indicator image
    End Sub

    Private Sub updateValidityIndicator()
        If ValidSelection = True Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If

        ' Because SelectedFilePath is used, an invalid selection shows an empty box.
        setGUIFilePath(SelectedFilePath)  'Update Gui
    End Sub

    Private Sub setGUIFilePath(ByVal strFilePath As String)
        ' The box holds only the shortened display text; read the path from SelectedFilePath.
        tbFilePath.Text = doShortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)  'Add selected file to GUI
    End Sub

    Private Sub doRefreshValidity()
        updateValidityIndicator()

        ' Raised after every run of doChooseFileSave, also after a cancel or when the result did
        ' not change; clearPath does not raise it.
        RaiseEvent ValidSelectionEvent(ValidSelection)    'Return the result of the selection (Event containing valid selection parameter)
    End Sub

    Public Sub doChooseFileSave()
        doChooseFileSave("")
    End Sub

    ' Initiates the File save dialog
    Public Sub doChooseFileSave(ByVal strInitialDirectory As String)
        Dim outvarEx As Exception

        If _dFileSaveDialogDelegate IsNot Nothing Then
            'Trigger delegate
            _strSelectedFilePath = _dFileSaveDialogDelegate.Invoke    'Invoke delegate
            ' On the delegate path, a non-empty returned name is valid unless _dCheckValidFile
            ' rejects it.
            _bValidSelection = _strSelectedFilePath <> "" AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else    'Use existing or generate savedialog
            ' The dialog is created once and reused, so values such as FileName and
            ' InitialDirectory carry over between calls unless overwritten below.
            If _frmSaveFileDialog Is Nothing Then
                _frmSaveFileDialog = New Windows.Forms.SaveFileDialog
            End If

            'Load openFileDialog properties
            _frmSaveFileDialog.CheckPathExists = True
            _frmSaveFileDialog.AddExtension = True
            ' With RestoreDirectory False, the dialog can leave the process current directory at
            ' the folder the user browsed to.
            _frmSaveFileDialog.RestoreDirectory = False

            'Set file extension
            _frmSaveFileDialog.Filter = FileExtensionDescription & " (*." & FileExtension & ")|*." & FileExtension
            _frmSaveFileDialog.DefaultExt = FileExtension

            'Set last chosen path as preset
            If strInitialDirectory <> "" Then
                'Set initial directory
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) = True Then
                    ' A missing directory is ignored silently and the dialog keeps whatever
                    ' InitialDirectory it had; the file name is not pre-filled on this branch.
                    _frmSaveFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                'Set initial directory
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) = True Then
                    _frmSaveFileDialog.InitialDirectory = _strFolderPath
                End If

                'or last file name
                Try
                    If _strSelectedFilePath <> "" Then
                        _frmSaveFileDialog.FileName = System.IO.Path.GetFileName(_strSelectedFilePath)
                    End If
                Catch outvarEx

                End Try
            End If

            ' show dialog
            If _frmSaveFileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                'Remember new path
                If My.Computer.FileSystem.DirectoryExists(IO.Path.GetDirectoryName(_frmSaveFileDialog.FileName)) = True Then
                    'FileSave okay ... set File
                    _strSelectedFilePath = _frmSaveFileDialog.FileName

                    'Check if file is valid
                    If Not _dCheckValidFile Is Nothing Then
                        ' check if the file is a valid file 
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) = True Then
                            _bValidSelection = True
                        Else
                            _bValidSelection = False
                            ' A rejected file clears the path, so the remembered folder stays
                            ' unchanged and SelectedFilePath stays "".
                            _strSelectedFilePath = ""
                        End If
                    Else
                        ' Set status to true if delegate for file check is not available
                        _bValidSelection = True
                    End If

                Else
                    ' Reached when the folder of the chosen name does not exist.
                    _strSelectedFilePath = ""
                    _bValidSelection = False
                End If
            Else
                'FileSave failed ... reset name
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If
        End If

        doRememberPath(_strSelectedFilePath) 'Remember selected file path

        'Update gui
        tbFilePath.Text = doShortenToElipsisString(_strSelectedFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
        'Refresh gui and set output parameter
        doRefreshValidity()
    End Sub

    ' Remembers the last selected file path
    Private Sub doRememberPath(ByVal strFilePath As String)
        Try
            If strFilePath <> "" Then
                Dim fiFileInfo As New IO.FileInfo(strFilePath)

                ' The next call without an explicit directory opens in the folder of this
                ' selection; an empty path keeps the previous folder.
                _strFolderPath = fiFileInfo.DirectoryName
            End If
        Catch outVarEx As Exception
            ' An unusable path stores "", which fails DirectoryExists on the next call, so
            ' InitialDirectory is then left as it was.
            _strFolderPath = ""
        End Try
    End Sub

    Private Shared Function doShortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As System.Drawing.Font, Optional ByVal oFormatFlags As System.Windows.Forms.TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        ' MeasureText with ModifyString writes the shortened text into the string's own buffer, so
        ' a private copy is made first to keep the caller's string, which may be interned,
        ' unchanged.
        Dim strShortenedString As String = String.Copy(strString)

        'Update file name, avoid using visual elements to enable threaded calls
        TextRenderer.MeasureText(strShortenedString, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

        ' The measured size is discarded; only the copy, shortened in place, is returned.
        Return strShortenedString
    End Function

#End Region

#End Region

#Region "Event Handlers"
    Private Sub EnhancedFileSaveDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
#End Region
End Class
