Option Strict On
Imports GarroVik.Tools.Utilities
Namespace FileDialog
''' <summary>
''' Usercontrol allowing to chose a file via a file opening dialog. The currently chosen file is displayed in a textbox and optionally checked for vaidity
''' </summary>
''' <remarks></remarks>
Public Class EnhancedFileChooseDialog
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Dialog used to choose file
    ''' </summary>
    ''' <remarks></remarks>
    Private _frmOpenFileDialog As OpenFileDialog

    ''' <summary>
    ''' Delegate providing the chosen file path instead of the file dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private _dFileOpenDialogDelegate As Func(Of String)

    ''' <summary>
    ''' Delegate poiting to function checking for a valid selection of file
    ''' </summary>
    ''' <remarks></remarks>
    Private _dCheckValidFile As Predicate(Of String)

    ''' <summary>
    ''' File extension of file to be selected. Is for example used to automatically attach the right extension 
    ''' </summary>
    ''' <remarks></remarks>
    Private _strFileExtension As String = "ext"

    ''' <summary>
    ''' Image displayed when a valid selection of file has been made
    ''' </summary>
    ''' <remarks></remarks>
    Dim imgValid As Image = My.Resources.plain_green

    ''' <summary>
    ''' Image displayed when an invalid selection of file has been made
    ''' </summary>
    ''' <remarks></remarks>
    Dim imgNotValid As Image = My.Resources.plain_red
    ''' <summary>
    ''' The main Component: which File or Folder do we talk about
    ''' </summary>
    ''' <remarks></remarks>
    Private oFileSelection As New FilePathHandler


    ''' <summary>
    ''' False matches the designer, where the checkbox starts hidden.
    ''' </summary>
    Private _bConvertToRelativePath As Boolean = False
    Private _bShowRelativePathCheckbox As Boolean = False

#Region "Events/Delegates"
    ''' <summary>
    ''' Raised only through refreshValidity, that is after chooseFileOpen and
    ''' CheckAndSetSelectedFile. SelectedFilePath, ShowAsRelativePath and clearPath update the
    ''' indicator without raising it.
    ''' </summary>
    Event ValidSelectionEvent(ByVal bValid As Boolean)
#End Region
    Private Const C_CONTROLINDENT = 7

#Region "member variables"
    ''' <summary>
    ''' Current Color of Button
    ''' </summary>
    ''' <remarks></remarks>
    Private colButton As Color = Color.White

    ''' <summary>
    ''' Title of User Control describing what to select in a meaningful and concise fashion
    ''' </summary>
    ''' <remarks></remarks>
    Private strTitle As String = "Please choose file..."

    ''' <summary>
    ''' Text on Button
    ''' </summary>
    ''' <remarks></remarks>
    Private _strButtonText As String = "Choose File..."

    ''' <summary>
    ''' Default folder to start with when choosing a new file from dialog
    ''' </summary>
    ''' <remarks></remarks>
    Private _strDefaultFolderPath As String = "c:\"


    ''' <summary>
    ''' Last selected folder path
    ''' </summary>
    ''' <remarks></remarks>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' indicated that a user selection is being made and restricts the user to avoid unwanted event responses
    ''' </summary>
    ''' <remarks></remarks>
    Private bOpenDialog As Boolean = True
    ''' <summary>
    ''' Indicates, that the file was explicitly selected by the user
    ''' </summary>
    ''' <remarks></remarks>
    Private bUserSelected As Boolean = False

    ''' <summary>
    ''' Regulates access to dialog chosing file 
    ''' </summary>
    ''' <remarks></remarks>
    Private bLock As Boolean = False
    ''' <summary>
    ''' Ensures that ressources are released appropriately.
    ''' </summary>
    ''' <remarks></remarks>
    Private bDisposed As Boolean = False

#End Region

#Region "constructors"
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension

    End Sub


    Public Sub New(ByRef dFileOpenDialogDelegate As Func(Of String), ByRef dCheckValidFile As Predicate(Of String))

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _dFileOpenDialogDelegate = dFileOpenDialogDelegate
        _dCheckValidFile = dCheckValidFile

    End Sub

    Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'set dialog
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension

    End Sub

    Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As Predicate(Of String))

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'set dialog
        _frmOpenFileDialog = frmOpenFileDialog
        'set file extension for automatically chosing the right file ending by default
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension

        _dCheckValidFile = dCheckValidFile

    End Sub

#End Region

#Region "interface"
    ''' <summary>
    ''' Release resources or explicitly trigger release 
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub Finalize()
        ' Dispose(False) disposes neither the child controls nor the components container. Those
        ' are released only through Dispose(True).
        Dispose(False)
    End Sub
    ''' <summary>
    ''' Dispose: release resources
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose()

        ' Finalize is suppressed before disposing, so it never runs Dispose(False) on an already
        ' disposed control.
        GC.SuppressFinalize(Me)
        Dispose(True)

    End Sub

    Private Sub EnhancedFileChooseDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub

#Region "properties"
    ''' <summary>
    ''' Title
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Title"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal strToolTip As String)
            strTitle = strToolTip
            lblTitle.Text = strTitle

        End Set
    End Property

    ''' <summary>
    ''' File valid and selected?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            ' Evaluated anew on every read, so each access runs the validity check again.
            Return oFileSelection.CheckValidity(_dCheckValidFile)
        End Get
    End Property

    ''' <summary>
    ''' Sets the delegate for checking if the selected file is valid
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As Predicate(Of String)
        Set(ByVal value As Predicate(Of String))
            _dCheckValidFile = value
        End Set
    End Property


    ''' <summary>
    ''' Selected folder at startup
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Selected folder at startup"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal strFolderSelectionStartupPath As String)
            ' A missing or non-existing folder falls back to the default. rememberPath overwrites
            ' this value after later selections, so the getter returns the last used folder, not
            ' the startup one.
            If My.Computer.FileSystem.DirectoryExists(strFolderSelectionStartupPath) Then
                _strFolderPath = strFolderSelectionStartupPath
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property

    Private _UpdateCheckAndSetSelectedFileIfUserSelected As Boolean
    <System.ComponentModel.Description("Update check and select SelectedFile if set via property when folder selected by user, too?"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property UpdateCheckAndSetSelectedFileIfUserSelected() As Boolean
        Get
            Return _UpdateCheckAndSetSelectedFileIfUserSelected
        End Get
        Set(ByVal value As Boolean)
            _UpdateCheckAndSetSelectedFileIfUserSelected = value
        End Set
    End Property

    Private _ValidPathRequired As Boolean
    <System.ComponentModel.Description("ValidPath Required?"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property ValidPathRequired() As Boolean
        Get
            Return _ValidPathRequired
        End Get
        Set(ByVal value As Boolean)
            _ValidPathRequired = value
        End Set
    End Property

    ''' <summary>
    ''' Sets whether the path is shown relative to the base folder
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Show as Relative Path?"), _
 System.ComponentModel.Category("UserDefined Settings")> _
    Public Property ShowAsRelativePath() As Boolean
        Get
            Return _bConvertToRelativePath
        End Get
        Set(ByVal value As Boolean)
            _bConvertToRelativePath = value
            ' Setting Checked raises CheckedChanged, which calls back into this setter, so the
            ' comparison stops the two from calling each other endlessly.
            If _bConvertToRelativePath <> cbRelativePath.Checked Then
                cbRelativePath.Checked = _bConvertToRelativePath
            End If
            updateValidityIndicator()
        End Set
    End Property

    ''' <summary>
    ''' Sets whether checkbox is displayed or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Show Convert to Relative Path Checkbox"), _
 System.ComponentModel.Category("UserDefined Settings")> _
    Public Property ShowRelativePathCheckbox() As Boolean
        Get
            Return _bShowRelativePathCheckbox
        End Get
        Set(ByVal value As Boolean)
            _bShowRelativePathCheckbox = value
            cbRelativePath.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Base folder the selected path is converted relative to if the corresponding checkbox is set
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property ConvertToRelativePathBaseFolder() As String
        Get
            Return oFileSelection.ReleativeBaseDirectory
        End Get
        Set(ByVal value As String)
            Try
                ' An empty value is stored as is and clears the base folder. Any other value is
                ' resolved against the process's current directory, e.g. "data" becomes "<current
                ' dir>\data".
                If value <> String.Empty Then
                    value = System.IO.Path.GetFullPath(value)
                End If

                ' If GetFullPath throws, neither this line nor the indicator update runs.
                oFileSelection.ReleativeBaseDirectory = value
                updateValidityIndicator()
            Catch ex As Exception
                'on exceptions, just do nothing as base folder stays whatever it was 
            End Try
        End Set
    End Property
    Public WriteOnly Property CheckAndSetSelectedFile() As String
        Set(ByVal value As String)
            ' Property assignments only apply while the user has not picked a file through the
            ' dialog, unless UpdateCheckAndSetSelectedFileIfUserSelected allows them to override
            ' that choice.
            If (UpdateCheckAndSetSelectedFileIfUserSelected And bUserSelected) Or (Not bUserSelected) Then
                Dim monitorSelectionFileClone As New FilePathHandler(oFileSelection)
                ' When the value is rejected the previous path stays, and it is that path which is
                ' then remembered and reported.
                If Not ValidPathRequired Then
                    'if no valid path is required, the path can just be set
                    oFileSelection.Path = value
                Else
                    ' Without a validity delegate, only a path to an existing file is accepted.
                    If _dCheckValidFile Is Nothing Then
                        If System.IO.File.Exists(value) Then
                            oFileSelection.Path = value
                        End If
                    Else
                        monitorSelectionFileClone.Path = value
                        If monitorSelectionFileClone.CheckValidity(_dCheckValidFile) Then
                            oFileSelection.Path = value
                        End If
                    End If
                End If
                ' The event is raised here even when the stored path did not change.
                rememberPath(oFileSelection.Path)
                refreshValidity()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Selected File Path
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Selected path to file"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property SelectedFilePath() As String
        Get
            Return oFileSelection.Path
        End Get
        Set(ByVal value As String)
            ' The base directory is carried over into the new handler, unlike clearPath, which
            ' drops it. This setter never raises ValidSelectionEvent.
            oFileSelection = New FilePathHandler(oFileSelection.ReleativeBaseDirectory, value)
            updateValidityIndicator()
            ' Only a valid path moves the next dialog's start folder.
            If oFileSelection.CheckValidity(_dCheckValidFile) Then
                rememberPath(value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Default file extension of file chosen. Automatically appended to filename
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Default file extension"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property DefaultFileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal value As String)
            ' Wildcard and dot are stripped, so "*.txt" is stored as "txt". A value of Nothing
            ' throws NullReferenceException.
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
    End Property

    'Sub when FileExtensionlist has changed - forces handler to redraw GUI
    Private Sub changedProperties(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Me.Invalidate()
    End Sub

    Private WithEvents lstFileExtensions As New List(Of FileExtension)

    ''' <summary>
    ''' List of file Extensions and descriptions to be chosen from
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Description of file format"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property FileExtensionList() As List(Of FileExtension)
        Get
            Return lstFileExtensions
        End Get
        Set(ByVal value As List(Of FileExtension))
            lstFileExtensions = value

            Try
                If Not lstFileExtensions Is Nothing Then

                    For Each pair In lstFileExtensions
                        ' Removing before adding keeps each item subscribed once when the list is
                        ' assigned again. Items added later through Add, as the constructors do,
                        ' are not subscribed.
                        RemoveHandler pair.PropertyChanged, AddressOf changedProperties
                        AddHandler pair.PropertyChanged, AddressOf changedProperties
                    Next

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Filter String of selectabel file types created from FileExtensionList
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property FilterList() As String
        Get
            Dim filterBuilder As New FileDialogFilterBuilder()
            ' If the list is Nothing, the comparison yields Nothing, which If treats as False, so
            ' all file types are offered.
            If FileExtensionList?.Count > 0 Then

                For Each pair In FileExtensionList
                    filterBuilder.Infos.Add(New FilterInfo(pair.Description, pair.FileExtensions))
                Next
            Else
                filterBuilder.addAllFileTypes("Any File Type")
            End If
            Return filterBuilder.toFilterString

        End Get
    End Property
    ''' <summary>
    ''' Color of Button and UserControl Border
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White"), _
     System.ComponentModel.Description("Color of the button"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(ByVal color As Color)
            colButton = color
            btnChooseFile.BackColor = colButton
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Text displayed on Button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Button Text"), _
     System.ComponentModel.Category("UserDefined Settings")> _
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
#End Region

    ''' <summary>
    ''' Triggers layouting on any change of the Window
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' The button keeps 2 px to the right edge. With Width 371 and a 100 px button, the button
        ' sits at X=269.
        btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        ' The textbox ends 5 px before the button: 371-100-7 = 264.
        tbFilePath.Width = Me.Width - btnChooseFile.Width - 7
        ' The indicator's right edge lines up with the button's: 269+100-16 = 353.
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        ' Stops a second click from starting another selection while one runs. Finally releases
        ' the lock even if chooseFileOpen throws.
        If Not bLock Then
            bLock = True
            Try
                chooseFileOpen()
            Finally
                bLock = False
            End Try

        End If
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

    Private Sub cbRelativePath_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbRelativePath.CheckedChanged
        ' Same guard as in ShowAsRelativePath, from the checkbox side.
        If ShowAsRelativePath <> cbRelativePath.Checked Then
            ShowAsRelativePath = cbRelativePath.Checked
        End If

        ' Rewrites the stored path into relative or absolute form by passing it back through
        ' SelectedFilePath.
        If cbRelativePath.Checked Then
            SelectedFilePath = oFileSelection.RelativePath
        Else
            SelectedFilePath = oFileSelection.AbsolutePath
        End If

    End Sub
    ''' <summary>
    ''' Removes all Path Information from Object: Works like newly restarted
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub clearPath()
        ' Also drops the relative base directory. bUserSelected and the remembered folder are left
        ' unchanged.
        oFileSelection = New FilePathHandler
        updateValidityIndicator()
    End Sub
    ''' <summary>
    ''' Updates the Validity Indicator
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function updateValidityIndicator() As Boolean
        Dim bValid As Boolean = Me.ValidSelection
        If bValid Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        setGUIFilePath(Me.SelectedFilePath)
        ' Old tooltips are removed first, so an empty path leaves no tooltip behind.
        ttNameToolTip.RemoveAll()
        If SelectedFilePath <> "" Then
            ttNameToolTip.SetToolTip(tbFilePath, SelectedFilePath)
        End If

        Return bValid
    End Function

    Private Sub refreshValidity()
        Dim bValid As Boolean = updateValidityIndicator()
        ' Raised on every call, not only when validity changes.
        RaiseEvent ValidSelectionEvent(bValid)
    End Sub
    ''' <summary>
    ''' set file path to show in GUI
    ''' </summary>
    ''' <param name="strFilePath">file path to be shown in textbox</param>
    ''' <remarks></remarks>
    Private Sub setGUIFilePath(ByVal strFilePath As String)

        ' Allows about one character per 6 px of textbox width, e.g. 264 \ 6 = 44 characters.
        tbFilePath.Text = PathHandler.shortenToElipsisString(strFilePath, tbFilePath.Width \ 6, 0.35, "..")
    End Sub

    Public Sub chooseFileOpen()
        chooseFileOpen("")
    End Sub

    Public Sub chooseFileOpen(ByVal strInitialDirectory As String)

        ' A delegate replaces the dialog entirely. Whatever string it returns is stored as an
        ' absolute path, without any existence check.
        If Not _dFileOpenDialogDelegate Is Nothing Then
            oFileSelection.PathType = PathHandler.EPathType.ABSOLUTE
            oFileSelection.Path = _dFileOpenDialogDelegate()
        Else
            If _frmOpenFileDialog Is Nothing Then
                _frmOpenFileDialog = New OpenFileDialog
            End If
            ' Cleared so that the designer default "OpenFileDialog1" or an earlier name is not
            ' offered.
            _frmOpenFileDialog.FileName = ""


            _frmOpenFileDialog.CheckFileExists = True
            _frmOpenFileDialog.CheckPathExists = True
            _frmOpenFileDialog.AddExtension = True
            _frmOpenFileDialog.Multiselect = False
            ' With False, the dialog may leave the process's current directory changed, which then
            ' affects how ConvertToRelativePathBaseFolder resolves relative values.
            _frmOpenFileDialog.RestoreDirectory = False



            _frmOpenFileDialog.Filter = Me.FilterList
            _frmOpenFileDialog.DefaultExt = Me.DefaultFileExtension

            'Set Default Directory for File Dialog
            If strInitialDirectory <> "" AndAlso My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                _frmOpenFileDialog.InitialDirectory = strInitialDirectory
            ElseIf My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                _frmOpenFileDialog.InitialDirectory = _strFolderPath

                'suggest filename to user if possible
                Try
                    If SelectedFilePath <> "" Then
                        ' GetFileName throws on invalid path characters. The dialog then opens
                        ' with no suggested name.
                        _frmOpenFileDialog.FileName = IO.Path.GetFileName(SelectedFilePath).ToString
                    End If
                Catch ex As Exception

                End Try

            End If

            If _frmOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' Cancelling the dialog, or ending on a missing file, clears any previous
                ' selection instead of keeping it.
                If My.Computer.FileSystem.FileExists(_frmOpenFileDialog.FileName) Then
                    oFileSelection.PathType = PathHandler.EPathType.ABSOLUTE
                    oFileSelection.Path = _frmOpenFileDialog.FileName
                Else
                    oFileSelection = New FilePathHandler("")
                End If
            Else
                oFileSelection = New FilePathHandler("")
            End If
        End If
        rememberPath(oFileSelection.Path)
        ' After a cancel this becomes False again, so CheckAndSetSelectedFile can set the path
        ' again.
        bUserSelected = (oFileSelection.Path <> "") 'remember, that user selection has taken place based on non empty string chosen

        refreshValidity()
    End Sub

    ''' <summary>
    ''' An empty path leaves the remembered folder unchanged. A path FileInfo cannot parse sets it
    ''' to "", which fails DirectoryExists, so the next dialog opens without an initial directory
    ''' from it.
    ''' </summary>
    Private Sub rememberPath(ByVal strFilePath As String)
        Try
            If strFilePath <> "" Then
                Dim fi As New IO.FileInfo(strFilePath)
                _strFolderPath = fi.DirectoryName
            End If
        Catch ex As Exception
            _strFolderPath = ""
        End Try
    End Sub

End Class
End Namespace
