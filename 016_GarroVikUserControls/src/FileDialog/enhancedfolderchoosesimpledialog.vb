' Provides a folder-picker control: a button opens either a caller-supplied delegate or a
' FolderBrowserDialog, and the result is stored in one FolderPathHandler that the path properties
' read and several setters replace while keeping its relative base directory. After a change,
' updateValidityIndicator shows a green or red image, a shortened path in the text box and the
' full path as a tooltip; refreshValidity does the same and also raises ValidSelectionEvent. A
' non-empty choice made through chooseFolder sets bUserSelected, after which
' CheckAndSetSelectedFolder ignores programmatic paths unless
' UpdateSetSelectedFolderIfUserSelected is true. The relative-path checkbox and ShowAsRelativePath
' keep each other in sync.
Imports System.ComponentModel
Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports GarroVik.Tools.Utilities

Namespace FileDialog

    Public Class EnhancedFolderChooseSimpleDialog
        Inherits System.Windows.Forms.UserControl

        Public Delegate Sub ValidSelectionEventEventHandler(ByVal bValid As Boolean)
        ''' <summary>
        ''' Raised only from refreshValidity, so from CheckAndSetSelectedFolder and chooseFolder,
        ''' including a cancelled dialog; property setters that call updateValidityIndicator
        ''' directly update the display without raising it.
        ''' </summary>
        Public Event ValidSelectionEvent As ValidSelectionEventEventHandler

        Dim _frmFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
        ''' <summary>
        ''' When a delegate is supplied, chooseFolder calls it instead of showing a
        ''' FolderBrowserDialog and takes its returned string as the new absolute path.
        ''' </summary>
        Public Delegate Function delegateFolderBrowserDialog(ByRef arFiles As FileInfo()) As String
        Dim _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog
        Dim _strDescription As String = "Please choose folder with parameter files..."
        ''' <summary>
        ''' Fallback path used by FolderSelectionStartupPath for missing folders and by clearPath.
        ''' </summary>
        Dim _strDefaultFolderPath As String = "c:\"
        Dim imgValid As Image = My.Resources.plain_green
        Dim imgNotValid As Image = My.Resources.plain_red
        ''' <summary>
        ''' Holds the current selection and its relative base directory; SelectedFolderPath,
        ''' FolderSelectionStartupPath and clearPath replace the instance, passing the old
        ''' ReleativeBaseDirectory into the new one.
        ''' </summary>
        Dim oFolderSelection As New FolderPathHandler(_strDefaultFolderPath)
        Dim _bConvertToRelativePath As Boolean = False
        Private _bShowRelativePathCheckbox As Boolean = False
        Const C_CONTROLINDENT As Int32 = 7
        Dim colButton As Color = Color.White
        Dim strTitle As String = "Please choose your target folder..."
        Dim _strButtonText As String = "Choose Folder..."
        ''' <summary>
        ''' Set by chooseFolder when the resulting path is non-empty; CheckAndSetSelectedFolder
        ''' checks it before accepting a programmatic path.
        ''' </summary>
        Dim bUserSelected As Boolean = False
        ''' <summary>
        ''' Re-entrancy guard for the choose button, so a second click cannot open another dialog
        ''' while one is being handled.
        ''' </summary>
        Dim bLock As Boolean = False
        Dim bDisposed As Boolean = False


        Public Sub New()
            MyBase.New()

            InitializeComponent()
        End Sub

        Public Sub New(ByVal strDescription As String)
            MyBase.New()

            InitializeComponent()
            Me.Description = strDescription
        End Sub

        Public Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog)
            MyBase.New()

            InitializeComponent()
            _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
        End Sub

        Public Sub New(ByVal frmFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog, ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String)
            MyBase.New()

            InitializeComponent()
            _frmFolderBrowserDialog = frmFolderBrowserDialog
            Me.Description = strDescription
            Me.FolderSelectionStartupPath = strFolderSelectionStartupPath
        End Sub

        Public Sub New(ByVal frmFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog, ByVal strDescription As String)
            MyBase.New()

            InitializeComponent()
            _frmFolderBrowserDialog = frmFolderBrowserDialog
            Me.Description = strDescription
        End Sub

        ' Destruktor wird aufgerufen, wenn nicht explizit dispose aufgerufen wird.
        ' Der Destruktor ist hier dann "Rueckfallebene", um ungenutzte Resourcen noch
        ' freizugeben.
        Protected Overrides Sub Finalize()
            ' cleaning code
            Dispose(False)
        End Sub

        Public Overloads Sub Dispose()
            ' Finalization is suppressed before cleanup, so after an explicit Dispose the
            ' finalizer's Dispose(False) does not run as well.
            GC.SuppressFinalize(Me)
            Dispose(True)
        End Sub

        Private Sub EnhancedFolderChooseDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        End Sub

        <Description("Title"), Category("UserDefined Settings")>
        Public Property Title As String
            Set(ByVal value As String)
                strTitle = value
                lblTitle.Text = strTitle
            End Set
            Get
                Return strTitle
            End Get
        End Property

        <Browsable(False)>
        Public ReadOnly Property ValidSelection As Boolean
            Get
                ' Validity is decided by the handler's CheckValidity; the control only maps the
                ' result to the indicator image and the event.
                Return _
                       oFolderSelection.CheckValidity(Nothing)
            End Get
        End Property

        <Description("Update SelectedFolder set via property when folder selected by user, too?"),
         Category("UserDefined Settings")>
        Public Property UpdateSetSelectedFolderIfUserSelected As Boolean

        <Description("ValidPath Required?"), Category("UserDefined Settings")>
        Public Property ValidPathRequired As Boolean

        <Description("Show as Relative Path?"), Category("UserDefined Settings")>
        Public Property ShowAsRelativePath As Boolean
            Set(ByVal value As Boolean)
                _bConvertToRelativePath = value
                ' Only writes the checkbox when it differs; cbRelativePath_CheckedChanged does the
                ' same in the other direction, so the two updates stop after one round instead of
                ' looping.
                If (_bConvertToRelativePath <> cbRelativePath.Checked) Then
                    cbRelativePath.Checked = _bConvertToRelativePath
                End If
                updateValidityIndicator()
            End Set
            Get
                Return _bConvertToRelativePath
            End Get
        End Property

        <Description("Show Convert to Relative Path Checkbox"), Category("UserDefined Settings")>
        Public Property ShowRelativePathCheckbox As Boolean
            Get
                Return _bShowRelativePathCheckbox
            End Get
            Set(ByVal Value As Boolean)
                _bShowRelativePathCheckbox = Value
                cbRelativePath.Visible = Value
            End Set
        End Property

        <Description(
             "Convert Selected Path to Path Relative to this folder if corresponding checkbox is set"),
         Category("UserDefined Settings")>
        Public Property ConvertToRelativePathBaseFolder As String
            Set(ByVal value As String)
                Try
                    ' A non-empty value is made absolute against the current working directory; an
                    ' empty string or Nothing is stored as given. If GetFullPath throws, for
                    ' example on invalid characters, the base directory stays unchanged.
                    If (value <> String.Empty) Then value = Path.GetFullPath(value)
                    oFolderSelection.ReleativeBaseDirectory = value
                Catch ex As Exception
                End Try
            End Set
            Get
                Return oFolderSelection.ReleativeBaseDirectory
            End Get
        End Property

        Public WriteOnly Property CheckAndSetSelectedFolder As String
            Set(ByVal value As String)
                ' Accepts the value when the user has not chosen a folder yet, or when updates
                ' after a user choice are explicitly allowed; otherwise the value is ignored.
                If (UpdateSetSelectedFolderIfUserSelected And bUserSelected) Or (Not bUserSelected) Then
                    ' With ValidPathRequired, the value is tried on this separate handler built
                    ' from the current one, so an invalid path never reaches oFolderSelection.
                    Dim oCheckFolder As FolderPathHandler = New FolderPathHandler(oFolderSelection)
                    If (Not ValidPathRequired) Then
                        oFolderSelection.Path = value
                    Else
                        oCheckFolder.Path = value
                        If (oCheckFolder.CheckValidity(Nothing)) Then
                            oFolderSelection.Path = value
                        End If
                    End If
                    ' Runs even when a required-valid path was rejected, so listeners always
                    ' receive the current validity after a set attempt.
                    refreshValidity()
                Else
                    ' User allready selected a value. We're not allowed to set selected folder via property
                End If
            End Set
        End Property

        <Description("Selected folder path"), Category("UserDefined Settings")>
        Public Property SelectedFolderPath As String
            Get
                Return oFolderSelection.Path
            End Get
            Private Set(ByVal strNewFileName As String)
                oFolderSelection = New FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, strNewFileName)
                updateValidityIndicator()
            End Set
        End Property

        <Description("Description for dialog"), Category("UserDefined Settings")>
        Public Property Description As String
            Get
                Return _strDescription
            End Get
            Set(ByVal value As String)
                _strDescription = value
            End Set
        End Property

        ''' <summary>
        ''' Reads the same path as SelectedFolderPath; the setter only accepts a folder that exists,
        ''' otherwise the selection falls back to the default path.
        ''' </summary>
        <Description("Selected folder at startup"), Category("UserDefined Settings")>
        Public Property FolderSelectionStartupPath As String
            Get
                Return oFolderSelection.Path
            End Get
            Set(ByVal value As String)
                If My.Computer.FileSystem.DirectoryExists(value) Then
                    oFolderSelection = New FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, value)
                Else
                    oFolderSelection = New FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, _strDefaultFolderPath)
                End If
                updateValidityIndicator()
            End Set
        End Property


        <Description("Color of the button"), Category("UserDefined Settings"),
         System.ComponentModel.DefaultValue(GetType(Color), "White")>
        Public Property _BorderColor As Color
            Get
                Return Me.colButton
            End Get
            Set(ByVal value As Color)
                Me.colButton = value
                Me.btnChooseFolder.BackColor = Me.colButton
                Me.Invalidate()
            End Set
        End Property

        <Description("Button Text"), Category("UserDefined Settings")>
        Public Property ButtonText As String
            Get
                Return _strButtonText
            End Get
            Set(ByVal value As String)
                _strButtonText = value
                btnChooseFolder.Text = _strButtonText
            End Set
        End Property


        Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As System.Object,
                                                    ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
            ' The button stays right-aligned with a 2-pixel margin: for Width 300 and button width
            ' 80, X becomes 218 and its right edge 298.
            btnChooseFolder.Location = New Point(Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
            ' Simplifies to the button's right edge minus the text box's X, so the text box ends
            ' at the same right edge; with the numbers above and X = 7 the width is 291.
            tbFilePath.Width = Me.Width - tbFilePath.Location.X - (Me.Width - (btnChooseFolder.Location.X + btnChooseFolder.Width))
            ' The validity image is placed so its right edge also lines up with the button's right
            ' edge.
            pbValidSelection.Location = New Point((btnChooseFolder.Location.X + btnChooseFolder.Width) - pbValidSelection.Width, pbValidSelection.Location.Y)
        End Sub

        Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles btnChooseFolder.Click
            If Not bLock Then
                bLock = True
                ' Finally releases the lock even if chooseFolder throws, so the button cannot stay
                ' disabled.
                Try
                    chooseFolder()
                Finally
                    bLock = False

                End Try
            End If


        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
            MyBase.OnSizeChanged(e)
        End Sub

        Private Sub cbRelativePath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles cbRelativePath.CheckedChanged
            ' Guard against feedback with the ShowAsRelativePath setter, which sets the checkbox
            ' back.
            If (Me.ShowAsRelativePath <> cbRelativePath.Checked) Then
                Me.ShowAsRelativePath = cbRelativePath.Checked
            End If
            ' Reassigns the current path to refresh the display and raise ValidSelectionEvent;
            ' after a user choice this only happens when UpdateSetSelectedFolderIfUserSelected is
            ' set.
            Me.CheckAndSetSelectedFolder = Me.SelectedFolderPath
        End Sub

        Public Sub clearPath()
            ' Resets to the default folder, not to an empty path; bUserSelected is left unchanged
            ' and no event is raised.
            oFolderSelection = New FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, _strDefaultFolderPath)
            updateValidityIndicator()
        End Sub

        ''' <summary>
        ''' Returns the validity it displayed so refreshValidity can pass the same value to the
        ''' event without checking again.
        ''' </summary>
        Private Function updateValidityIndicator() As Boolean
            Dim bValid As Boolean = Me.ValidSelection
            If (bValid) Then
                pbValidSelection.Image = imgValid
            Else
                pbValidSelection.Image = imgNotValid
            End If

            setGUIFilePath(SelectedFolderPath)
            ' Existing tooltips are removed first, so an empty path leaves the text box without a
            ' stale tooltip.
            ttNameToolTip.RemoveAll()
            If (SelectedFolderPath <> "") Then ttNameToolTip.SetToolTip(tbFilePath, SelectedFolderPath)
            Return bValid
        End Function


        Private Sub refreshValidity()
            Dim bValid As Boolean = updateValidityIndicator()

            RaiseEvent ValidSelectionEvent(bValid)

        End Sub

        Private Sub setGUIFilePath(ByVal strFilePath As String)
            ' Width \ 6 is integer division giving an approximate character budget at about 6
            ' pixels per character, for example 291 \ 6 = 48; the full path stays available in the
            ' tooltip.
            tbFilePath.Text = PathHandler.shortenToElipsisString(strFilePath, tbFilePath.Width \ 6, 0.35, "..")
        End Sub

        Public Sub chooseFolder()
            ' Opens the picker at the current selection's absolute path.
            Call chooseFolder(oFolderSelection.AbsolutePath)
        End Sub

        Public Sub chooseFolder(ByVal strInitialDirectory As String)
            ' An empty array is handed to the delegate by reference; only the delegate's returned
            ' string is used here.
            Dim arFiles As FileInfo() = New FileInfo() {}
            If (_dFolderBrowserDialogDelegate IsNot Nothing) Then
                ' The path type is set to absolute before the new path is assigned, and the
                ' delegate's result is taken without an existence check.
                oFolderSelection.PathType = PathHandler.EPathType.ABSOLUTE
                oFolderSelection.Path = _dFolderBrowserDialogDelegate.Invoke(arFiles)
            Else
                ' The dialog is created lazily and then reused, so a later call starts from its
                ' previous SelectedPath when no initial folder exists.
                If (_frmFolderBrowserDialog Is Nothing) Then _frmFolderBrowserDialog = New FolderBrowserDialog


                _frmFolderBrowserDialog.Description = Me.Description
                _frmFolderBrowserDialog.ShowNewFolderButton = False
                _frmFolderBrowserDialog.RootFolder = Environment.SpecialFolder.Desktop

                ' Start folder preference: the given directory if it exists, else the current
                ' selection if it exists, else whatever the dialog already holds.
                If (strInitialDirectory <> "") AndAlso
                   My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmFolderBrowserDialog.SelectedPath = strInitialDirectory
                ElseIf My.Computer.FileSystem.DirectoryExists(oFolderSelection.AbsolutePath) Then
                    _frmFolderBrowserDialog.SelectedPath = oFolderSelection.AbsolutePath

                End If

                Dim resDialogResult As DialogResult = _frmFolderBrowserDialog.ShowDialog()

                If (resDialogResult = System.Windows.Forms.DialogResult.OK) Then
                    ' "user file(s) selected with ok"
                    If (My.Computer.FileSystem.DirectoryExists(_frmFolderBrowserDialog.SelectedPath)) Then
                        oFolderSelection.PathType = PathHandler.EPathType.ABSOLUTE
                        oFolderSelection.Path = _frmFolderBrowserDialog.SelectedPath
                    Else
                        ' A folder that no longer exists clears the path.
                        oFolderSelection.Path = ""
                    End If
                Else
                    ' "user cancled file selection": the previous selection is kept
                    refreshValidity()
                    ' Leaves without touching bUserSelected, so a cancel neither counts as a user
                    ' choice nor clears an earlier one.
                    Exit Sub
                End If
            End If
            ' An empty result, such as from a delegate returning "", resets bUserSelected and so
            ' allows programmatic paths again.
            bUserSelected = (oFolderSelection.Path <> "")
            refreshValidity()
        End Sub
    End Class

End Namespace
