' A file-path picker control for choosing where to save a file, with a text box, a choose button
' and a green or red validity image. A button click runs chooseFileSave, which gets a path either
' from a custom delegate or from a SaveFileDialog built from FileExtensionList,
' DefaultFileExtension and the remembered folder. The result can then be vetted by an optional
' check delegate. _strSelectedFilePath and _bValidSelection are always updated as a pair. After
' each choice the folder is remembered, the text box shows the path shortened with an ellipsis,
' the image is swapped and ValidSelectionEvent is raised.
Imports System.ComponentModel
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports Garrovik.UserControls.Base


Namespace FileDialog
Public Class EnhancedFileSaveDialog

#Region "Changes"
    'Version History
    'V 1.0.6.0  - added new properties (15.02.16)
#End Region

#Region "Declaration"
    Private _frmSaveFileDialog As SaveFileDialog
    ''' <summary>
    ''' When set, this delegate replaces the SaveFileDialog entirely, and FilterList,
    ''' DefaultFileExtension and the folder path are ignored.
    ''' </summary>
    Private _dFileSaveDialogDelegate As delegateFileSaveDialog
    Private _dCheckValidFile As delegateCheckValidFile
    ''' <summary>
    ''' Held without a leading "*" or "."; the setter of DefaultFileExtension strips them.
    ''' </summary>
    Private _strFileExtension As String = "ext"
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red
    Private _bValidSelection As Boolean = False
    Private _strSelectedFilePath As String = ""

    Private Const C_CONTROLINDENT As Integer = 7

    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose your file..."
    Private _strButtonText As String = "Choose File..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Start folder for the dialog. rememberPath moves it to the folder of each chosen file, and it
    ''' falls back to "c:\" when an invalid folder is assigned.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' Re-entry guard for btnChooseFile_Click, so a click that arrives while a selection is still
    ''' running is ignored.
    ''' </summary>
    Private bLock As Boolean = False

    ''' <summary>
    ''' Raised only at the end of chooseFileSave; the SelectedFilePath setter and clearPath update
    ''' the image without raising it.
    ''' </summary>
    Public Event ValidSelectionEvent(bValid As Boolean)

    Private bDisposed As Boolean = False 'to detect redundant calls of disposing

#End Region

#Region "Constructor and Destructor"

    ''-------------Contructor and destructor -------------------
    Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Registers a single extension and makes it the default, so the dialog filter offers only that
    ''' type.
    ''' </summary>
    Sub New(strFileExtension As String, strFileExtensionDescription As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))

        DefaultFileExtension = strFileExtension
    End Sub


    ''' <summary>
    ''' With a custom save delegate the SaveFileDialog is never shown, so no extension list is
    ''' needed here.
    ''' </summary>
    Sub New(ByRef dFileSaveDialogDelegate As delegateFileSaveDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _dFileSaveDialogDelegate = dFileSaveDialogDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub

    ''' <summary>
    ''' The supplied dialog is reused on every call, but chooseFileSave overwrites its Filter,
    ''' DefaultExt, CheckPathExists, AddExtension and RestoreDirectory each time.
    ''' </summary>
    Sub New(frmSaveFileDialog As SaveFileDialog, strFileExtension As String, strFileExtensionDescription As String)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _frmSaveFileDialog = frmSaveFileDialog

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))

        DefaultFileExtension = strFileExtension
    End Sub

    Sub New(frmSaveFileDialog As SaveFileDialog, strFileExtension As String, strFileExtensionDescription As String,
            ByRef dCheckValidFile As delegateCheckValidFile)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _frmSaveFileDialog = frmSaveFileDialog

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))

        DefaultFileExtension = strFileExtension
        _dCheckValidFile = dCheckValidFile
    End Sub

    Protected Overrides Sub Finalize()
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
        Dispose(False)
        MyBase.Finalize()
    End Sub

    'Closes all controls 
    Public Overloads Sub Dispose()
        ' Finalization is suppressed first because Dispose(True) performs the cleanup the
        ' finalizer's Dispose(False) call would otherwise repeat.
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

#End Region

    Private Sub EnhancedFileSaveDialog_Load(sender As Object,
                                            e As EventArgs) Handles Me.Load

    End Sub

    <Description("Title"),
    Category("UserDefined Settings")>
    Public Property Title As String
        Get
            Return strTitle
        End Get
        Set
            strTitle = value
            lblTitle.Text = strTitle
        End Set
    End Property


    <Browsable(False)>
    Public ReadOnly Property ValidSelection As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property


    <Browsable(False)>
    Public WriteOnly Property CheckValidFileDelegate As delegateCheckValidFile
        Set
            _dCheckValidFile = Value
        End Set
    End Property

    <Description("Selected folder at startup"),
    Category("UserDefined Settings")>
    Public Property FolderSelectionStartupPath As String
        Get
            Return _strFolderPath
        End Get
        Set(value As String)
            ' A missing or nonexistent folder falls back to the default. For example, assigning
            ' "x:\none" leaves the value "c:\".
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If

        End Set
    End Property

    <Description("Selected path to file"),
    Category("UserDefined Settings")>
    Public Property SelectedFilePath As String
        Get
            ' An invalid selection always reads as "", even when a rejected path is still stored
            ' internally.
            If ValidSelection = True Then
                Return _strSelectedFilePath
            Else
                Return ""
            End If
        End Get
        Set(value As String)
            _strSelectedFilePath = value
            ' Validity here comes from checkFileValidity. Without a check delegate, this requires
            ' the file to exist already, which is stricter than the dialog path, where any file in
            ' an existing folder is accepted.
            _bValidSelection = checkFileValidity()
            updateValidityIndicator()
        End Set
    End Property

    <Description("Default file extension"),
    Category("UserDefined Settings")>
    Public Property DefaultFileExtension As String
        Get
            Return _strFileExtension
        End Get
        Set(value As String)
            ' "*.txt" and ".txt" both become "txt". The value is later passed to
            ' SaveFileDialog.DefaultExt.
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
    End Property


    Private Sub changedProperties(sender As Object,
                                  e As PropertyChangedEventArgs)
        Invalidate()
    End Sub

    Private WithEvents lstFileExtensions As New List(Of FileExtension)

    <Description("Description of file format"),
      DesignerSerializationVisibility(DesignerSerializationVisibility.Content),
    Category("UserDefined Settings")>
    Public Property FileExtensionList As List(Of FileExtension)
        Get
            Return lstFileExtensions
        End Get
        Set(value As List(Of FileExtension))
            ' Only items in the list at assignment get the handler. Removing before adding keeps
            ' one subscription even if the same list is assigned again. Items later added through
            ' the getter, as the constructors do, are not subscribed.
            lstFileExtensions = value
            If Not lstFileExtensions Is Nothing Then
                For Each oFileExtension As FileExtension In lstFileExtensions
                    RemoveHandler oFileExtension.PropertyChanged, AddressOf changedProperties
                    AddHandler oFileExtension.PropertyChanged, AddressOf changedProperties
                Next
            End If
        End Set
    End Property


    Private ReadOnly Property FilterList() As String
        Get
            Dim oFilterBuilder As New FileDialogFilterBuilder
            ' An empty or missing list produces a single all-files filter instead of an empty one.
            If Not FileExtensionList Is Nothing AndAlso FileExtensionList.Count > 0 Then
                For Each oExtension As FileExtension In FileExtensionList
                    oFilterBuilder.Infos.Add(New FilterInfo(oExtension.Description, oExtension.FileExtensions))
                Next
            Else
                oFilterBuilder.addAllFileTypes("Any File Type")
            End If
            Return oFilterBuilder.toFilterString
        End Get

    End Property


    <DefaultValue(GetType(Color), "White"),
      Category("UserDefined Settings"),
        Description("Color of the button")>
    Public Property BorderColor As Color
        Get
            Return colButton
        End Get
        Set
            colButton = Value
            btnChooseFile.BackColor = colButton
            Me.Invalidate()
        End Set
    End Property


    <Description("Button Text"),
    Category("UserDefined Settings")>
    Public Property ButtonText As String
        Get
            Return _strButtonText
        End Get
        Set(value As String)
            _strButtonText = value
            btnChooseFile.Text = _strButtonText
        End Set
    End Property


    Private Sub EnhancedFileChooseDialog_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        ' Right-aligns the button with a 2-pixel margin. For example, width 300 and button width
        ' 80 put the button at X 218. With the text box at X 10, its width becomes 218 + 80 - 10 =
        ' 288, so it also ends at the button's right edge.
        btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Me.Width - tbFilePath.Location.X - (Me.Width - (btnChooseFile.Location.X + btnChooseFile.Width))

        ' The validity image is aligned to the button's right edge as well.
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)

    End Sub

    Private Sub btnChooseFile_Click(sender As Object, e As EventArgs) Handles btnChooseFile.Click
        If bLock = True Then Exit Sub
        bLock = True

        Try
            ' The flag is cleared before choosing, so a cancelled or failed choice never leaves
            ' the previous selection marked valid.
            _bValidSelection = False

            chooseFileSave()
        Finally
            bLock = False
        End Try
    End Sub


    Protected Overrides Sub OnSizeChanged(e As EventArgs)

        MyBase.OnSizeChanged(e)
    End Sub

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


        ' The text box shows SelectedFilePath, which is "" while the selection is invalid, so an
        ' invalid path is never displayed.
        setGUIFilePath(SelectedFilePath)
    End Sub
    Private Sub setGUIFilePath(strFilePath As String)
        tbFilePath.Text = shortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font)

    End Sub
    Private Sub refreshValidity()
        updateValidityIndicator()

        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub
    ''' <summary>
    ''' A check delegate takes precedence. Without one, only an existing file counts as valid.
    ''' </summary>
    Private Function checkFileValidity() As Boolean
        Dim bValid As Boolean = False

        If _dCheckValidFile IsNot Nothing Then
            bValid = _dCheckValidFile.Invoke(_strSelectedFilePath)
        Else
            bValid = My.Computer.FileSystem.FileExists(_strSelectedFilePath)
        End If


        Return bValid
    End Function

    Public Sub chooseFileSave()
        chooseFileSave("")
    End Sub

    ''' <summary>
    ''' A non-empty strInitialDirectory is used only if the folder exists, and in that case the
    ''' previous file name is not prefilled. Otherwise the remembered folder and the file name of
    ''' the last selection seed the dialog.
    ''' </summary>
    Public Sub chooseFileSave(strInitialDirectory As String)

        If _dFileSaveDialogDelegate IsNot Nothing Then
            ' If the check delegate rejects a non-empty name, that name stays stored and sets the
            ' remembered folder. However, the text box ends up empty because refreshValidity
            ' redisplays SelectedFilePath.
            _strSelectedFilePath = _dFileSaveDialogDelegate.Invoke()

            ' With a custom dialog delegate, a non-empty returned name is valid unless
            ' _dCheckValidFile rejects it.
            _bValidSelection = _strSelectedFilePath <> "" AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else


            If _frmSaveFileDialog Is Nothing Then
                _frmSaveFileDialog = New SaveFileDialog
            End If

            _frmSaveFileDialog.CheckPathExists = True
            ' Together with DefaultExt, this makes the dialog append the default extension when
            ' the user types a name without one.
            _frmSaveFileDialog.AddExtension = True

            ' Leaves the process's current directory wherever the dialog navigated instead of
            ' restoring it.
            _frmSaveFileDialog.RestoreDirectory = False


            _frmSaveFileDialog.Filter = FilterList
            _frmSaveFileDialog.DefaultExt = DefaultFileExtension

            If strInitialDirectory <> "" Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmSaveFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmSaveFileDialog.InitialDirectory = _strFolderPath
                End If

                Try
                    If _strSelectedFilePath <> "" Then
                        'DefaultFilename
                        _frmSaveFileDialog.FileName = Path.GetFileName(_strSelectedFilePath)

                    End If
                Catch ex As Exception
                End Try
            End If


            If _frmSaveFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then

                ' The chosen file's folder must exist. Otherwise the selection is cleared just as
                ' on cancel.
                If (My.Computer.FileSystem.DirectoryExists(Path.GetDirectoryName(_frmSaveFileDialog.FileName))) Then

                    _strSelectedFilePath = _frmSaveFileDialog.FileName

                    If _dCheckValidFile IsNot Nothing Then
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) Then
                            _bValidSelection = True
                        Else
                            _bValidSelection = False
                            _strSelectedFilePath = ""

                        End If
                    Else
                        _bValidSelection = True
                    End If

                Else
                    _strSelectedFilePath = ""
                    _bValidSelection = False
                End If

            Else
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If
        End If

        ' An empty path leaves the remembered folder unchanged, so a cancel keeps the last folder
        ' for the next call.
        rememberPath(_strSelectedFilePath)
        tbFilePath.Text = shortenToElipsisString(_strSelectedFilePath, tbFilePath.Width, tbFilePath.Font)

        refreshValidity()
    End Sub

    Private Sub rememberPath(strFilePath As String)
        Try
            ' For example, "C:\data\out.ext" sets the folder to "C:\data". A path that FileInfo
            ' cannot parse resets it to "", which the next dialog skips because DirectoryExists
            ' fails.
            If strFilePath <> "" Then

                Dim oFileInfo As New FileInfo(strFilePath)
                _strFolderPath = oFileInfo.DirectoryName
            End If
        Catch ex As Exception
            _strFolderPath = ""
        End Try
    End Sub

    ''' <summary>
    ''' PathEllipsis keeps the start of the path and the file name and replaces the middle with
    ''' "..." until the text fits intWidth for the given font.
    ''' </summary>
    Private Shared Function shortenToElipsisString(strString As String, intWidth As Integer, oFont As Font, Optional oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

        ' ModifyString makes MeasureText overwrite the passed string's characters with the
        ' shortened text, so a separate copy is taken to keep the caller's string untouched.
        Dim strTempString As String = String.Copy(strString)

        'clip filepath so that the length fits into the filepath textbox
        TextRenderer.MeasureText(strTempString, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strTempString

    End Function

    ''' <summary>
    ''' Receives the full selected path and returns True to accept it. A rejection makes the
    ''' selection invalid.
    ''' </summary>
    Public Delegate Function delegateCheckValidFile(strFilePath As String) As Boolean
    ''' <summary>
    ''' Returns the chosen path, or "" to signal no selection.
    ''' </summary>
    Public Delegate Function delegateFileSaveDialog() As String
End Class
End Namespace
