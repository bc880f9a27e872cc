' A Windows Forms user control that lets the user pick a folder. It shows the path shortened in a
' text box, with a green or red picture for validity, and can show the path relative to a base
' folder. All path state lives in one FolderPathHandler, oFolderSelection. Setters and
' chooseFolder replace or edit that handler, then call updateValidityIndicator to redraw;
' refreshValidity does the same and also raises ValidSelectionEvent. A folder comes either from a
' delegate the caller supplies or from a FolderBrowserDialog. bUserSelected records that the user
' picked a folder, so CheckAndSetSelectedFolder stops overwriting it unless
' UpdateSetSelectedFolderIfUserSelected is set.
Imports System.ComponentModel

Namespace FileDialog
Public Class EnhancedFolderChooseSimpleDialogV
    Private _frmFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Private _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog
    Private _strDescription As String = "Please choose folder with parameter files..."
    ''' <summary>
    ''' Fallback folder: clearPath uses it, FolderSelectionStartupPath uses it when the requested
    ''' folder does not exist, and the handler is seeded with it at construction.
    ''' </summary>
    Private _strDefaultFolderPath As String = "c:\"
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red

    ''' <summary>
    ''' The one holder of the selected path, its relative base and its path type. Several members
    ''' replace this instance outright rather than editing it, so code must not keep a reference to
    ''' it.
    ''' </summary>
    Private oFolderSelection As New Tools.Utilities.FolderPathHandler(_strDefaultFolderPath)
    Private _bConvertToRelativePath As Boolean = False
    Private _bShowRelativePathCheckbox As Boolean = False

    Private Const C_CONTROLINDENT As Integer = 7

    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose your target folder..."
    Private _strButtonText As String = "Choose Folder..."
    ''' <summary>
    ''' True after chooseFolder ends with a non-empty path; CheckAndSetSelectedFolder checks it
    ''' before overwriting the user's choice.
    ''' </summary>
    Private bUserSelected As Boolean = False
    ''' <summary>
    ''' Guards the choose button against re-entry while a dialog is open.
    ''' </summary>
    Private bLock As Boolean = False

    Public Delegate Sub ValidSelectionEventEventHandler(bValid As Boolean)
    Public Event ValidSelectionEvent As ValidSelectionEventEventHandler

    Private bDisposed As Boolean = False

    ''' <summary>
    ''' The delegate returns the chosen folder as a string; chooseFolder passes it an empty FileInfo
    ''' array by reference.
    ''' </summary>
    Public Delegate Function delegateFolderBrowserDialog(ByRef arFiles() As System.IO.FileInfo) As String

    Public Sub New()

        Me.InitializeComponent()
    End Sub

    Public Sub New(strDescription As String)
        Me.New()
        Me.Description = strDescription
    End Sub

    Public Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog)
        Me.New()

        _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
    End Sub

    ''' <summary>
    ''' Description is set before FolderSelectionStartupPath, and the startup setter rebuilds the
    ''' handler, so a folder that does not exist here ends up as the default "c:\".
    ''' </summary>
    Public Sub New(frmFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog, strDescription As String, strFolderSelectionStartupPath As String)
        Me.New()
        '
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.Description = strDescription
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath
    End Sub

    Public Sub New(frmFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog, strDescription As String)
        Me.New()
        '
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.Description = strDescription
    End Sub

    ''' <summary>
    ''' Finalize and Dispose both route to Dispose(Boolean); Dispose suppresses finalization first
    ''' so the finalizer does not run the cleanup a second time.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Try
            Dispose(False)
        Finally
            MyBase.Finalize()
        End Try
    End Sub

    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub

    Private Sub EnhancedFolderChooseDialog_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

    End Sub

    <Category("UserDefined Settings")> _
    <Description("Title")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set
    End Property

    <Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            ' Validity is recomputed from the handler on every read rather than cached, so it
            ' follows the current path.
            Return oFolderSelection.CheckValidity(Nothing)
        End Get
    End Property

    Private _UpdateSetSelectedFolderIfUserSelected As Boolean
    <Category("UserDefined Settings")> _
    <Description("Update SelectedFolder set via property when folder selected by user, too?")> _
    Public Property UpdateSetSelectedFolderIfUserSelected As Boolean
        Get
            Return _UpdateSetSelectedFolderIfUserSelected
        End Get
        Set(value As Boolean)
            _UpdateSetSelectedFolderIfUserSelected = value
        End Set
    End Property

    Private _ValidPathRequired As Boolean
    <Category("UserDefined Settings")> _
    <Description("ValidPath Required?")> _
    Public Property ValidPathRequired As Boolean
        Get
            Return _ValidPathRequired
        End Get
        Set(value As Boolean)
            _ValidPathRequired = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Show as Relative Path?")> _
    Public Property ShowAsRelativePath() As Boolean
        Get
            Return _bConvertToRelativePath
        End Get
        Set(value As Boolean)
            _bConvertToRelativePath = value
            ' Comparing first stops the checkbox and the property from bouncing: setting Checked
            ' fires cbRelativePath_CheckedChanged, which finds both values equal and does not set
            ' the property back.
            If _bConvertToRelativePath <> cbRelativePath.Checked Then cbRelativePath.Checked = _bConvertToRelativePath
            updateValidityIndicator()
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Show Convert to Relative Path Checkbox")> _
    Public Property ShowRelativePathCheckbox() As Boolean
        Get
            Return _bShowRelativePathCheckbox
        End Get
        Set(value As Boolean)
            _bShowRelativePathCheckbox = value
            cbRelativePath.Visible = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set")> _
    Public Property ConvertToRelativePathBaseFolder() As String
        Get
            Return oFolderSelection.ReleativeBaseDirectory
        End Get
        Set(value As String)
            Try
                ' A relative value is resolved against the process's current directory. An empty
                ' value, or Nothing (which VB compares equal to ""), is stored unchanged. A path
                ' that GetFullPath rejects is dropped silently and the old base stays.
                If value <> String.Empty Then value = System.IO.Path.GetFullPath(value)
                oFolderSelection.ReleativeBaseDirectory = value
            Catch exWS As Exception
                'nothing to do
            End Try
        End Set
    End Property

    Public WriteOnly Property CheckAndSetSelectedFolder() As String
        Set(value As String)
            ' The value is applied when the user has not picked a folder, or when they have and
            ' UpdateSetSelectedFolderIfUserSelected allows overwriting; only a user pick with that
            ' flag off blocks it.
            If (UpdateSetSelectedFolderIfUserSelected And bUserSelected) Or Not bUserSelected Then
                ' With ValidPathRequired, the value is first tried on a copy built from the
                ' current handler, so an invalid path never reaches oFolderSelection; without that
                ' flag the value is taken as is.
                Dim oTestFolderSelection As Tools.Utilities.FolderPathHandler = New GarroVik.Tools.Utilities.FolderPathHandler(oFolderSelection)
                If ValidPathRequired = False Then
                    oFolderSelection.Path = value
                Else
                    oTestFolderSelection.Path = value
                    If oTestFolderSelection.CheckValidity(Nothing) Then
                        oFolderSelection.Path = value
                    End If
                End If
                ' Unlike the other setters, this raises ValidSelectionEvent even when the value
                ' was rejected, and then reports the unchanged selection.
                refreshValidity()
            End If
        End Set
    End Property

    ' WORKAROUND: strip out Setter in order to protect folder setting on
    ' interior of class 
    <Category("UserDefined Settings")> _
    <Description("Selected folder path")> _
    Public Property SelectedFolderPath() As String
        Get
            Return oFolderSelection.Path
        End Get
        Private Set(ByVal value As String)
            ' Rebuilds the handler from the current relative base and the new path, then redraws
            ' without raising the event.
            oFolderSelection = New Tools.Utilities.FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, value)
            updateValidityIndicator()
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Description for dialog")> _
    Public Property Description() As String
        Get
            Return _strDescription
        End Get
        Set(value As String)
            _strDescription = value
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Selected folder at startup")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return oFolderSelection.Path
        End Get
        Set(value As String)
            ' A missing folder falls back to the default "c:\". Either way the whole handler is
            ' replaced, carrying ReleativeBaseDirectory over, and the indicator is refreshed.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                oFolderSelection = New Tools.Utilities.FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, value)
            Else
                oFolderSelection = New Tools.Utilities.FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, _strDefaultFolderPath)
            End If
            updateValidityIndicator()
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Color of the button")> _
    <DefaultValue(GetType(Color), "White")> _
    Public Property _BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(value As Color)
            colButton = value
            btnChooseFolder.BackColor = colButton
            Me.Invalidate()
        End Set
    End Property

    <Category("UserDefined Settings")> _
    <Description("Button Text")> _
    Public Property ButtonText() As String
        Get
            Return _strButtonText
        End Get
        Set(value As String)
            _strButtonText = value
            btnChooseFolder.Text = _strButtonText
        End Set
    End Property

    Private Sub EnhancedFileChooseDialog_Layout(sender As Object, e As LayoutEventArgs) Handles Me.Layout
        ' Example for Width 300 and a button 80 wide: button X = 300 - 80 - 2 = 218. The text box
        ' width works out to 218 + 80 - its own X, so its right edge lands at 298, the same as the
        ' button's. The picture box is right-aligned to that same edge.
        btnChooseFolder.Location = New System.Drawing.Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
        tbFilePath.Width = Me.Width - tbFilePath.Location.X - (Me.Width - (btnChooseFolder.Location.X + btnChooseFolder.Width))

        pbValidSelection.Location = New System.Drawing.Point(btnChooseFolder.Location.X + btnChooseFolder.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    Private Sub btnChooseFile_Click(sender As System.Object, e As System.EventArgs) Handles btnChooseFolder.Click
        ' A second click while the dialog is open is ignored; Finally clears the lock even when
        ' chooseFolder throws.
        If Not bLock Then
            bLock = True
            Try
                chooseFolder()
            Finally
                bLock = False
            End Try
        End If
    End Sub

    Protected Overrides Sub OnSizeChanged(e As EventArgs)

        MyBase.OnSizeChanged(e)
    End Sub

    Private Sub cbRelativePath_CheckedChanged(sender As Object, e As EventArgs) Handles cbRelativePath.CheckedChanged
        ' Syncs the property only on a real change. The current path is then pushed back through
        ' CheckAndSetSelectedFolder, so the display is redrawn in the new form and
        ' ValidSelectionEvent fires.
        If ShowAsRelativePath <> cbRelativePath.Checked Then
            ShowAsRelativePath = cbRelativePath.Checked
        End If
        CheckAndSetSelectedFolder = SelectedFolderPath
    End Sub

    Public Sub clearPath()
        ' Keeps the relative base but resets the path to the default folder; this does not raise
        ' ValidSelectionEvent.
        oFolderSelection = New Tools.Utilities.FolderPathHandler(oFolderSelection.ReleativeBaseDirectory, _strDefaultFolderPath)
        updateValidityIndicator()
    End Sub

    Private Function updateValidityIndicator() As Boolean
        Dim bIsValidSelection As Boolean
        bIsValidSelection = Me.ValidSelection
        If bIsValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        setGUIFilePath(SelectedFolderPath)
        ' Tooltips are cleared first so an empty path leaves no stale tooltip; a non-empty path
        ' shows in full, unshortened, in the tooltip.
        ttNameToolTip.RemoveAll()
        If SelectedFolderPath <> "" Then
            ttNameToolTip.SetToolTip(Me.tbFilePath, SelectedFolderPath)
        End If

        ' refreshValidity uses this return value for the event, so the event reports what the
        ' indicator shows.
        Return bIsValidSelection
    End Function

    Private Sub refreshValidity()
        Dim bIsValid As Boolean
        bIsValid = updateValidityIndicator()

        RaiseEvent ValidSelectionEvent(bIsValid)
    End Sub

    Private Sub setGUIFilePath(ByVal strFilePath As String)
        ' Width in pixels divided by 6 with integer division sets the character budget; for
        ' example, a 291-pixel box allows 48.
        tbFilePath.Text = Tools.Utilities.PathHandler.shortenToElipsisString(strFilePath, tbFilePath.Width \ 6, 0.35, "..")
    End Sub

    Public Sub chooseFolder()
        ' Opens the dialog at the current absolute path.
        chooseFolder(oFolderSelection.AbsolutePath)
    End Sub

    Public Sub chooseFolder(strInitialDirectory As String)
        Dim arFiles() As System.IO.FileInfo = {}

        If (_dFolderBrowserDialogDelegate IsNot Nothing) Then
            ' The delegate's string is stored as an absolute path as returned; this branch makes
            ' no existence check.
            oFolderSelection.PathType = Tools.Utilities.PathHandler.EPathType.ABSOLUTE
            oFolderSelection.Path = _dFolderBrowserDialogDelegate(arFiles)

        Else
            ' A dialog passed to the constructor is reused; otherwise one is created on first use
            ' and kept for later calls.
            If _frmFolderBrowserDialog Is Nothing Then
                _frmFolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
            End If

            _frmFolderBrowserDialog.Description = Description
            _frmFolderBrowserDialog.ShowNewFolderButton = False
            _frmFolderBrowserDialog.RootFolder = Environment.SpecialFolder.Desktop

            ' Order of choice for the starting folder: the argument if it exists, then the current
            ' absolute path if it exists, otherwise whatever SelectedPath the dialog already
            ' holds.
            If strInitialDirectory <> "" AndAlso My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                _frmFolderBrowserDialog.SelectedPath = strInitialDirectory
            ElseIf My.Computer.FileSystem.DirectoryExists(oFolderSelection.AbsolutePath) Then
                _frmFolderBrowserDialog.SelectedPath = oFolderSelection.AbsolutePath
            End If

            ' Picking a folder that no longer exists clears the path; cancelling keeps the
            ' previous selection.
            If _frmFolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
                If My.Computer.FileSystem.DirectoryExists(_frmFolderBrowserDialog.SelectedPath) Then
                    oFolderSelection.PathType = Tools.Utilities.PathHandler.EPathType.ABSOLUTE
                    oFolderSelection.Path = _frmFolderBrowserDialog.SelectedPath
                Else
                    oFolderSelection.Path = ""
                End If
            Else
                ' Cancelling still refreshes the indicator and raises the event, but leaves
                ' bUserSelected untouched.
                refreshValidity()
                Exit Sub
            End If
        End If
        ' An empty path resets bUserSelected, so CheckAndSetSelectedFolder may overwrite the path
        ' again.
        bUserSelected = (oFolderSelection.Path <> "")
        refreshValidity()
    End Sub
End Class
End Namespace
