' Provides a folder-picker user control made of a path text box, a choose button and a validity
' picture. The chosen path can be stored relative to a base folder. A click runs chooseFolder,
' which gets a path from a caller-supplied delegate or a FolderBrowserDialog, then
' checkValidFilepath, which sets the shared _bValidSelection flag, and then refreshValidity, which
' reads that flag to update the picture and text box and raise ValidSelectionEvent. The properties
' and CheckAndSetSelectedFolder follow the same path-conversion and validity rules.
' produceRelativePath and resolveRelativePath convert between absolute and relative forms by plain
' string and Path operations.
Imports System.IO


Namespace FileDialog
Partial Public Class EnhancedFolderChooseSimpleDialog


#Region "class internal variables..."
    ''' <summary>
    ''' Holds the selected folder, which may be relative once convertPathToRelativePath has run.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' Written only by checkValidFilepath and the button click, so it reflects the last check made.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    ''' <summary>
    ''' When False, paths that fail the existence check are still stored and returned by
    ''' SelectedBaseFolder.
    ''' </summary>
    Private _bValidPathRequired As Boolean = True
    Private _strConvertToRelativePathBaseFolder As String = ""

    ''' <summary>
    ''' Horizontal gap, in pixels, left between the text box and the button in the layout handler.
    ''' </summary>
    Private Const C_CONTROLINDENT As Integer = 7
    Private colButton As Color = System.Drawing.Color.White
    ''' <summary>
    ''' Lets CheckAndSetSelectedFolder overwrite a folder the user has already picked through
    ''' chooseFolder.
    ''' </summary>
    Private bUpdateIfUserSelected As Boolean = False

#End Region 'class internal variables


#Region "events"

#End Region 'events


#Region "class initialisation / finialisation"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Sub New(ByVal strDescription As String)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        'sets elemnets based on description
        Description = strDescription
    End Sub

    ''' <summary>
    ''' With a delegate set, chooseFolder calls it instead of showing a FolderBrowserDialog.
    ''' </summary>
    Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
    End Sub

    ''' <summary>
    ''' The passed dialog is reused by chooseFolder, and the startup path goes through the
    ''' FolderSelectionStartupPath setter, so it is checked for existence and may be made relative.
    ''' </summary>
    Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        'sets elemnets based on frmFolderBrowserDialog
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Description = strDescription
        FolderSelectionStartupPath = strFolderSelectionStartupPath
    End Sub

    Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strDescription As String)
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        'sets elemnets based on frmFolderBrowserDialog
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Description = strDescription
    End Sub

    ''' <summary>
    ''' The finalizer path passes False to Dispose, so only the disposing path passes True.
    ''' </summary>
    Protected Overrides Sub Finalize()
        ' Simply call Dispose(False).
        Dispose(False)
        MyBase.Finalize()
    End Sub

    Public Overloads Sub Dispose()
        ' Finalization is suppressed first, so the finalizer cannot run Dispose(False) again
        ' later.
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

#End Region 'class initialisation / finialisation


    Private Sub EnhancedFolderChooseDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#Region "properties"

    <System.ComponentModel.DescriptionAttribute("Title"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property Title() As String
        Get
            Title = strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            Me.lblTitle.Text = strTitle
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection As Boolean
        Get
            ' True only after checkValidFilepath found an existing directory, and reset to False
            ' by each button click.
            ValidSelection = _bValidSelection
        End Get
    End Property

    <System.ComponentModel.DescriptionAttribute("Update SelectedFolder set via property when folder selected by user, too?"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property UpdateSetSelectedFolderIfUserSelected As Boolean
        Get
            UpdateSetSelectedFolderIfUserSelected = bUpdateIfUserSelected
        End Get
        Set(value As Boolean)
            bUpdateIfUserSelected = value
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("ValidPath Required?"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property ValidPathRequired As Boolean
        Get
            ValidPathRequired = _bValidPathRequired
        End Get
        Set(value As Boolean)
            _bValidPathRequired = value
        End Set
    End Property

    ''' <summary>
    ''' The checkbox is only written when it differs, so setting the property to its current value
    ''' leaves the control untouched.
    ''' </summary>
    <System.ComponentModel.DescriptionAttribute("Convert to Relative Path?"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property ConvertToRelativePath As Boolean
        Get
            ConvertToRelativePath = _bConvertToRelativePath
        End Get
        Set(value As Boolean)
            _bConvertToRelativePath = value
            'set checkbox when needed
            If _bConvertToRelativePath <> cbRelativePath.Checked Then
                cbRelativePath.Checked = _bConvertToRelativePath
            End If
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Show Convert to Relative Path Checkbox"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property ShowRelativePathCheckbox As Boolean
        Get
            ShowRelativePathCheckbox = _bShowRelativePathCheckbox
        End Get
        Set(value As Boolean)
            _bShowRelativePathCheckbox = value
            cbRelativePath.Visible = value
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property ConvertToRelativePathBaseFolder As String
        Get
            ConvertToRelativePathBaseFolder = _strConvertToRelativePathBaseFolder
        End Get
        Set(value As String)
            Try
                ' GetFullPath only tests that the value is a well-formed path, and the value is
                ' stored as given rather than in its full form.
                Dim strTest As String = Path.GetFullPath(value)
                ' An empty base folder makes convertPathToRelativePath fall back to
                ' Application.StartupPath.
                _strConvertToRelativePathBaseFolder = value
            Catch ex As Exception
                'path not valid
                _strConvertToRelativePathBaseFolder = ""
            End Try
        End Set
    End Property


    Public WriteOnly Property CheckAndSetSelectedFolder As String
        Set(value As String)
            If (bUpdateIfUserSelected And bUserSelected) Or Not bUserSelected Then
                'only run if not yet selected by user or if bUpdateIfUserSelected
                If checkValidFilepath(value) Then
                    _strFolderPath = convertPathToRelativePath(value, True)
                Else
                    If ValidPathRequired = False Then
                        _strFolderPath = convertPathToRelativePath(value, True)
                    End If
                End If
                'refresh validity
                refreshValidity()
            End If
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Selected base folder"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public ReadOnly Property SelectedBaseFolder As String
        Get
            ' Returns the stored form, which is relative when conversion is on.
            If ValidSelection Then
                SelectedBaseFolder = _strFolderPath
            Else
                If ValidPathRequired = False Then
                    SelectedBaseFolder = _strFolderPath
                Else
                    SelectedBaseFolder = ""
                End If
            End If
        End Get
    End Property


    ''' <summary>
    ''' Returns sPath relative to ConvertToRelativePathBaseFolder (or the startup path) if conversion is wanted and sPath is not ""
    ''' </summary>
    Private Function convertPathToRelativePath(ByVal sPath As String, ByVal bCheckCheckbox As Boolean) As String
        Dim strPath As String = sPath
        ' With bCheckCheckbox False the path is always converted. With True it is converted only
        ' if ConvertToRelativePath is set. An empty path is never converted, and any exception
        ' keeps the path unchanged.
        If sPath <> "" And (bCheckCheckbox = False OrElse bCheckCheckbox And ConvertToRelativePath) Then
            Try
                If ConvertToRelativePathBaseFolder <> "" Then
                    strPath = produceRelativePath(ConvertToRelativePathBaseFolder, sPath)
                Else
                    strPath = produceRelativePath(Application.StartupPath, sPath)
                End If
            Catch ex As Exception
                strPath = sPath
            End Try
        End If
        'return string
        convertPathToRelativePath = strPath
    End Function

    ''' <summary>
    ''' Builds a relative path by string work alone, without touching the disk. For example, base
    ''' "C:\a\b" and target "C:\a\c\d" give "..\c\d".
    ''' </summary>
    Public Shared Function produceRelativePath(ByVal baseLocation As String, ByVal targetLocation As String) As String
        ' These throws are kept away from convertPathToRelativePath by its empty check and its Try
        ' block.
        If String.IsNullOrEmpty(baseLocation) Then
            Throw New ArgumentNullException("baseLocation")
        End If

        If String.IsNullOrEmpty(targetLocation) Then
            Throw New ArgumentNullException("targetLocation")
        End If

        ' A relative base or target cannot be related, so the target is returned unchanged.
        If Not Path.IsPathRooted(baseLocation) Then
            Return targetLocation
        End If

        If Not Path.IsPathRooted(targetLocation) Then
            Return targetLocation
        End If

        ' Different roots, such as another drive, have no relative form, so the target is returned
        ' as is.
        If String.Compare(Path.GetPathRoot(baseLocation), Path.GetPathRoot(targetLocation), True) <> 0 Then
            Return targetLocation
        End If

        ' Case-insensitive, and a trailing "\" does not count, so "C:\a" and "C:\a\" match here.
        If String.Compare(baseLocation.TrimEnd("\"c), targetLocation.TrimEnd("\"c), True) = 0 Then
            Return "."
        End If

        ' Starts with "." so that the ".\" prefix can be cut off uniformly at the end.
        Dim completeCountString As String = "."

        ' Trailing "\" on the target and none on the base make the StartsWith test below match
        ' whole folder names.
        If Not targetLocation.EndsWith("\") Then targetLocation += "\"
        If baseLocation.EndsWith("\") Then baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)

        ' Climbs the base one folder per pass, adding "\.." each time. For base "C:\a" and target
        ' "C:\b\", one pass gives ".\.." and base "C:\", which is trimmed to "C:", and the loop
        ' ends.
        While Not targetLocation.StartsWith(baseLocation + "\", StringComparison.OrdinalIgnoreCase)
            completeCountString += "\.."
            baseLocation = Path.GetDirectoryName(baseLocation)
            ' GetDirectoryName leaves a trailing "\" at a root, such as "C:\", so it is trimmed
            ' again to keep the test form.
            If baseLocation.EndsWith("\") Then baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
        End While

        ' Appends the part of the target below the common base. For base "C:\a" and target
        ' "C:\a\c\d\" this gives ".\..\c\d\".
        completeCountString += targetLocation.Substring(baseLocation.Length)

        ' Drops the leading ".\" and the trailing "\" added earlier, so ".\..\c\d\" becomes
        ' "..\c\d".
        Return completeCountString.Substring(2, completeCountString.Length - 3)
    End Function

    ''' <summary>
    ''' Inverse of produceRelativePath. For example, "..\c\d" with base "C:\a\b" gives "C:\a\c\d". A
    ''' rooted relativePath is returned unchanged.
    ''' </summary>
    Public Shared Function resolveRelativePath(ByVal relativePath As String, ByVal basePath As String) As String
        If String.IsNullOrEmpty(basePath) Then
            Throw New ArgumentNullException("basePath")
        End If

        If String.IsNullOrEmpty(relativePath) Then
            Throw New ArgumentNullException("relativePath")
        End If

        Dim result As String = basePath

        If Path.IsPathRooted(relativePath) Then
            Return relativePath
        End If

        ' With the trailing separator removed, both "." and ".\" return the base.
        If relativePath.EndsWith("\") Then relativePath = relativePath.Substring(0, relativePath.Length - 1)

        If relativePath = "." Then Return basePath

        If relativePath.StartsWith(".\") Then relativePath = relativePath.Substring(2)

        ' Removes inner "." segments so the loop only sees "..", or real folder names.
        relativePath = relativePath.Replace("\.\", "\")

        ' Every segment, the last included, must end with "\" for the IndexOf split below.
        If Not relativePath.EndsWith("\") Then relativePath += "\"

        While Not String.IsNullOrEmpty(relativePath)
            ' Takes the text before the next "\" as one segment and removes it with its separator.
            ' ".." moves result up one folder, and anything else is appended with Path.Combine.
            Dim index As Integer = relativePath.IndexOf("\") + 1
            Dim tmpfolder As String = relativePath.Substring(0, index - 1)
            relativePath = relativePath.Remove(0, index)

            If tmpfolder = ".." Then
                result = Path.GetDirectoryName(result)
            Else
                result = Path.Combine(result, tmpfolder)
            End If
        End While

        Return result
    End Function


    <System.ComponentModel.DescriptionAttribute("Description for dialog"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property Description() As String
        Get
            Description = _strDescription
        End Get
        Set(ByVal value As String)
            _strDescription = value
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Selected folder at startup"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property FolderSelectionStartupPath As String
        Get
            FolderSelectionStartupPath = _strFolderPath
        End Get
        Set(value As String)
            ' A folder that does not exist falls back to _strDefaultFolderPath, which is also
            ' converted.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = convertPathToRelativePath(value, True)
            Else
                _strFolderPath = convertPathToRelativePath(_strDefaultFolderPath, True)
            End If
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Color of the button"), System.ComponentModel.CategoryAttribute("UserDefined Settings"), System.ComponentModel.DefaultValueAttribute(GetType(Color), "White")> Public Property _BorderColor() As Color
        Get
            _BorderColor = colButton
        End Get
        Set(ByVal value As Color)
            colButton = value
            btnChooseFolder.BackColor = colButton
            ' Invalidate redraws the control after the button colour changes.
            Invalidate()
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute("Button Text"), System.ComponentModel.CategoryAttribute("UserDefined Settings")> Public Property ButtonText() As String
        Get
            ButtonText = _strButtonText
        End Get
        Set(ByVal value As String)
            _strButtonText = value
            Me.btnChooseFolder.Text = _strButtonText
        End Set
    End Property

#End Region


#Region "control behaviour"


    ''' <summary>
    ''' For example, a width of 300 and a button width of 80 put the button at x 218 and make the
    ''' text box 213 wide. The picture's right edge lines up with the button's right edge.
    ''' </summary>
    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        'avoid resizing to get things troubles
        btnChooseFolder.Location = New Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
        tbFilePath.Width = Me.Width - btnChooseFolder.Width - C_CONTROLINDENT
        pbValidSelection.Location = New Point(btnChooseFolder.Location.X + btnChooseFolder.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

#Region "events"

    Private Sub btnChooseFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnChooseFolder.Click
        ' Cleared first so that no earlier True survives when chooseFolder ends without a new
        ' check, for example after a cancel with no stored folder.
        _bValidSelection = False
        chooseFolder()
    End Sub

    ''' <summary>
    ''' Only forwards to the base class, and the positions are set in the Layout handler.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' Must run after checkValidFilepath, because it reads the flag that method sets. It raises
    ''' ValidSelectionEvent on every call, whether or not the value changed.
    ''' </summary>
    Private Sub refreshValidity()

        If ValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        'refresh output fileselection
        setGUIFilePath(SelectedBaseFolder)

        'do we need to raise an event?
        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub
#End Region 'events
#End Region 'control behaviour
End Class
End Namespace


Namespace FileDialog
Partial Public Class EnhancedFolderChooseSimpleDialog
#Region "private_Functions"
#Region "Folder Dialog"
    ''' <summary>
    ''' Called by the button click but public, so callers can open the picker directly.
    ''' </summary>
    Public Sub chooseFolder()
        Dim strFolderPath As String = ""
        ' The delegate takes a FileInfo array ByRef, so an empty array is passed. Its returned
        ' string is the chosen path, and "" means nothing was chosen.
        Dim arFiles() As FileInfo = {}   'just arFiles to avoid further error, need only be initialized so that call can happen...

        'Check type for displaying
        If _dFolderBrowserDialogDelegate IsNot Nothing Then
            'From delegate
            strFolderPath = _dFolderBrowserDialogDelegate(arFiles)
        Else
            'From Windows.Forms.FolderBrowserDialog
            If _frmFolderBrowserDialog Is Nothing Then
                'simply generate from internals...
                _frmFolderBrowserDialog = New FolderBrowserDialog
            End If

            _frmFolderBrowserDialog.Description = Description
            _frmFolderBrowserDialog.ShowNewFolderButton = False
            _frmFolderBrowserDialog.RootFolder = System.Environment.SpecialFolder.Desktop
            ' Opens the dialog at the stored folder, which may be relative.
            _frmFolderBrowserDialog.SelectedPath = _strFolderPath

            ' On cancel the earlier folder and user flag are kept and only its validity is checked again.
            If _frmFolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                strFolderPath = _frmFolderBrowserDialog.SelectedPath
            End If
            'convert to relative path if wanting to store
            _strFolderPath = convertPathToRelativePath(_frmFolderBrowserDialog.SelectedPath, True)
        End If 'check delegate
        ' Nothing new was chosen, so only the validity of the stored folder is checked again.
        If strFolderPath = "" Then
            ' Uses the same base that convertPathToRelativePath used, so a stored relative path is
            ' resolved against the folder it was made from.
            Dim strBase As String = If(ConvertToRelativePathBaseFolder <> "", ConvertToRelativePathBaseFolder, Application.StartupPath)
            Try
                ' Resolving gives an absolute path for the existence check, and a rooted stored
                ' path passes through unchanged. The check's result is used only through the flag
                ' it sets.
                If _strFolderPath <> "" Then checkValidFilepath(resolveRelativePath(_strFolderPath, strBase))
            Catch ex As Exception
                _bValidSelection = False
            End Try
            refreshValidity()
            Exit Sub
        End If
        ' The existence check runs on the absolute path from the picker, before any conversion.
        If checkValidFilepath(strFolderPath) Then
            _strFolderPath = convertPathToRelativePath(strFolderPath, True) 'set just valid files while choosing crap will just fail
            bUserSelected = True
        Else
            If ValidPathRequired = False Then
                'get it even if just folderpath
                _strFolderPath = convertPathToRelativePath(strFolderPath, True)
                bUserSelected = True
            Else
                strFolderPath = ""
                bUserSelected = False
            End If
        End If
        'refresh validity
        refreshValidity()
    End Sub

#End Region 'Folder Dialog
#Region "Sub Routines"
    ''' <summary>
    ''' The text box gets a shortened copy that fits its current width, while the full path stays in
    ''' _strFolderPath.
    ''' </summary>
    Private Sub setGUIFilePath(ByVal strFilePath As String)
        Me.tbFilePath.Text = shortenToElipsisString(strFilePath, Me.tbFilePath.Width, Me.tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub

#End Region 'Sub Routines
#Region "Functions"
    ''' <summary>
    ''' Sets _bValidSelection as well as returning it, so callers rely on the field afterwards. Any
    ''' exception, for example from an ill-formed path, counts as invalid.
    ''' </summary>
    Private Function checkValidFilepath(ByVal strFilePath As String) As Boolean
        Try
            Dim finfo As New IO.DirectoryInfo(strFilePath)
            _bValidSelection = finfo.Exists
        Catch ex As Exception
            _bValidSelection = False
        End Try
        Return (_bValidSelection)
    End Function

    ''' <summary>
    ''' Lets callers replace the standard folder dialog with their own picker.
    ''' </summary>
    Delegate Function delegateFolderBrowserDialog(ByRef arFiles() As FileInfo) As String
    Private Shared Function shortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Font, Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

        ' TextRenderer with ModifyString rewrites the string passed to it, so a copy is measured
        ' to keep the caller's string unaltered.
        Dim strOut As String = String.Copy(strString)

        ' Height 0 limits only the width. PathEllipsis replaces the middle of the path with "..."
        ' when it does not fit.
        TextRenderer.MeasureText(strOut, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

        Return (strOut)

    End Function
#End Region 'Functions
#End Region 'private_Functions
End Class
End Namespace
