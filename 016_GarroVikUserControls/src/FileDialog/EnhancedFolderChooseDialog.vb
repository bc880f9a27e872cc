Option Strict On
Option Explicit On
Option Infer Off

Namespace FileDialog
''' <summary>
''' Folder chooser that lists the files of one extension with check boxes. ValidSelection is True
''' while at least one listed file is checked, and each recompute is reported through
''' ValidSelectionEvent.
''' </summary>
Public Class EnhancedFolderChooseDialog

#Region "Declares"

    ''' <summary>
    ''' Created on first use when no instance is passed in, then reused for later choices.
    ''' </summary>
    Private _frmFolderBrowserDialog As Windows.Forms.FolderBrowserDialog
    ''' <summary>
    ''' When this is set, the folder dialog is never shown.
    ''' </summary>
    Private _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog
    Private _dCheckValidFile As delegateCheckValidFile

    Private _strFileExtension As String = "lpf"
    Private _strDescription As String = "Please choose folder with parameter files..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Relies on declaration order: field initializers run top to bottom, so _strDefaultFolderPath
    ''' already holds "c:\" here.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath  ''startup path for folder dialog

    Private _bValidSelection As Boolean = False
    Private _bValidPathRequired As Boolean = True

    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red

    Private Const C_CONTROLINDENT As Integer = 7

    Private colButton As Color = Color.White

    Private strTitle As String = "Please choose your folder..."

    Private _strButtonText As String = "Choose Folder..."

#End Region

#Region "Delegates"

    ''' <summary>
    ''' Receives the full path of each listed file. Returning False drops that file from the list.
    ''' </summary>
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean

    ''' <summary>
    ''' Fills arFiles, which is passed ByRef and starts empty, and returns the chosen folder.
    ''' </summary>
    Public Delegate Function delegateFolderBrowserDialog(ByRef arFiles() As System.IO.FileInfo) As String

#End Region

#Region "Events"

    Public Event ValidSelectionEvent(ByVal bValid As Boolean)

#End Region


#Region "Constructors / CTOR"

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Backwards compatible constructor
    ''' </summary>
    ''' <param name="strFileExtension">File extension of files to search</param>
    ''' <param name="strDescription">Description of the folder to chose</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal strFileExtension As String, ByVal strDescription As String)

        Call InitializeComponent()

        Me.FileExtension = strFileExtension
        Me.Description = strDescription

    End Sub


    ''' <summary>
    ''' Default Folder selection constructor using function definition (With delegate). Used when not using as Form window, 
    ''' but to encapsulate function inside a DLL where no Forms have been inherted (a system DLL for instance).
    ''' To ensure FileBrowser implementation is independant of implementing DLL.
    ''' </summary>
    ''' <param name="dFileFolderBrowsergDelegate">
    ''' Delegate receiving an empty file array
    ''' and returning the selected folder name.
    ''' </param>
    ''' <remarks></remarks>
    Public Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog, _
                   ByRef dCheckValidFile As delegateCheckValidFile)

        InitializeComponent()

        'set delegate for folderbrowser
        _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
        _dCheckValidFile = dCheckValidFile

    End Sub

    ''' <summary>
    ''' Default Folder selection constructor instanciating the FolderBrowserWindow from outside
    ''' </summary>
    ''' <param name="frmFolderBrowserDialog">Instance of FolderBrowserDialog form to be used</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, ByVal strDescription As String)

        'This call is required by the Windows Form Designer.
        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog

        Me.FileExtension = strFileExtension
        Me.Description = strDescription

    End Sub

    ''' <summary>
    ''' Default Folder selection constructor instanciating the FolderBrowserWindow from outside
    ''' </summary>
    ''' <param name="frmFolderBrowserDialog">Instance of FolderBrowserDialog form to be used</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, _
                   ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String)

        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog

        Me.FileExtension = strFileExtension
        Me.Description = strDescription
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath

    End Sub

    ''' <summary>
    ''' Default Folder selection constructor instanciating the FolderBrowserWindow from outside
    ''' </summary>
    ''' <param name="frmFolderBrowserDialog">Instance of FolderBrowserDialog form to be used</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, _
                   ByVal strDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)

        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog

        Me.FileExtension = strFileExtension
        Me.Description = strDescription

        'validcheck
        _dCheckValidFile = dCheckValidFile

    End Sub

    ''' <summary>
    ''' Default Folder selection constructor instanciating the FolderBrowserWindow from outside
    ''' </summary>
    ''' <param name="frmFolderBrowserDialog">Instance of FolderBrowserDialog form to be used</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, _
                   ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String, _
                   ByRef dCheckValidFile As delegateCheckValidFile)

        Call InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog

        Me.FileExtension = strFileExtension
        Me.Description = strDescription
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath

        'validcheck
        _dCheckValidFile = dCheckValidFile

    End Sub

#End Region

#Region "Dispose"

    ''' <summary>
    ''' Set in the Finally of Dispose(Boolean) even when disposing a child throws, so the child loop
    ''' runs at most once.
    ''' </summary>
    Private bDisposed As Boolean = False

    Protected Overrides Sub Finalize()
        ' Do not re-create Dispose clean-up code here.
        ' Calling Dispose(False) is optimal in terms of
        ' readability and maintainability.
        Dispose(False)
        MyBase.Finalize()
    End Sub

    Overloads Sub Dispose()
        ' Suppressed first, so the finalizer does not run for an instance disposed here even if
        ' Dispose(True) throws.
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

#End Region

    Private Sub EnhancedFolderChooseDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Title")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set
    End Property

    ''' <summary>
    ''' Checks if at least one file has been selected
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get

            Return _bValidSelection

        End Get
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal value As delegateCheckValidFile)

            ' A new check applies from the next chooseFolder. Files already listed are not checked
            ' again.
            _dCheckValidFile = value

        End Set
    End Property


    ''' <summary>
    ''' Returns all selected files
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected files in base folder")> _
    Public ReadOnly Property SelectedFiles() As List(Of System.IO.FileInfo)
        Get

            Dim arFileInfo As New List(Of System.IO.FileInfo)

            ' Returns an empty list, never Nothing, when nothing is checked. Indeterminate items
            ' are not counted.
            If Me.ValidSelection Then
                'only if valid selection

                For i As Integer = 0 To clbFiles.Items.Count - 1

                    If Me.clbFiles.GetItemCheckState(i) = CheckState.Checked Then
                        'item is checked

                        arFileInfo.Add(DirectCast(clbFiles.Items(i), System.IO.FileInfo))

                    End If

                Next
            End If

            Return arFileInfo

        End Get
    End Property

    ''' <summary>
    ''' Flags if a valid path is required
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("ValidPath Required?")> _
    Public Property ValidPathRequired() As Boolean
        Get
            Return _bValidPathRequired
        End Get
        Set(ByVal value As Boolean)
            _bValidPathRequired = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the selected base folder
    ''' </summary>
    ''' <value></value>
    ''' <returns>Selected Folder (or string.empty if no valid folder selected and ValidPath is required)</returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected base folder")> _
    Public ReadOnly Property SelectedBaseFolder() As String
        Get

            ' When a valid path is required, the folder is reported only while at least one file
            ' is checked; otherwise "" is returned.
            If _bValidPathRequired Then

                If Me.ValidSelection Then

                    Return _strFolderPath

                Else

                    Return ""

                End If

            Else
                'no valid path required

                Return _strFolderPath

            End If

        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the file extension (specific without "*" or ".") when 
    ''' prompting for the filename. Returns the specified file extension.
    ''' will return the file extension without * . for different extension, separate with a |
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Filter files with by extension")> _
    Public Property FileExtension() As String
        Get

            Return _strFileExtension

        End Get
        Set(ByVal value As String)

            ' Strips every "*" and "." anywhere in the value: "*.lpf" becomes "lpf", "*.*" becomes
            ' "" (later searched as "*"), and "tar.gz" becomes "targz". A Nothing value throws
            ' here, including when it comes from the constructors.
            _strFileExtension = value.Replace("*", "").Replace(".", "")

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the description shown in the folder dialog.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Description for dialog")> _
    Public Property Description() As String
        Get

            Return _strDescription

        End Get
        Set(ByVal value As String)

            _strDescription = value

        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the specified initial folder when 
    ''' prompting for a new folder.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected folder at startup")> _
    Public Property FolderSelectionStartupPath() As String
        Get

            Return _strFolderPath

        End Get
        Set(ByVal value As String)

            ' A path that does not exist falls back to "c:\". The same field holds the selected
            ' folder, so this setter also changes what SelectedBaseFolder returns.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                'path exists

                _strFolderPath = value

            Else

                _strFolderPath = _strDefaultFolderPath

            End If

        End Set
    End Property

    ''' <summary>
    ''' Defines the color of the button
    ''' </summary>
    ''' <value>The color for the button</value>
    ''' <returns>The active color for the button</returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Color of the button"), _
    System.ComponentModel.DefaultValue(GetType(Color), "White")> _
    Public Property _BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(ByVal value As Color)
            colButton = value
            btnChooseFolder.BackColor = colButton
            Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Sets / gets the text for the button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Button Text")> _
    Public Property ButtonText() As String
        Get

            Return _strButtonText

        End Get
        Set(ByVal value As String)

            _strButtonText = value
            btnChooseFolder.Text = _strButtonText

        End Set
    End Property


#Region "Window Management / Handling"

    ''' <summary>
    ''' Windows layout event handler, arranges the controls
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout

        'base
        clbFiles.Width = Me.Width
        ' The list fills the height below its top. At the default height of 312 and a top of 54 it
        ' is 258 high.
        clbFiles.Height = Me.Height - clbFiles.Location.Y

        'button, path and image
        btnChooseFolder.Location = New Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
        ' At the default size this gives 368 - 100 - 7 = 261.
        tbFilePath.Width = Me.Width - btnChooseFolder.Width - C_CONTROLINDENT
        ' Right-aligns the icon with the button. At width 368 the button sits at 266, so the
        ' 16-pixel icon sits at 266 + 100 - 16 = 350.
        pbValidSelection.Location = New Point(btnChooseFolder.Location.X + btnChooseFolder.Width - pbValidSelection.Width, pbValidSelection.Location.Y)

    End Sub

#End Region

#Region "Command Clicks"

    ''' <summary>
    ''' Prompts the user to chose a Folder
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFolder.Click

        ' Cleared first so that, when a valid path is required, SelectedBaseFolder returns ""
        ' while the dialog is open. chooseFolder recomputes the flag at the end.
        _bValidSelection = False

        Call chooseFolder()

    End Sub

#End Region

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)

    End Sub

    Private Sub clbFiles_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbFiles.ItemCheck

        _bValidSelection = False

        For i As Integer = 0 To clbFiles.Items.Count - 1

            ' ItemCheck fires before the item's state changes, so the toggled item is judged by
            ' e.NewValue (1 is CheckState.Checked) and every other item by its current state.
            ' GetItemCheckState for e.Index would still give the old value here.
            If e.Index = i And e.NewValue = 1 Then
                'item is checked

                _bValidSelection = True

                Exit For

            ElseIf Not (e.Index = i) And Me.clbFiles.GetItemCheckState(i) = CheckState.Checked Then
                'validselection

                _bValidSelection = True

                Exit For

            End If

        Next

        'images
        Call setValidImages()

    End Sub

#Region "Sub routines validity check"

    ''' <summary>
    ''' Checks for ValidSelection by searching for at least one checked item.
    ''' Sets the images accordingly.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub refreshValidity()

        _bValidSelection = False

        For i As Integer = 0 To clbFiles.Items.Count - 1

            If clbFiles.GetItemCheckState(i) = CheckState.Checked Then
                'validselection

                _bValidSelection = True

                Exit For

            End If

        Next

        'set images
        Call setValidImages()

        ttNameToolTip.RemoveAll()

        ' An empty string means there is no folder to report, so no tooltip is set then.
        If Not Me.SelectedBaseFolder = "" Then

            ttNameToolTip.SetToolTip(Me.tbFilePath, Me.SelectedBaseFolder)

        End If

    End Sub

    ''' <summary>
    ''' sets the valid image and the shown path
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub setValidImages()

        If Me.ValidSelection Then

            pbValidSelection.Image = imgValid

        Else

            pbValidSelection.Image = imgNotValid

        End If

        ' Shows the same value as SelectedBaseFolder, so the box is blank while the selection is
        ' invalid and a valid path is required. The helper measures with PathEllipsis and
        ' ModifyString, which rewrites the string it measures, so it works on a copy. A long path
        ' is shortened in the middle to fit the box width.
        tbFilePath.Text = EnhancedFolderChooseDialog.shortenToElipsisString(Me.SelectedBaseFolder, tbFilePath.Width, tbFilePath.Font)

        'event
        RaiseEvent ValidSelectionEvent(ValidSelection)

    End Sub

#End Region

#Region "Window / Treeview handling"

    ''' <summary>
    ''' Open filedialog and prompts user to select file.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub chooseFolder()

        ' Starts empty so a cancelled dialog or a missing folder clears the list. A delegate must
        ' leave the array non-Nothing, because the filter loop and AddRange below need one.
        Dim arFiles() As System.IO.FileInfo = {}

        'new 13.01.2006 (checks if delegate has been defined to selectvalue, for 
        'the function is specified, use if to search folder)
        Dim _strFolderPath As String = ""

        ' A folder browser delegate takes precedence over any dialog instance. The delegate fills
        ' arFiles itself, and no extension search is done.
        If Not _dFolderBrowserDialogDelegate Is Nothing Then
            'delegate has beend defined, use function to set value

            _strFolderPath = _dFolderBrowserDialogDelegate(arFiles)
            If _strFolderPath <> "" Then Me._strFolderPath = _strFolderPath

        Else
            'no function defined, set value directly

            If _frmFolderBrowserDialog Is Nothing Then
                'folderbrowserdialog has not been instanciated from outside (like another DLL)

                _frmFolderBrowserDialog = New Windows.Forms.FolderBrowserDialog

            End If

            _frmFolderBrowserDialog.Description = Me.Description
            ' Set on every call, so these replace whatever the caller set on a supplied dialog.
            _frmFolderBrowserDialog.ShowNewFolderButton = False
            _frmFolderBrowserDialog.RootFolder = Environment.SpecialFolder.Desktop
            ' Me. is required because chooseFolder declares a local with the same name as the
            ' field. Without it the dialog would start at the empty local instead of the current
            ' folder.
            _frmFolderBrowserDialog.SelectedPath = Me._strFolderPath

            If _frmFolderBrowserDialog.ShowDialog() = DialogResult.OK Then
                'return value is OK

                _strFolderPath = _frmFolderBrowserDialog.SelectedPath

                'init dir info
                Dim DirInfo As New System.IO.DirectoryInfo(_strFolderPath)

                If DirInfo.Exists Then
                    'folder exists

                    If _strFileExtension = "" Then
                        ' This changes the stored extension, so FileExtension returns "*"
                        ' afterwards and every later search uses "*.*".
                        _strFileExtension = "*"
                    End If

                    ' The pattern is "*." plus the extension, so "lpf" gives "*.lpf". With a
                    ' three-letter extension GetFiles also matches longer extensions that start
                    ' with it, so "a.lpfx" is returned too.
                    arFiles = DirInfo.GetFiles("*." & _strFileExtension)

                End If

            End If

            Me._strFolderPath = _frmFolderBrowserDialog.SelectedPath

        End If

        'check if valid files
        If Not _dCheckValidFile Is Nothing Then

            Dim lstArFiles As New List(Of System.IO.FileInfo)
            Dim intFileCount As Integer = 0

            For Each FileInfo As System.IO.FileInfo In arFiles

                ' intFileCount advances on every pass, valid or not, so arFiles(intFileCount) is
                ' the same FileInfo the loop is on. Counting only valid files would add the wrong
                ' entries.
                If _dCheckValidFile(FileInfo.FullName) Then
                    'valid

                    lstArFiles.Add(arFiles(intFileCount))

                End If

                intFileCount = intFileCount + 1

            Next

            ' If the check rejects every file, the list ends up empty and the selection invalid.
            arFiles = lstArFiles.ToArray

        End If

        clbFiles.Items.Clear()
        clbFiles.Items.AddRange(arFiles)
        ' One click toggles a box instead of first selecting the item.
        clbFiles.CheckOnClick = True

        For i As Integer = 0 To clbFiles.Items.Count - 1

            ' Each SetItemCheckState fires ItemCheck, which raises ValidSelectionEvent. A folder
            ' with 5 files raises it 5 times here and once more in refreshValidity.
            clbFiles.SetItemCheckState(i, CheckState.Checked)

        Next

        'check if selection is valid
        Call refreshValidity()

    End Sub

#End Region

#Region "utils"

    'hilfsroutine zum text kürzen und optionale Ellipsis (...), fals der text zu lang ist
    Private Shared Function shortenToElipsisString(ByVal strString As String, _
                                                   ByVal intWidth As Integer, _
                                                   ByVal oFont As Font, _
                                                   Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

        'return
        shortenToElipsisString = String.Copy(strString)

        'format
        TextRenderer.MeasureText(shortenToElipsisString, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

    End Function

#End Region

End Class
End Namespace
