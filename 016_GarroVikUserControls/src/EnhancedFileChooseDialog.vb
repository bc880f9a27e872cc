''' <summary>
''' Combines a file-choose button, a path text box, a title label and a green/red picture box into
''' one control that holds a single selected file path and whether it counts as valid. A path
''' arrives either from the button or from the CheckAndSetSelectedFile property set by code. The
''' button runs doChooseFileOpen, which uses a caller-supplied dialog delegate or an OpenFileDialog
''' filtered on FileExtension. Both routes share _strSelectedFilePath and _bValidSelection, can
''' apply an optional delegateCheckValidFile, and remember the chosen folder in _strFolderPath for
''' the next dialog. Both end in doRefreshValidity, which updates the indicator and path text and
''' raises ValidSelectionEvent. Once the user has picked a file, bUserSelected causes later code-set
''' paths to be ignored unless UpdateSetSelectedFileIfUserSelected is True.
''' </summary>
Public Class EnhancedFileChooseDialog

    'on a form, declare
    'WithEvents <mycontrol name> as Garrovik.UserControls.EnhancedFileChooseDialog from now function as C&C to this control.

    'CODE VERSIONS ################
    '1 0 5 - 2008 04 02 2008
    '1 0 6+- 2008 04 16 2008
    'changed bgcolor+- 2008 04 16 2008
    'changed validpath required default from false to true+- 2008 04 21 2008
    'changed to only update if 3 conditions are met2008 11 14 2008

#Region "Variables"
    ''' <summary>
    ''' Raised by doRefreshValidity with the current ValidSelection after every dialog run and every
    ''' accepted CheckAndSetSelectedFile; clearPath does not raise it.
    ''' </summary>
    Public Event ValidSelectionEvent(ByVal bValid As Boolean)

    ''' <summary>
    ''' Created lazily in doChooseFileOpen when no constructor supplied one, then reused, so dialog
    ''' settings such as InitialDirectory carry over between runs.
    ''' </summary>
    Private _frmOpenFileDialog As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' When set, the button never shows an OpenFileDialog; the string this delegate returns becomes
    ''' the candidate path.
    ''' </summary>
    Private _dFileOpenDialogDelegate As delegateFileOpenDialog
    ''' <summary>
    ''' Optional extra test on a path; when Nothing, the file's existence alone decides validity.
    ''' </summary>
    Private _dCheckValidFile As delegateCheckValidFile
    ''' <summary>
    ''' Stored without star or dot; the dialog filter and DefaultExt are both built from it.
    ''' </summary>
    Private _strFileExtension As String = "dorterio"
    Private _strFileExtensionDescription As String = "Garrovik differential parameter file"
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red
    ''' <summary>
    ''' Read by SelectedFilePath, the indicator image and ValidSelectionEvent, so it decides what
    ''' the outside world sees.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    Private _strSelectedFilePath As String = ""
    ''' <summary>
    ''' When False, SelectedFilePath hands back a stored path even if it failed validation.
    ''' </summary>
    Private _bValidPathRequired As Boolean = True
    '########## 
#End Region

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Goes through the FileExtension setter so a value such as "*.txt" is stored as "txt".
    ''' </summary>
    Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub
    ''' <summary>
    ''' Both delegates are only stored here; they take effect on the next dialog run or code-set
    ''' path.
    ''' </summary>
    Public Sub New(ByRef dFileOpenDialogDelegate As delegateFileOpenDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _dFileOpenDialogDelegate = dFileOpenDialogDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub
    Public Sub New(ByVal frmOpenFileDialog As System.Windows.Forms.OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub
    ''' <summary>
    ''' Like the three-argument overload, plus a validity delegate applied to every chosen or
    ''' code-set path.
    ''' </summary>
    Public Sub New(ByVal frmOpenFileDialog As System.Windows.Forms.OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
        _dCheckValidFile = dCheckValidFile
    End Sub

#Region "Properties"
#Region "Button Text"
    Private _strButtonText As String = "Choose File..."

    '------------------------------------------------------------------------------
    ' Category: Title
    '------------------------------------------------------------------------------
    <System.ComponentModel.Description("Title"), _
     System.ComponentModel.Category("UserDefined Settings")> _
     Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            ' Writes through to the label so the new title shows immediately.
            lblTitle.Text = strTitle
        End Set
    End Property
    Private strTitle As String = "Please choose file..."

    '------------------------------------------------------------------------------
    ' Category: Valid Selection
    '------------------------------------------------------------------------------
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property

    '------------------------------------------------------------------------------
    ' Category: Check Valid File Delegate Set
    '------------------------------------------------------------------------------
    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal value As delegateCheckValidFile)
            ' Replaces any delegate given to a constructor; setting Nothing falls back to plain
            ' existence checks.
            _dCheckValidFile = value
        End Set
    End Property

    ''' <summary>
    ''' Fallback folder for a nonexistent startup path; _strFolderPath later follows the folder of
    ''' the last selected file.
    ''' </summary>
    Private _strDefaultFolderPath As String = "c:\"
    Private _strFolderPath As String = _strDefaultFolderPath
    Private bOpenDialog As Boolean = True
    ''' <summary>
    ''' Set True when the dialog yields a non-empty path and False when it yields none; gates
    ''' CheckAndSetSelectedFile.
    ''' </summary>
    Private bUserSelected As Boolean = False

    '------------------------------------------------------------------------------
    ' Category: Default folder selection path
    '------------------------------------------------------------------------------
    <System.ComponentModel.Category("UserDefined Settings"), _
 System.ComponentModel.Description("Selected folder at startup")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal value As String)
            ' A nonexistent folder is never stored, so the dialog is not handed a missing
            ' InitialDirectory from this setter.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property

    Private bUpdateIfUserSelected As Boolean = False

    '------------------------------------------------------------------------------
    ' Category: Updating Selected File if User Selected file?
    '------------------------------------------------------------------------------
    <System.ComponentModel.Description("Update SelectedFile set via property when folder selected by user, too?"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property UpdateSetSelectedFileIfUserSelected() As Boolean
        Get
            Return bUpdateIfUserSelected
        End Get
        Set(ByVal value As Boolean)
            bUpdateIfUserSelected = value
        End Set
    End Property

    '------------------------------------------------------------------------------
    ' Category: ValidPath Required?
    '------------------------------------------------------------------------------
    <System.ComponentModel.Description("ValidPath Required?"), _
     System.ComponentModel.Category("UserDefined Settings")> _
    Public Property ValidPathRequired() As Boolean
        Get
            Return _bValidPathRequired
        End Get
        Set(ByVal value As Boolean)
            _bValidPathRequired = value
        End Set
    End Property

    '------------------------------------------------------------------------------
    ' Category: Selected Filename
    '------------------------------------------------------------------------------
    Public WriteOnly Property CheckAndSetSelectedFile() As String
        Set(ByVal value As String)
            ' And binds tighter than Or, so this reads (flag And userSelected) Or Not
            ' userSelected: a code-set path applies when the user has not picked a file, or has
            ' and the update flag is on.
            If bUpdateIfUserSelected And bUserSelected Or bUserSelected = False Then
                'now check if it is a valid file. 
                'If so, update the selected file
                If _dCheckValidFile IsNot Nothing Then
                    ' A rejected path leaves the previous path and validity as they were.
                    If _dCheckValidFile.Invoke(value) Then
                        _strSelectedFilePath = value
                        _bValidSelection = True
                    End If
                Else
                    ' checkValidFilepath also writes the existence result into _bValidSelection,
                    ' so a missing file stored by the next branch is kept with validity False.
                    If checkValidFilepath(value) Then
                        _strSelectedFilePath = value
                    ElseIf ValidPathRequired = False Then
                        _strSelectedFilePath = value
                    End If
                End If
                ' The folder of whatever path is now stored becomes the next dialog start folder;
                ' an empty path leaves it unchanged.
                doRememberPath(_strSelectedFilePath)
                doRefreshValidity()
            End If
        End Set
    End Property
    '------------------------------------------------------------------------------
    ' Category: Selected Filename
    '------------------------------------------------------------------------------
    <System.ComponentModel.Category("UserDefined Settings"), _
     System.ComponentModel.Description("Selected path to file")> _
    Public ReadOnly Property SelectedFilePath() As String
        Get
            ' Example: a missing file set with ValidPathRequired False is returned as is; with
            ' True the result is an empty string.
            If ValidSelection Then
                Return _strSelectedFilePath
            Else
                If ValidPathRequired = False Then
                    Return _strSelectedFilePath
                Else
                    Return ""
                End If
            End If
        End Get
    End Property

    '------------------------------------------------------------------------------
    ' Category: FileExtension
    '------------------------------------------------------------------------------
    <System.ComponentModel.Category("UserDefined Settings"), _
     System.ComponentModel.Description("File extension")> _
    Public Property FileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal Value As String)
            ' Strips every star and dot, e.g. "*.dorterio" becomes "dorterio", and "tar.gz" would become
            ' "targz".
            _strFileExtension = Value.Replace("*", "").Replace(".", "")
        End Set
    End Property

    '------------------------------------------------------------------------------
    ' Category: FileExtensionDescription
    '------------------------------------------------------------------------------
    <System.ComponentModel.Category("UserDefined Settings"), _
     System.ComponentModel.Description("Desription of file format")> _
    Public Property FileExtensionDescription() As String
        Get
            Return _strFileExtensionDescription
        End Get
        Set(ByVal Value As String)
            _strFileExtensionDescription = Value
        End Set
    End Property

    '------------------------------------------------------------------------------
    ' BackColor Property
    '------------------------------------------------------------------------------
    <System.ComponentModel.Description("Color of the button"), _
     System.ComponentModel.Category("UserDefined Settings"), _
     System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White")> _
    Public Property _ButtonColor() As System.Drawing.Color
        Get
            Return colButton
        End Get
        Set(ByVal value As System.Drawing.Color)
            colButton = value
            btnChooseFile.BackColor = colButton
            ' Forces a repaint so the new button color is drawn right away.
            Me.Invalidate()   'need to redraw
        End Set
    End Property
    ''' <summary>
    ''' Matches the DefaultValue White above, so the designer only writes out other colors.
    ''' </summary>
    Private colButton As Drawing.Color = Drawing.Color.White

    '------------------------------------------------------------------------------
    ' Category: Button Text
    '------------------------------------------------------------------------------
    <System.ComponentModel.Category("UserDefined Settings"), _
     System.ComponentModel.Description("Button Text")> _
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

#Region "GUI Related"
    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Example: control width 300 and button width 100 place the button at X 198, give the text
        ' box width 193 after the 7 pixel indent, and put the picture box's right edge on the
        ' button's right edge.
        btnChooseFile.Location = New System.Drawing.Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Me.Width - btnChooseFile.Width - C_CONTROLINDENT
        pbValidSelection.Location = New System.Drawing.Point( _
            btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, _
             pbValidSelection.Location.Y)
    End Sub
    Private Const C_CONTROLINDENT As Integer = 7

    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        ' Cleared before the dialog opens so ValidSelection reads False while it is showing; the
        ' stored path is still kept for use as the default file name.
        _bValidSelection = False
        doChooseFileOpen()
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub
#End Region

#Region "Path Procedures"
    ''' <summary>
    ''' Empties the selection and redraws, but raises no ValidSelectionEvent and leaves
    ''' bUserSelected and the remembered folder alone.
    ''' </summary>
    Public Sub clearPath()
        _strSelectedFilePath = ""
        _bValidSelection = False
        updateValidityIndicator()
    End Sub
    ''' <summary>
    ''' With ValidPathRequired True an invalid path shows as empty text, since the box is filled
    ''' from SelectedFilePath rather than the stored field.
    ''' </summary>
    Private Sub updateValidityIndicator()
        If Me.ValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        'set filepath text as well
        setGUIFilePath(SelectedFilePath)
    End Sub
    Private Sub doRefreshValidity()
        updateValidityIndicator()
        ' The indicator and text are updated before the event so handlers find the control already
        ' showing the new state.
        RaiseEvent ValidSelectionEvent(Me.ValidSelection)
    End Sub
    Private Sub setGUIFilePath(ByVal strFilePath As String)
        ' The ellipsis is placed inside the path so it fits the text box width as it is at the
        ' time of the call.
        tbFilePath.Text = doShortenToElipsisString(strFilePath,
            tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub
    Public Sub doChooseFileOpen()
        ' An empty string means start in the remembered folder and preselect the previous file
        ' name.
        doChooseFileOpen("")
    End Sub

    Public Sub doChooseFileOpen(ByVal strInitialDirectory As String)

        If _dFileOpenDialogDelegate IsNot Nothing Then
            ' With a custom dialog, validity is file existence and _dCheckValidFile, if set.
            ' FileExists returns False for an empty or Nothing result.
            _strSelectedFilePath = _dFileOpenDialogDelegate.Invoke
            _bValidSelection = My.Computer.FileSystem.FileExists(_strSelectedFilePath) AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else

            If _frmOpenFileDialog Is Nothing Then
                _frmOpenFileDialog = New OpenFileDialog()
            End If

            With _frmOpenFileDialog
                ' Reset each run so a name left on the reused dialog is not offered unless set
                ' again below.
                .FileName = ""
                .CheckFileExists = True
                .CheckPathExists = True
                .AddExtension = True
                .Multiselect = False
                .RestoreDirectory = False
                ' With the defaults this gives "Garrovik differential parameter file
                ' (*.dorterio)|*.dorterio".
                .Filter = FileExtensionDescription & " (*." & FileExtension & ")|*." & FileExtension
                ' With AddExtension True, a name typed without an extension gets this one
                ' appended.
                .DefaultExt = FileExtension
                'if strinitialpath present, use that. Else, use the remembered folder
                If strInitialDirectory <> "" Then
                    ' A nonexistent directory is ignored, leaving whatever InitialDirectory the
                    ' reused dialog already had.
                    If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                        .InitialDirectory = strInitialDirectory
                    End If
                Else
                    If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                        .InitialDirectory = _strFolderPath
                    End If
                    Try
                        ' The click handler has already cleared _bValidSelection, so the stored
                        ' path is read, not SelectedFilePath.
                        ' GetFileName can throw on invalid path characters, hence the Try.
                        If _strSelectedFilePath <> "" Then
                            .FileName = System.IO.Path.GetFileName(_strSelectedFilePath)
                        End If
                    Catch ex As Exception
                    End Try
                End If

                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' Existence is checked again after OK; a missing file or a cancel empties the
                    ' path so no earlier selection survives.
                    If My.Computer.FileSystem.FileExists(.FileName) Then
                        _strSelectedFilePath = .FileName
                        If Not _dCheckValidFile Is Nothing Then
                            If _dCheckValidFile.Invoke(_strSelectedFilePath) Then
                                'is okay
                                _bValidSelection = True
                            Else
                                'not okay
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
            End With
        End If
        ' Runs for both the delegate and the dialog route; an empty result keeps the remembered
        ' folder.
        doRememberPath(_strSelectedFilePath)
        'if okay or aftertrying to replace with new path, update validity
        bUserSelected = (_strSelectedFilePath <> "")
        doRefreshValidity()
    End Sub
    ''' <summary>
    ''' FileInfo throws on malformed paths; the folder is then set empty, which fails the
    ''' DirectoryExists test so the next dialog gets no InitialDirectory from it.
    ''' </summary>
    Private Sub doRememberPath(ByVal strFilePath As String)
        Try
            If strFilePath <> "" Then
                Dim fo As New System.IO.FileInfo(strFilePath)
                ' E.g. "c:\data\a.dorterio" gives "c:\data".
                _strFolderPath = fo.DirectoryName
            End If
        Catch ex As Exception
            _strFolderPath = ""
        End Try
    End Sub
    ''' <summary>
    ''' Returns whether the file exists and stores the same result in _bValidSelection as a side
    ''' effect; a path FileInfo rejects counts as not existing.
    ''' </summary>
    Private Function checkValidFilepath(ByVal strFilePath As String) As Boolean
        Try
            Dim fi As New System.IO.FileInfo(strFilePath)
            _bValidSelection = fi.Exists
        Catch ex As Exception
            _bValidSelection = False
        End Try
        Return _bValidSelection
    End Function
    ''' <summary>
    ''' The shortened text comes from the ModifyString side effect of MeasureText, which rewrites
    ''' the string it is given; the measured size itself is discarded.
    ''' </summary>
    Private Shared Function doShortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Font, Optional ByVal oFormatFlags As System.Windows.Forms.TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        ' A separate copy is altered in place so the caller's string stays unchanged.
        Dim strShortenedString As String = String.Copy(strString)
        TextRenderer.MeasureText(strShortenedString, oFont, New System.Drawing.Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strShortenedString
    End Function
#End Region

    ''' <summary>
    ''' Caller-supplied chooser: returns the picked path, where an empty string or Nothing fails the
    ''' FileExists test and so counts as no valid selection.
    ''' </summary>
    Public Delegate Function delegateFileOpenDialog() As String
    ''' <summary>
    ''' Returns True when a path is acceptable; used by the dialog route and by
    ''' CheckAndSetSelectedFile.
    ''' </summary>
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean

    Private Sub EnhancedFileChooseDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
