' Windows Forms user control that lets the user pick one file through a button, shows the chosen
' path shortened in a text box and switches an indicator image between two resource images by
' validity. A selection arrives from the button, through a standard OpenFileDialog or a supplied
' dialog delegate, or from code through SelectedFilePath or CheckAndSetSelectedFile. Each route
' stores the path, converted to a relative one when that option is on, then judges it by an
' optional check delegate or by file existence. All routes share the stored path, the validity
' flag and the remembered start folder. bUserSelected decides whether later programmatic updates
' may overwrite a choice the user made.
Imports System.ComponentModel
Imports System.IO


Namespace FileDialog
    Public Class EnhancedFileChooseDialogV : Inherits UserControl

#Region "Member Variables"
        ''' <summary>
        ''' Created on first use by chooseFileOpen when no dialog is passed in, then reconfigured
        ''' and reused on every later call.
        ''' </summary>
        Dim _frmOpenFileDialog As OpenFileDialog
        ''' <summary>
        ''' When set, chooseFileOpen calls this instead of showing the standard dialog and takes its
        ''' returned string as the chosen path.
        ''' </summary>
        Dim _dFileOpenDialogDelegate As delegateFileOpenDialog
        ''' <summary>
        ''' Optional validator. Whenever it is set it replaces the plain file-existence test in the
        ''' programmatic routes, and in the dialog routes it is applied after that test.
        ''' </summary>
        Dim _dCheckValidFile As delegateCheckValidFile
        Private _strFileExtension As String = "ext"
        Dim imgValid As Image = My.Resources.plain_green
        Dim imgNotValid As Image = My.Resources.plain_red
        ''' <summary>
        ''' The flag read by ValidSelection, the indicator and ValidSelectionEvent. Several methods
        ''' write it directly, so its value depends on which route ran last.
        ''' </summary>
        Private _bValidSelection As Boolean = False
        Private _strSelectedFilePath As String = ""
        Private _bValidPathRequired As Boolean = True
        Private _strConvertToRelativePathBaseFolder As String = ""
        Private _bConvertToRelativePath As Boolean = False
        Private _bShowRelativePathCheckbox As Boolean = False
#End Region
#Region "Constants"
        Const C_CONTROLINDENT As Integer = 7
#End Region
#Region "Events"
        Public Event ValidSelectionEvent(ByVal bValid As Boolean)
#End Region
#Region "Delegates"
        Public Delegate Function delegateFileOpenDialog() As String
        Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
#End Region
#Region "Class Variables"
        Private colButton As Color = Color.White
        Private strTitle As String = "Please choose file..."
        Private _strButtonText As String = "Choose File..."
        Private _strDefaultFolderPath As String = "c:\"
        ''' <summary>
        ''' Start folder for the dialog. rememberPath overwrites it with the folder of each stored
        ''' path, so the next dialog opens where the last file was.
        ''' </summary>
        Private _strFolderPath As String = _strDefaultFolderPath
        Private bOpenDialog As Boolean = True
        ''' <summary>
        ''' Becomes True when chooseFileOpen ends with a non-empty path and False when it ends
        ''' empty. CheckAndSetSelectedFile reads it to protect a user's choice.
        ''' </summary>
        Private bUserSelected As Boolean = False
        Private bUpdateIfUserSelected As Boolean = False
        ''' <summary>
        ''' Re-entrancy guard for the button handler, so a second click is ignored while a choice is
        ''' still being processed.
        ''' </summary>
        Private bLock As Boolean = False
#End Region
#Region "Constructor"
        Public Sub New()
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
        End Sub
        ''' <summary>
        ''' Registers one filter entry and makes its extension the dialog default, so the dialog
        ''' offers that file type instead of the any-type filter.
        ''' </summary>
        Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
            DefaultFileExtension = strFileExtension
        End Sub
        ''' <summary>
        ''' Supplies both a custom chooser and a validator. No filter entry is added, so if the
        ''' standard dialog is ever used it falls back to the any-type filter.
        ''' </summary>
        Public Sub New(ByRef dFileOpenDialogDelegate As delegateFileOpenDialog, ByRef dCheckValidFile As delegateCheckValidFile)
            MyBase.New()

            InitializeComponent()
            _dFileOpenDialogDelegate = dFileOpenDialogDelegate
            _dCheckValidFile = dCheckValidFile
        End Sub
        Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            _frmOpenFileDialog = frmOpenFileDialog
            FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
            DefaultFileExtension = strFileExtension
        End Sub
        Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
            MyBase.New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
            ' Add any initialization after the InitializeComponent() call.
            _frmOpenFileDialog = frmOpenFileDialog
            FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
            DefaultFileExtension = strFileExtension
            _dCheckValidFile = dCheckValidFile
        End Sub
#End Region
        Private bDisposed As Boolean = False
        Protected Overrides Sub Finalize()
            Dispose(False)
        End Sub
        Public Overloads Sub Dispose()
            GC.SuppressFinalize(Me)
            Dispose(True)
        End Sub
        Private Sub EnhancedFileChooseDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        End Sub
#Region "UserProperties"
        ''' <summary>
        ''' The setter also copies the text into the title label, so the field and the label stay in
        ''' step.
        ''' </summary>
        <DescriptionAttribute("Title"), CategoryAttribute("UserDefined Settings")> _
                Public Property Title() As String
            Set(ByVal value As String)
                strTitle = value
                lblTitle.Text = strTitle
            End Set
            Get
                Return strTitle
            End Get
        End Property
        <Browsable(False)> _
        Public ReadOnly Property ValidSelection() As Boolean
            Get
                Return _bValidSelection
            End Get
        End Property
        <Browsable(False)> _
        Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
            Set(ByVal value As delegateCheckValidFile)
                _dCheckValidFile = value
            End Set
        End Property
        <DescriptionAttribute("Selected folder at startup"), CategoryAttribute("UserDefined Settings")> _
        Public Property FolderSelectionStartupPath() As String
            Get
                Return _strFolderPath
            End Get
            Set(ByVal strPath As String)
                ' A folder that does not exist, including Nothing or an empty string, falls back
                ' to the fixed default rather than being stored.
                If My.Computer.FileSystem.DirectoryExists(strPath) Then
                    _strFolderPath = strPath
                Else
                    _strFolderPath = _strDefaultFolderPath
                End If
            End Set
        End Property
        <DescriptionAttribute("Update SelectedFile set via property when folder selected by user, too?"), CategoryAttribute("UserDefined Settings")> _
        Public Property UpdateSetSelectedFileIfUserSelected() As Boolean
            Get
                Return bUpdateIfUserSelected
            End Get
            Set(ByVal update As Boolean)
                bUpdateIfUserSelected = update
            End Set

        End Property

        ''' <summary>
        ''' When False, a path that fails validation is still stored, and SelectedFilePath returns
        ''' it instead of an empty string.
        ''' </summary>
        <DescriptionAttribute("ValidPath Required?"), CategoryAttribute("UserDefined Settings")>
        Public Property ValidPathRequired() As Boolean
            Get
                Return _bValidPathRequired
            End Get
            Set(ByVal bValidPathRequired As Boolean)
                _bValidPathRequired = bValidPathRequired
            End Set
        End Property

        <DescriptionAttribute("Convert to Relative Path?"), CategoryAttribute("UserDefined Settings")>
        Public Property ConvertToRelativePath() As Boolean
            Get
                Return _bConvertToRelativePath
            End Get
            Set(ByVal bConvertToRelativePath As Boolean)
                _bConvertToRelativePath = bConvertToRelativePath
                ' The inequality check stops this setter and cbRelativePath_CheckedChanged from
                ' triggering each other without end. Setting Checked raises CheckedChanged, whose
                ' handler then sees equal values and does not write back.
                If _bConvertToRelativePath <> cbRelativePath.Checked Then
                    cbRelativePath.Checked = _bConvertToRelativePath
                End If
            End Set
        End Property

        <DescriptionAttribute("Show Convert to Relative Path Checkbox"), CategoryAttribute("UserDefined Settings")>
        Public Property ShowRelativePathCheckbox() As Boolean
            Get
                Return _bShowRelativePathCheckbox
            End Get
            Set(ByVal bShow As Boolean)
                _bShowRelativePathCheckbox = bShow
                cbRelativePath.Visible = bShow
            End Set
        End Property

        <DescriptionAttribute("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set"), CategoryAttribute("UserDefined Settings")>
        Public Property ConvertToRelativePathBaseFolder() As String
            Get
                Return _strConvertToRelativePathBaseFolder
            End Get
            Set(ByVal strPath As String)
                Try
                    ' GetFullPath throws for Nothing, empty or malformed input. Any such value is
                    ' stored as an empty string, which makes the conversion methods use
                    ' Application.StartupPath instead.
                    Path.GetFullPath(strPath) ' test, set to empty if exception
                    _strConvertToRelativePathBaseFolder = strPath
                Catch ex As Exception
                    _strConvertToRelativePathBaseFolder = ""
                End Try

            End Set
        End Property
        Public WriteOnly Property CheckAndSetSelectedFile() As String
            Set(ByVal strPath As String)
                ' Simplifies to "not (user selected and updates disallowed)". With bUserSelected
                ' True and the option False, the assignment is ignored entirely.
                If (bUpdateIfUserSelected And bUserSelected) Or
                    (Not bUserSelected) Then
                    ' Only allow update via property (programmatically) if:
                    ' User did not select manually (for instance: default settings read from file)
                    ' User selected manually, but option to allow programmatic update is set


                    If IsNothing(_dCheckValidFile) = False Then
                        ' A rejected path leaves the previously stored path in place, and
                        ' rememberPath and the redraw below then act on that older path.
                        If _dCheckValidFile.Invoke(strPath) = True Then
                            ' Folder is allowed
                            _strSelectedFilePath = convertPathToRelativePath(strPath, True)
                            _bValidSelection = True
                        End If
                    ElseIf checkValidFilepath(strPath) Then
                        _strSelectedFilePath = convertPathToRelativePath(strPath, True)
                    ElseIf Not ValidPathRequired Then
                        _strSelectedFilePath = convertPathToRelativePath(strPath, True)
                    End If
                    ' checkValidFilepath and an accepting delegate update _bValidSelection. After a
                    ' rejecting delegate or the not-required branch, the flag and the raised event
                    ' keep their previous value.
                    rememberPath(_strSelectedFilePath)
                    refreshValidity()
                End If

            End Set
        End Property
        ''' <summary>
        ''' this either returns the selected file path, or the empty string if selection is invalid.
        ''' </summary>
        ''' <value>a file path</value>
        ''' <returns>empty string if invalid, selected file path otherwise</returns>
        ''' <remarks>a file path</remarks>
        <DescriptionAttribute("Selected path to file"), CategoryAttribute("UserDefined Settings")> _
        Public Property SelectedFilePath() As String
            Get
                ' The getter hides an invalid path only while ValidPathRequired is True. In that
                ' case the text box also goes blank, because updateValidityIndicator shows this
                ' getter's result.
                If ValidSelection Then
                    Return _strSelectedFilePath
                ElseIf Not ValidPathRequired Then
                    Return _strSelectedFilePath
                Else
                    Return ""
                End If

            End Get
            Set(ByVal value As String)
                ' The setter validates and redraws, but it does not raise ValidSelectionEvent.
                ' Without a delegate, a converted relative path is checked against the base
                ' folder, or the startup folder when no base folder is set.
                _strSelectedFilePath = convertPathToRelativePath(value, True)
                _bValidSelection = checkFileValidity()
                updateValidityIndicator()
            End Set
        End Property
        ''' <summary>
        ''' All callers pass True, so conversion happens only while ConvertToRelativePath is on. An
        ''' empty path, and any exception from the conversion, give back the input unchanged.
        ''' </summary>
        Private Function convertPathToRelativePath(sPath As String, bCheckCheckbox As Boolean) As String
            convertPathToRelativePath = sPath ' default
            If sPath <> "" And (Not bCheckCheckbox OrElse (bCheckCheckbox And ConvertToRelativePath)) Then
                Try
                    ' The same base-folder choice appears in resolveAgainstBaseFolder, so a path
                    ' converted here resolves back to the same absolute location.
                    If ConvertToRelativePathBaseFolder <> "" Then
                        Return produceRelativePath(ConvertToRelativePathBaseFolder, sPath)
                    Else
                        Return produceRelativePath(Application.StartupPath, sPath)
                    End If
                Catch ex As Exception
                    Return sPath
                End Try

            End If
            ' Return original path
            Return convertPathToRelativePath
        End Function

        ''' <summary>Creates a relative path from one file or folder to another.</summary>
        ''' <param name="baseLocation">The source path the output should sometimes be relative to.</param>
        ''' <param name="targetLocation">The destination path.</param>
        ''' <returns>The path of <paramref name="targetLocation"/> relative to <paramref name="baseLocation"/>.</returns>
        Public Shared Function produceRelativePath(baseLocation As String, targetLocation As String) As String
            ' The checks below show its rules: both arguments must be non-empty, and a relative
            ' argument or paths on different roots are returned as the unchanged target.
            ' Comparisons ignore case, and a base equal to the target, up to trailing backslashes,
            ' gives ".".
            If String.IsNullOrEmpty(baseLocation) Then
                Throw New ArgumentNullException("baseLocation")
            End If

            If String.IsNullOrEmpty(targetLocation) Then
                Throw New ArgumentNullException("targetLocation")
            End If

            If Not Path.IsPathRooted(baseLocation) Then
                Return targetLocation
            End If

            If Not Path.IsPathRooted(targetLocation) Then
                Return targetLocation
            End If

            If String.Compare(Path.GetPathRoot(baseLocation), Path.GetPathRoot(targetLocation), True) <> 0 Then
                Return targetLocation
            End If

            ' Example: "C:\a\" and "C:\a" compare equal after trimming, so the result is "." and
            ' not a path.
            If String.Compare(baseLocation.TrimEnd("\"c), targetLocation.TrimEnd("\"c), True) = 0 Then
                Return "."
            End If

            Dim relativePath As String = "."

            ' The target gets a trailing backslash and the base loses one, so the StartsWith test
            ' below always compares whole folder names. Without this, base "C:\ab" would match
            ' target "C:\abc\f.txt".
            If targetLocation.EndsWith("\") = False Then
                targetLocation += "\"
            End If

            If baseLocation.EndsWith("\") Then
                baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
            End If

            ' Each pass adds one ".." and moves the base up one folder until it is an ancestor of
            ' the target. Because the roots already match, the walk stops at the root at the
            ' latest.
            While (targetLocation.StartsWith(baseLocation + "\", StringComparison.OrdinalIgnoreCase) = False)
                relativePath += "\.."
                baseLocation = Path.GetDirectoryName(baseLocation)

                If baseLocation.EndsWith("\") Then
                    baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
                End If
            End While

            relativePath += targetLocation.Substring(baseLocation.Length)

            ' Removes the leading ".\" and the trailing backslash added above. Example: base
            ' "C:\a\b", target "C:\a\c\f.txt" builds ".\..\c\f.txt\" (13 chars), and Substring(2,
            ' 10) gives "..\c\f.txt". Base "C:\a" with target "C:\a\x.txt" builds ".\x.txt\" and
            ' yields "x.txt".
            Return relativePath.Substring(2, relativePath.Length - 3)
        End Function

        ''' <summary>Expands a relative path to an absolute path.</summary>
        ''' <param name="relativePath">The relative path to expand.</param>
        ''' <param name="basePath">The path used to expand <paramref name="relativePath"/>.</param>
        ''' <returns>A rooted path.</returns>
        Public Shared Function resolveRelativePath(relativePath As String, basePath As String) As String
            If String.IsNullOrEmpty(basePath) Then
                Throw New ArgumentNullException("basePath")
            End If

            If String.IsNullOrEmpty(relativePath) Then
                Throw New ArgumentNullException("relativePath")
            End If

            Dim absolutePath As String = basePath

            ' A rooted input is already absolute and is returned unchanged. For this reason
            ' resolveAgainstBaseFolder is harmless on paths that were never converted.
            If Path.IsPathRooted(relativePath) Then
                Return relativePath
            End If

            If relativePath.EndsWith("\") Then
                relativePath = relativePath.Substring(0, relativePath.Length - 1)
            End If

            If relativePath = "." Then
                Return basePath
            End If

            If relativePath.StartsWith(".\") Then
                relativePath = relativePath.Substring(2)
            End If

            ' Drops interior "." segments so that the loop below sees only names and "..".
            relativePath = relativePath.Replace("\.\", "\")

            If relativePath.EndsWith("\") = False Then
                relativePath += "\"
            End If

            ' Consumes one backslash-terminated segment per pass. ".." moves up one folder and any
            ' other segment is appended. Example: "..\c\f.txt" with base "C:\a\b" gives "C:\a",
            ' then "C:\a\c", then "C:\a\c\f.txt".
            While Not String.IsNullOrEmpty(relativePath)
                Dim slashIndex As Integer = relativePath.IndexOf("\") + 1
                Dim dirComponent As String = relativePath.Substring(0, slashIndex - 1)

                relativePath = relativePath.Remove(0, slashIndex)

                If dirComponent = ".." Then
                    absolutePath = Path.GetDirectoryName(absolutePath)
                Else
                    absolutePath = Path.Combine(absolutePath, dirComponent)
                End If
            End While

            Return absolutePath
        End Function

        <DescriptionAttribute("Default file extension"), CategoryAttribute("UserDefined Settings")> _
        Public Property DefaultFileExtension() As String
            Get
                Return _strFileExtension
            End Get
            Set(ByVal extension As String)
                ' Strips wildcard and dot characters, so "*.txt" and ".txt" are both stored as
                ' "txt", the form the dialog's DefaultExt takes.
                _strFileExtension = extension.Replace("*", "").Replace(".", "")
            End Set
        End Property
        ''' <summary>
        ''' Repaints the control whenever a hooked FileExtension reports a property change.
        ''' </summary>
        Private Sub changedProperties(sender As Object, e As PropertyChangedEventArgs)
            Me.Invalidate()
        End Sub
        Private WithEvents lstFileExtensions As New List(Of FileExtension)
        <DescriptionAttribute("Description of file format"), CategoryAttribute("UserDefined Settings"), _
        DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
            Public Property FileExtensionList() As List(Of FileExtension)
            Get
                Return lstFileExtensions
            End Get
            Set(ByVal value As List(Of FileExtension))
                ' Handlers are attached only to the items in the list at the moment of assignment.
                ' Removing before adding keeps an item that is already hooked from getting a
                ' second handler.
                lstFileExtensions = value
                If Not lstFileExtensions Is Nothing Then
                    For Each oExtension As FileExtension In lstFileExtensions
                        RemoveHandler oExtension.PropertyChanged, AddressOf changedProperties
                        AddHandler oExtension.PropertyChanged, AddressOf changedProperties
                    Next
                End If
            End Set
        End Property
        Private ReadOnly Property FilterList() As String
            Get
                Dim oFilterBuilder As New FileDialogFilterBuilder
                ' An empty or Nothing list produces a single any-file-type filter instead of an
                ' empty filter string.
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
        <DescriptionAttribute("Color of the button"), CategoryAttribute("UserDefined Settings"), _
        DefaultValueAttribute(GetType(Color), "White")> _
            Public Property BorderColor() As Color
            Set(ByVal value As Color)
                ' Besides storing the color, the setter paints the choose button with it and
                ' invalidates the control.
                colButton = value
                btnChooseFile.BackColor = colButton
                Me.Invalidate()
            End Set
            Get
                Return colButton
            End Get
        End Property
        <DescriptionAttribute("Button Text"), CategoryAttribute("UserDefined Settings")> _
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
            ' The button is right-aligned with a 2-pixel margin. The text box is stretched to end
            ' at the button's right edge, and the indicator image is right-aligned to that same
            ' edge. Example: width 300, button 80, text box at x=10 puts the button at 218 and
            ' makes the text box 288 wide.
            btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
            tbFilePath.Width = (Me.Width - tbFilePath.Location.X) - (Me.Width - (btnChooseFile.Location.X + btnChooseFile.Width))
            pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
        End Sub

        Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
            ' The Finally block releases the lock even if chooseFileOpen throws, so the button
            ' never stays disabled after an error.
            If Not bLock Then
                bLock = True
                Try
                    Me._bValidSelection = False
                    chooseFileOpen()
                Finally
                    bLock = False
                End Try
            End If
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            MyBase.OnSizeChanged(e)
        End Sub
        ''' <summary>
        ''' Resets path and flag and redraws, but raises no ValidSelectionEvent and leaves
        ''' bUserSelected and the remembered folder as they were.
        ''' </summary>
        Public Sub clearPath()
            _strSelectedFilePath = ""
            _bValidSelection = False
            updateValidityIndicator()
        End Sub

        Private Sub updateValidityIndicator()
            If ValidSelection() Then
                pbValidSelection.Image = imgValid
            Else
                pbValidSelection.Image = imgNotValid
            End If
            ' Runs after the image is chosen, so the text box shows SelectedFilePath under the
            ' flag just used for the image.
            Me.setGUIFilePath(SelectedFilePath)
        End Sub
        Private Sub refreshValidity()
            updateValidityIndicator()
            ' The indicator is updated before the event is raised, so handlers reading
            ' ValidSelection or SelectedFilePath see the new state.
            RaiseEvent ValidSelectionEvent(ValidSelection)
        End Sub
        
        Private Sub setGUIFilePath(strFilePath As String)
            ' Only the displayed text is shortened, with the middle of the path replaced by an
            ' ellipsis to fit the box width. The stored path stays complete.
            tbFilePath.Text = shortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font)
        End Sub
        Private Function checkFileValidity() As Boolean
            Dim bValid As Boolean = False
            If IsNothing(_dCheckValidFile) = False Then
                bValid = _dCheckValidFile.Invoke(_strSelectedFilePath)
            Else
                ' With relative conversion on, the stored path is first resolved against the base
                ' folder, so the existence test does not depend on the process's current
                ' directory.
                bValid = My.Computer.FileSystem.FileExists(If(ConvertToRelativePath, resolveAgainstBaseFolder(_strSelectedFilePath), _strSelectedFilePath))
            End If
            Return bValid
        End Function

        ''' <summary>
        ''' Empty input is returned as is, because resolveRelativePath throws on an empty argument.
        ''' Any other failure also returns the input unchanged.
        ''' </summary>
        Private Function resolveAgainstBaseFolder(sPath As String) As String
            If sPath = "" Then
                Return sPath
            End If
            Try
                If ConvertToRelativePathBaseFolder <> "" Then
                    Return resolveRelativePath(sPath, ConvertToRelativePathBaseFolder)
                Else
                    Return resolveRelativePath(sPath, Application.StartupPath)
                End If
            Catch ex As Exception
                Return sPath
            End Try
        End Function

        Public Sub chooseFileOpen()
            chooseFileOpen("")
        End Sub
        ''' <summary>
        ''' A non-empty strInitialDirectory takes precedence over the remembered folder but is used
        ''' only if it exists. In that case no file name is preselected.
        ''' </summary>
        Public Sub chooseFileOpen(ByVal strInitialDirectory As String)
            If IsNothing(_dFileOpenDialogDelegate) = False Then
                ' With a custom dialog delegate, validity means that the file exists and passes
                ' _dCheckValidFile, if set.
                _strSelectedFilePath = convertPathToRelativePath(_dFileOpenDialogDelegate.Invoke(), True)
                ' An empty string from the delegate stays empty after conversion and fails
                ' FileExists, so a cancelled custom dialog ends as an invalid, empty selection.
                _bValidSelection = My.Computer.FileSystem.FileExists(If(ConvertToRelativePath, resolveAgainstBaseFolder(_strSelectedFilePath), _strSelectedFilePath)) AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
            Else
                ' Standard file selection dialog:
                If IsNothing(_frmOpenFileDialog) Then
                    _frmOpenFileDialog = New OpenFileDialog
                End If
                ' Settings are reapplied on every call because the same dialog object, possibly
                ' supplied by the caller, is reused between selections.
                _frmOpenFileDialog.FileName = ""
                _frmOpenFileDialog.CheckFileExists = True
                _frmOpenFileDialog.CheckPathExists = True
                _frmOpenFileDialog.AddExtension = True
                _frmOpenFileDialog.Multiselect = False
                _frmOpenFileDialog.RestoreDirectory = False
                _frmOpenFileDialog.Filter = FilterList
                _frmOpenFileDialog.DefaultExt = DefaultFileExtension            ' Set default file extension
                If strInitialDirectory <> "" Then
                    If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                        _frmOpenFileDialog.InitialDirectory = strInitialDirectory
                    End If

                Else
                    If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                        _frmOpenFileDialog.InitialDirectory = _strFolderPath
                    End If
                    Try
                        ' When this runs from the button, _bValidSelection has just been cleared,
                        ' so the stored path is read, not SelectedFilePath.
                        If _strSelectedFilePath <> "" Then
                            _frmOpenFileDialog.FileName = Path.GetFileName(_strSelectedFilePath).ToString
                        End If
                    Catch ex As Exception
                    End Try

                End If
                If _frmOpenFileDialog.ShowDialog() = DialogResult.OK Then
                    ' A file rejected by the validator, a vanished file and a cancelled dialog all
                    ' clear the stored path. The previous selection is therefore lost rather than
                    ' kept.
                    If My.Computer.FileSystem.FileExists(_frmOpenFileDialog.FileName) Then
                        _strSelectedFilePath = convertPathToRelativePath(_frmOpenFileDialog.FileName, True)
                        If IsNothing(_dCheckValidFile) = False Then
                            If _dCheckValidFile.Invoke(_strSelectedFilePath) = True Then
                                _bValidSelection = True
                            Else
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
                    _strSelectedFilePath = ""
                    _bValidSelection = False
                End If
            End If
            ' Runs on every outcome. An empty path leaves the remembered folder unchanged, so
            ' after a cancel the next dialog still opens in the last used folder.
            rememberPath(_strSelectedFilePath)
            bUserSelected = _strSelectedFilePath <> ""
            refreshValidity()
        End Sub
        ''' <summary>
        ''' On any exception from FileInfo the remembered folder becomes empty. chooseFileOpen then
        ''' skips setting InitialDirectory, because the folder fails DirectoryExists.
        ''' </summary>
        Private Sub rememberPath(strFilePath As String)
            Try
                If strFilePath <> "" Then
                    Dim oFI As New IO.FileInfo(strFilePath)
                    _strFolderPath = oFI.DirectoryName
                End If
            Catch ex As Exception
                _strFolderPath = ""
            End Try
        End Sub

        ''' <summary>
        ''' Writes _bValidSelection as a side effect, besides returning it. A string that FileInfo
        ''' rejects counts as not valid instead of throwing.
        ''' </summary>
        Private Function checkValidFilepath(strFilePath As String) As Boolean
            Try
                Dim oFI As New IO.FileInfo(strFilePath)
                _bValidSelection = oFI.Exists
            Catch ex As Exception
                _bValidSelection = False
            End Try
            Return _bValidSelection
        End Function

        Private Shared Function shortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, _
                                                oFont As System.Drawing.Font, _
            Optional oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

            ' The copy is needed because ModifyString makes MeasureText write the shortened text
            ' into the string it is given. Without it, the caller's string would be altered.
            Dim str As String = String.Copy(strString)
            ' Shrink filename if it doesn't fit into the textbox
            System.Windows.Forms.TextRenderer.MeasureText(str, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
            Return str
        End Function
      

        Private Sub cbRelativePath_CheckedChanged(sender As Object, e As EventArgs) Handles cbRelativePath.CheckedChanged
            ' The absolute form is computed before the setting changes. resolveRelativePath
            ' returns rooted paths unchanged, so this works whether the stored path is currently
            ' relative or absolute.
            Dim strAbsolutePath As String = resolveAgainstBaseFolder(_strSelectedFilePath)
            If ConvertToRelativePath <> cbRelativePath.Checked Then
                ConvertToRelativePath = cbRelativePath.Checked
            End If
            ' Assigning the stored path, made absolute first, runs the setter. Turning the checkbox
            ' on therefore converts the path to a relative one, and turning it off keeps it
            ' absolute.
            SelectedFilePath = strAbsolutePath
        End Sub
    End Class
End Namespace
