' Provides a WinForms control that lets the user pick a file with a button, shows the chosen path
' in a text box shortened with a path ellipsis, and marks it with a green or red image for valid
' or invalid. A selection comes from a custom open delegate, an OpenFileDialog, or code through
' SelectedFilePath and CheckAndSetSelectedFile. Each route may convert the path to one relative to
' a base folder, decides validity by file existence or a caller-supplied check, and stores the
' result in _strSelectedFilePath and _bValidSelection. The last folder is kept for the next
' dialog. refreshValidity then updates the display and raises ValidSelectionEvent.
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports system.drawing
Imports system.io

Namespace FileDialog
Public Class EnhancedFileChooseDialog

    ''' <summary>
    ''' Custom picker returning a path; when set, chooseFileOpen calls it instead of showing an
    ''' OpenFileDialog.
    ''' </summary>
    Public Delegate Function delegateFileOpenDialog() As String
    ''' <summary>
    ''' Either passed to a constructor or created on the first chooseFileOpen, then reused, so each
    ''' call reconfigures it.
    ''' </summary>
    Private _frmOpenFileDialog As OpenFileDialog
    Private _dFileOpenDialogDelegate As delegateFileOpenDialog

    ''' <summary>
    ''' Caller-supplied validity test; when set it replaces the file-existence check and receives
    ''' the stored path, which may already be relative.
    ''' </summary>
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
    Private _dCheckValidFile As delegateCheckValidFile

    ''' <summary>
    ''' Kept without "*" or "." by the DefaultFileExtension setter and handed to the dialog's
    ''' DefaultExt.
    ''' </summary>
    Private _strFileExtension As String = "ext"
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red
    ''' <summary>
    ''' Read by the SelectedFilePath getter, so an invalid selection can hide the stored path.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    ''' <summary>
    ''' Holds the relative form when ConvertToRelativePath was on at the time it was stored.
    ''' </summary>
    Private _strSelectedFilePath As String = ""

    Private _bValidPathRequired As Boolean = True
    ''' <summary>
    ''' Empty means Application.StartupPath is used as the base for converting and resolving paths.
    ''' </summary>
    Private _strConvertToRelativePathBaseFolder As String = ""
    Private _bConvertToRelativePath As Boolean = False

    Private _bShowRelativePathCheckbox As Boolean = False

    Public Event ValidSelectionEvent(bValid As Boolean)

    ''' <summary>
    ''' Horizontal gap between the text box and the button, subtracted in the Layout handler.
    ''' </summary>
    Private Const C_CONTROLINDENT As Integer = 7

    Private colButton As Color = Color.White
    Private _strButtonText As String = "Choose File..."

    Private strTitle As String = "Please choose file..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Initial directory for the next dialog; rememberPath moves it to the folder of each stored
    ''' selection.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath

    Private bOpenDialog As Boolean = True
    ''' <summary>
    ''' True once chooseFileOpen stores a non-empty path; from then on CheckAndSetSelectedFile is
    ''' ignored unless UpdateSetSelectedFileIfUserSelected is set.
    ''' </summary>
    Private bUserSelected As Boolean = False
    Private bUpdateIfUserSelected As Boolean = False

    ''' <summary>
    ''' Guard so a second button click does nothing while one click is still running.
    ''' </summary>
    Private bLock As Boolean = False

    Private bDisposed As Boolean = False

    ''' <summary>
    ''' Items added directly to this list get no PropertyChanged handler; only items present when
    ''' FileExtensionList is assigned are wired.
    ''' </summary>
    Private WithEvents lstFileExtensions As New List(Of FileExtension)

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The given extension becomes both the only filter entry and the default extension.
    ''' </summary>
    Public Sub New(strFileExtension As String, strFileExtensionDescription As String)
        InitializeComponent()
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension
    End Sub

    ''' <summary>
    ''' No OpenFileDialog is kept; chooseFileOpen will call the open delegate and apply the check
    ''' delegate to its result.
    ''' </summary>
    Public Sub New(ByRef dFileOpenDialogDelegate As delegateFileOpenDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        _dFileOpenDialogDelegate = dFileOpenDialogDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub

    Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, strFileExtension As String, strFileExtensionDescription As String)
        InitializeComponent()
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension
    End Sub

    ''' <summary>
    ''' Same as the three-argument form, and also sets the validity check used for every later
    ''' selection.
    ''' </summary>
    Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, strFileExtension As String, strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension
        _dCheckValidFile = dCheckValidFile
    End Sub

    ''' <summary>
    ''' The finalizer passes False and Dispose() passes True, so Dispose(Boolean) can tell which
    ''' caller ran it; SuppressFinalize stops the finalizer from running after an explicit Dispose.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dispose(False)
    End Sub

    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    Private Sub EnhancedFileChooseDialog_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    <Category("UserDefined Settings")> _
    <Description("Title")> _
    Public Property Title As String
        Get
            Return strTitle
        End Get
        Set(value As String)
            strTitle = value
            ' The label shows the new title at once, also at design time.
            lblTitle.Text = strTitle
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ValidSelection As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property

    <Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate As delegateCheckValidFile
        Set(value As delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Selected folder at startup")> _
    Public Property FolderSelectionStartupPath As String
        Get
            Return _strFolderPath
        End Get
        Set(value As String)
            ' A folder that does not exist falls back to "c:\", so the stored start folder always
            ' names an existing directory or that default.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Update SelectedFile set via property when folder selected by user, too?")> _
    Public Property UpdateSetSelectedFileIfUserSelected As Boolean
        Get
            Return bUpdateIfUserSelected
        End Get
        Set(value As Boolean)
            bUpdateIfUserSelected = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("ValidPath Required?")> _
    Public Property ValidPathRequired As Boolean
        Get
            Return _bValidPathRequired
        End Get
        Set(value As Boolean)
            _bValidPathRequired = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Convert to Relative Path?")> _
    Public Property ConvertToRelativePath As Boolean
        Get
            Return _bConvertToRelativePath
        End Get
        Set(value As Boolean)
            _bConvertToRelativePath = value
            ' Setting Checked raises cbRelativePath_CheckedChanged, which reapplies the stored
            ' path under the new setting; the comparison skips that when both already agree.
            If _bConvertToRelativePath <> cbRelativePath.Checked Then
                cbRelativePath.Checked = _bConvertToRelativePath
            End If
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Show Convert to Relative Path Checkbox")> _
    Public Property ShowRelativePathCheckbox As Boolean
        Get
            Return _bShowRelativePathCheckbox
        End Get
        Set(value As Boolean)
            _bShowRelativePathCheckbox = value
            Me.cbRelativePath.Visible = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set")> _
    Public Property ConvertToRelativePathBaseFolder As String
        Get
            Return _strConvertToRelativePathBaseFolder
        End Get
        Set(value As String)
            Try
                ' GetFullPath is called only to see whether the value parses as a path; on an
                ' exception the base folder is cleared, and the startup path is used instead.
                System.IO.Path.GetFullPath(value)
                _strConvertToRelativePathBaseFolder = value
            Catch ex As Exception
                _strConvertToRelativePathBaseFolder = ""
            End Try
        End Set
    End Property

    Public WriteOnly Property CheckAndSetSelectedFile As String
        Set(value As String)
            ' Applies when the user has not chosen a file yet, or when updating after a user
            ' choice is allowed.
            If (bUpdateIfUserSelected And bUserSelected) Or Not bUserSelected Then
                If _dCheckValidFile IsNot Nothing Then
                    ' A path the delegate rejects leaves the stored path and validity unchanged,
                    ' but the display and event are still refreshed.
                    If _dCheckValidFile.Invoke(value) Then
                        _strSelectedFilePath = convertPathToRelativePath(value, True)
                        _bValidSelection = True
                    End If
                Else
                    ' checkValidFilepath also writes _bValidSelection, so a missing file stored
                    ' because ValidPathRequired is False is flagged invalid.
                    If checkValidFilepath(value) Then
                        _strSelectedFilePath = convertPathToRelativePath(value, True)
                    ElseIf Not ValidPathRequired Then
                        _strSelectedFilePath = convertPathToRelativePath(value, True)
                    End If
                End If
                ' The stored path may be relative here; FileInfo then resolves it against the
                ' process's current directory.
                rememberPath(_strSelectedFilePath)
                refreshValidity()
            End If
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Selected path to file")> _
    Public Property SelectedFilePath As String
        Get
            ' With ValidPathRequired True an invalid selection reads as "", and that is also what
            ' the text box shows.
            If ValidSelection Then
                Return _strSelectedFilePath
            Else
                If ValidPathRequired Then
                    Return ""
                Else
                    Return _strSelectedFilePath
                End If
            End If
        End Get
        Set(value As String)
            ' Stores the value whatever its validity; only _bValidSelection records whether it
            ' passed the check.
            _strSelectedFilePath = convertPathToRelativePath(value, True)
            _bValidSelection = checkFileValidity()

            updateValidityIndicator()
        End Set
    End Property

    ''' <summary>
    ''' With bCheckCheckbox True, which every caller passes, conversion happens only when
    ''' ConvertToRelativePath is on; an empty path or any exception returns the input unchanged.
    ''' </summary>
    Private Function convertPathToRelativePath(sPath As String, bCheckCheckbox As Boolean) As String
        Dim sReturnPath As String
        sReturnPath = sPath
        If sPath <> "" And (Not bCheckCheckbox OrElse (bCheckCheckbox And ConvertToRelativePath)) Then
            Try
                If ConvertToRelativePathBaseFolder <> "" Then
                    sReturnPath = produceRelativePath(ConvertToRelativePathBaseFolder, sPath)
                Else
                    sReturnPath = produceRelativePath(Application.StartupPath, sPath)
                End If
            Catch ex As Exception
                sReturnPath = sPath
            End Try
        End If
        Return sReturnPath
    End Function

    ''' <summary>
    ''' Gives the path of targetLocation relative to baseLocation, case-insensitively; unrooted
    ''' inputs or different roots return the target unchanged, and null or empty throws. Example:
    ''' base "C:\a\b", target "C:\a\c\f.txt" gives "..\c\f.txt".
    ''' </summary>
    Public Shared Function produceRelativePath(baseLocation As String, targetLocation As String) As String
        If String.IsNullOrEmpty(baseLocation) Then Throw New ArgumentNullException("baseLocation")
        If String.IsNullOrEmpty(targetLocation) Then Throw New ArgumentNullException("targetLocation")

        ' If base location is not rooted, simply return target location
        If Not Path.IsPathRooted(baseLocation) Then Return targetLocation
        ' If target location is not rooted either, simply return target location
        If Not Path.IsPathRooted(targetLocation) Then Return targetLocation

        ' If base and target location do not have the same root, simply return target location
        If String.Compare(Path.GetPathRoot(baseLocation), Path.GetPathRoot(targetLocation), True) <> 0 Then Return targetLocation

        ' If the base and target is identical return '.'
        If String.Compare(baseLocation.TrimEnd("\"c), targetLocation.TrimEnd("\"c), True) = 0 Then Return "."

        ' Start with an empty path
        Dim relativePath As String = "."

        ' Location paths always end with \. If not, we append one (this is to make sure to catch different
        ' locations than then whose names simply start the same)
        If Not targetLocation.EndsWith("\") Then targetLocation &= "\"
        ' For the base location, we strip the \ if it exists, in order to catch the 'up one folder' case
        If baseLocation.EndsWith("\") Then baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)

        ' as long as the target location does not start with the base location,
        While Not targetLocation.StartsWith(baseLocation & "\", StringComparison.OrdinalIgnoreCase)
            ' add a further level of indirection to the relative path
            relativePath &= "\.."
            ' strip off last folder in base location
            baseLocation = Path.GetDirectoryName(baseLocation)
            ' strip a potential trailing \ from basefolder (due to GetDirectoyName)
            If baseLocation.EndsWith("\") Then baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
        End While

        ' Append the stripped part of the target location to the relative path
        relativePath &= targetLocation.Substring(baseLocation.Length)
        ' Example: ".\..\c\f.txt\" drops its leading ".\" and trailing "\" to become "..\c\f.txt";
        ' for a target inside the base, ".\f.txt\" becomes "f.txt".
        Return relativePath.Substring(2, relativePath.Length - 3)
    End Function

    ''' <summary>
    ''' Opposite of produceRelativePath: rooted input is returned as is; otherwise each segment is
    ''' applied to basePath. Example: "..\c\f.txt" on "C:\a\b" goes to "C:\a", then "C:\a\c", then
    ''' "C:\a\c\f.txt".
    ''' </summary>
    Public Shared Function resolveRelativePath(relativePath As String, basePath As String) As String
        If String.IsNullOrEmpty(basePath) Then Throw New ArgumentNullException("basePath")
        If String.IsNullOrEmpty(relativePath) Then Throw New ArgumentNullException("relativePath")

        Dim finalPath As String = basePath
        ' if already absolute, return relativePath
        If Path.IsPathRooted(relativePath) Then Return relativePath
        ' strip a trailing \
        If relativePath.EndsWith("\") Then relativePath = relativePath.Substring(0, relativePath.Length - 1)
        ' If only single dot, return current directory
        If relativePath = "." Then Return basePath
        ' strip .\ at the beginning as it is implicit anyway
        If relativePath.StartsWith(".\") Then relativePath = relativePath.Substring(2)
        ' strip .\ at other positions
        relativePath = relativePath.Replace("\.\", "\")
        ' at this point, relativePath does either start with n .. or a folder.
        ' If relativePath does not end with \ add one
        If Not relativePath.EndsWith("\") Then relativePath = relativePath & "\"
        ' The appended trailing "\" makes sure IndexOf always finds a separator, so each pass
        ' removes exactly one segment and the loop ends.
        While Not String.IsNullOrEmpty(relativePath)
            ' split off the first folder from relativePath
            Dim p As Integer = relativePath.IndexOf("\") + 1
            Dim folderName As String = relativePath.Substring(0, p - 1)
            relativePath = relativePath.Remove(0, p)
            ' if its a dot dot; take basepath directory
            If folderName = ".." Then
                finalPath = Path.GetDirectoryName(finalPath)
            Else
                ' else append folder
                finalPath = Path.Combine(finalPath, folderName)
            End If
        End While
        Return finalPath
    End Function

    <Category("UserDefined Settings")> _
    <Description("Default file extension")> _
    Public Property DefaultFileExtension As String
        Get
            Return _strFileExtension
        End Get
        Set(value As String)
            ' Strips wildcards and dots, so "*.txt" and ".txt" are both stored as "txt".
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
    End Property

    Private Sub changedProperties(sender As Object, e As PropertyChangedEventArgs)
        ' Repaints the control when a wired FileExtension reports a property change.
        Invalidate()
    End Sub

    <Category("UserDefined Settings")> _
    <Description("Description of file format")> _
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
    Public Property FileExtensionList As List(Of FileExtension)
        Get
            Return lstFileExtensions
        End Get
        Set(value As List(Of FileExtension))
            ' Removing before adding makes sure each item ends up with exactly one handler, even
            ' if the same list is assigned again.
            lstFileExtensions = value
            Try
                If Not lstFileExtensions Is Nothing Then
                    For Each o As FileExtension In lstFileExtensions
                        RemoveHandler o.PropertyChanged, AddressOf changedProperties
                        AddHandler o.PropertyChanged, AddressOf changedProperties
                    Next
                End If
            Catch ex As Exception
                'Do Nothing
            End Try
        End Set
    End Property

    Private ReadOnly Property FilterList As String
        Get
            ' One filter entry per FileExtension in list order; an empty or missing list gives a
            ' single all-files entry instead.
            Dim oFilterBuilder As New FileDialogFilterBuilder
            If Not FileExtensionList Is Nothing AndAlso FileExtensionList.Count > 0 Then
                For Each oFileExtension As FileExtension In FileExtensionList
                    oFilterBuilder.Infos.Add(New FilterInfo(oFileExtension.Description, oFileExtension.FileExtensions))
                Next
            Else
                oFilterBuilder.addAllFileTypes("Any File Type")
            End If
            Return oFilterBuilder.toFilterString
        End Get
    End Property

    <Category("UserDefined Settings")> _
    <Description("Color of the button")> _
    <DefaultValue(GetType(Color), "White")> _
   Public Property ButtonColor As Color
        Get
            Return colButton
        End Get
        Set(value As Color)
            colButton = value
            Me.btnChooseFile.BackColor = colButton
            Invalidate()
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Button Text")> _
   Public Property ButtonText As String
        Get
            Return _strButtonText
        End Get
        Set(value As String)
            _strButtonText = value
            Me.btnChooseFile.Text = _strButtonText
        End Set
    End Property

    Private Sub EnhancedFileChooseDialog_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        ' Keeps the button 2 pixels from the right edge, lets the text box fill the rest, and
        ' lines the indicator image up with the button's right edge.
        btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Me.Width - btnChooseFile.Width - C_CONTROLINDENT
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    Private Sub btnChooseFile_Click(sender As Object, e As EventArgs) Handles btnChooseFile.Click
        If Not bLock Then
            bLock = True
            Try
                ' Validity is cleared before the dialog opens, so ValidSelection reads False while
                ' the dialog is showing.
                _bValidSelection = False
                chooseFileOpen()
            Finally
                bLock = False
            End Try
        End If
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' Unlike the selection routes, raises no ValidSelectionEvent and leaves bUserSelected and the
    ''' remembered folder as they are.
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
        ' Shows the getter's value, which can be "" for an invalid selection, and not the raw
        ' stored path.
        setGUIFilePath(SelectedFilePath)

    End Sub

    Private Sub refreshValidity()
        updateValidityIndicator()
        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub

    Private Sub setGUIFilePath(strFilePath As String)
        ' Shortens the path to the text box's current width, so text set before a resize keeps its
        ' old shortening.
        tbFilePath.Text = doShortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub

    Private Function checkFileValidity() As Boolean
        Dim b As Boolean = False
        If _dCheckValidFile IsNot Nothing Then
            b = _dCheckValidFile.Invoke(_strSelectedFilePath)
        Else
            ' A stored relative path only exists relative to the base folder, so it is resolved
            ' before the existence check.
            b = My.Computer.FileSystem.FileExists(If(ConvertToRelativePath, resolveAgainstBaseFolder(_strSelectedFilePath), _strSelectedFilePath))
        End If
        Return b
    End Function

    ''' <summary>
    ''' Uses the configured base folder, else the startup path; empty input and any resolving error
    ''' return the input, and absolute paths pass through unchanged.
    ''' </summary>
    Private Function resolveAgainstBaseFolder(sPath As String) As String
        If sPath = "" Then Return sPath
        Try
            If ConvertToRelativePathBaseFolder <> "" Then Return resolveRelativePath(sPath, ConvertToRelativePathBaseFolder)
            Return resolveRelativePath(sPath, Application.StartupPath)
        Catch ex As Exception
            Return sPath
        End Try
    End Function

    Public Sub chooseFileOpen()
        chooseFileOpen("")
    End Sub

    ''' <summary>
    ''' A non-empty strInitialDirectory replaces the remembered folder and the preselected file
    ''' name; it is ignored if it does not exist.
    ''' </summary>
    Public Sub chooseFileOpen(strInitialDirectory As String)
        If _dFileOpenDialogDelegate IsNot Nothing Then
            ' With a custom open delegate, validity is File.Exists on the converted path and
            ' _dCheckValidFile, if set.
            _strSelectedFilePath = convertPathToRelativePath(_dFileOpenDialogDelegate.Invoke(), True)
            ' An empty path from the delegate fails FileExists, so a cancelled custom picker ends
            ' as an invalid, empty selection.
            _bValidSelection = My.Computer.FileSystem.FileExists(If(ConvertToRelativePath, resolveAgainstBaseFolder(_strSelectedFilePath), _strSelectedFilePath)) AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else
            If _frmOpenFileDialog Is Nothing Then _frmOpenFileDialog = New OpenFileDialog
            ' Cleared on every call so a name left from the previous run is not reused.
            _frmOpenFileDialog.FileName = ""
            _frmOpenFileDialog.CheckFileExists = True
            _frmOpenFileDialog.CheckPathExists = True
            _frmOpenFileDialog.AddExtension = True
            _frmOpenFileDialog.Multiselect = False
            _frmOpenFileDialog.RestoreDirectory = False

            _frmOpenFileDialog.Filter = FilterList
            _frmOpenFileDialog.DefaultExt = DefaultFileExtension

            If strInitialDirectory <> "" Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmOpenFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmOpenFileDialog.InitialDirectory = _strFolderPath
                End If
                Try
                    ' Preselects only the file name of the current selection; GetFileName errors
                    ' on bad characters are caught and leave the name empty.
                    If _strSelectedFilePath <> "" Then _frmOpenFileDialog.FileName = System.IO.Path.GetFileName(_strSelectedFilePath)
                Catch ex As Exception
                    'do nothing
                End Try
            End If

            If _frmOpenFileDialog.ShowDialog() = DialogResult.OK Then
                ' The returned file is checked again after the dialog closes, even though
                ' CheckFileExists is set.
                If My.Computer.FileSystem.FileExists(_frmOpenFileDialog.FileName) Then
                    _strSelectedFilePath = convertPathToRelativePath(_frmOpenFileDialog.FileName, True)
                    If _dCheckValidFile IsNot Nothing Then
                        ' The validator gets the converted path; a rejected file is discarded
                        ' instead of being kept as invalid.
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) Then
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
                ' Cancelling discards any earlier selection, so the control ends empty and
                ' invalid.
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If
        End If
        rememberPath(_strSelectedFilePath)

        ' An empty result clears bUserSelected, so later CheckAndSetSelectedFile calls apply
        ' again.
        bUserSelected = _strSelectedFilePath <> ""
        refreshValidity()
    End Sub

    ''' <summary>
    ''' An empty path keeps the last folder; a path FileInfo cannot parse clears the folder, so the
    ''' next dialog gets no initial directory from it.
    ''' </summary>
    Private Sub rememberPath(strFilePath As String)
        Try
            If strFilePath <> "" Then
                Dim oFI As New FileInfo(strFilePath)
                _strFolderPath = oFI.DirectoryName
            End If
        Catch ex As Exception
            _strFolderPath = ""
        End Try
    End Sub

    ''' <summary>
    ''' Also stores the result in _bValidSelection as a side effect; a path FileInfo rejects counts
    ''' as invalid, not as an error.
    ''' </summary>
    Private Function checkValidFilepath(strFilePath As String) As Boolean
        Try
            Dim oFI As New FileInfo(strFilePath)
            _bValidSelection = oFI.Exists
        Catch ex As Exception
            _bValidSelection = False
        End Try
        Return _bValidSelection
    End Function

    ''' <summary>
    ''' ModifyString makes TextRenderer write the shortened text into the passed string's own
    ''' buffer, so a copy is used to leave the caller's string intact; a height of 0 measures a
    ''' single line.
    ''' </summary>
    Private Shared Function doShortenToElipsisString(strString As String, intWidth As Integer, oFont As Font, Optional oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        Dim strElipsed As String = String.Copy(strString)
        TextRenderer.MeasureText(strElipsed, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strElipsed
    End Function
    
    Private Sub cbRelativePath_CheckedChanged(sender As Object, e As EventArgs) Handles cbRelativePath.CheckedChanged
        ' The stored path is made absolute while the old setting still applies. Example: with base
        ' "C:\a\b", the stored "..\c\f.txt" becomes "C:\a\c\f.txt" before conversion is switched
        ' off.
        Dim strAbsolutePath As String = resolveAgainstBaseFolder(_strSelectedFilePath)
        If ConvertToRelativePath <> cbRelativePath.Checked Then
            ConvertToRelativePath = cbRelativePath.Checked
        End If
        ' Reassigning the stored path, made absolute first, runs the setter, which reconverts the
        ' path and recomputes validity and the displayed text.
        Me.SelectedFilePath = strAbsolutePath
    End Sub

End Class
End Namespace
