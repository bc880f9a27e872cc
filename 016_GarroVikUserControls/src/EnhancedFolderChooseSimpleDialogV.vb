' Lets the user pick a folder, shows the chosen path in a text box shortened with a path ellipsis,
' and shows a green or red picture for whether that folder exists. A button click runs
' doChooseFolder, which gets a path from a caller-supplied delegate or else from a
' FolderBrowserDialog, checks it with checkValidFilepath, then calls doRefreshValidity to update
' the picture and text and raise ValidSelectionEvent. checkValidFilepath also writes the shared
' _bValidSelection flag, so it must run before doRefreshValidity reads that flag. Host code can
' also set the path through CheckAndSetSelectedFolder, which the bUserSelected flag can block once
' the user has picked a folder.
Imports System.IO

Public Class EnhancedFolderChooseSimpleDialogV

    'ctor1
    Public Sub New()
        InitializeComponent()

    End Sub


    'ctor I
    'Description
    Public Sub New(ByVal strDescription As String)

        InitializeComponent()
        Me.Description = strDescription

    End Sub

    'ctor II
    Public Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog)

        InitializeComponent()
        ' When set, doChooseFolder calls this delegate instead of showing any FolderBrowserDialog.
        _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate

    End Sub


    'ctor V
    'FolderBrowserDialog, Description and SelectedFolder
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String)

        InitializeComponent()
        ' A dialog passed in here is reused by doChooseFolder, which overwrites its Description,
        ' RootFolder, SelectedPath and ShowNewFolderButton before each display.
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.Description = strDescription
        ' Goes through the property setter, so a folder that does not exist is replaced by the
        ' default path.
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath

    End Sub

    'ctor IV
    'FolderBrowserDialog and Description
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strDescription As String)

        InitializeComponent()
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.Description = strDescription

    End Sub

    '###############################################################################################
    '########################################################################### FAM
    Private _frmFolderBrowserDialog As FolderBrowserDialog
    Private _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog
    Private _strDescription As String = "Please choose folder with parameter files..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Holds the current path even when it is not valid; SelectedBaseFolder decides whether it is
    ''' exposed.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' Written only by checkValidFilepath and by the button click, and read by doRefreshValidity to
    ''' choose the picture.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red
    Private _bValidPathRequired As Boolean = True

    Private Const C_CONTROLINDENT As Integer = 7


    Public Event ValidSelectionEvent As ValidSelectionEventEventHandler
    Delegate Sub ValidSelectionEventEventHandler(ByVal bValid As Boolean)


    ''' <summary>
    ''' Callers of doChooseFolder pass an empty FileInfo array by reference and use only the
    ''' returned string as the chosen folder; an empty or null return counts as no selection.
    ''' </summary>
    Delegate Function delegateFolderBrowserDialog(ByRef arFiles() As FileInfo) As String

    Private colButton As Color = Color.White


    '###############################################################################################
    Private strTitle As String = "Please choose your target folder..."
    <System.ComponentModel.Description("Title"), _
 System.ComponentModel.Category("UserDefined Settings")> _
Public Property Title As String

        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set

    End Property

    '###############################################################################################
    Private _strButtonText As String = "Choose Folder..."

    <System.ComponentModel.Description("Button Text"), _
    System.ComponentModel.Category("UserDefined Settings")> _
Public Property ButtonText As String

        Get
            Return _strButtonText
        End Get
        Set(ByVal value As String)
            _strButtonText = value
            btnChooseFolder.Text = _strButtonText
        End Set

    End Property


    '###############################################################################################
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection As Boolean

        Get
            Return _bValidSelection
        End Get

    End Property

    '###############################################################################################
    Private bUserSelected As Boolean = False
    Private bUpdateIfUserSelected As Boolean = False
    <System.ComponentModel.Description("Update SelectedFolder set via property when folder selected by user, too?"), _
    System.ComponentModel.Category("UserDefined Settings")> _
Public Property UpdateSetSelectedFolderIfUserSelected As Boolean

        Get
            Return bUpdateIfUserSelected
        End Get
        Set(ByVal value As Boolean)
            bUpdateIfUserSelected = value
        End Set
    End Property

    '###############################################################################################

    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("ValidPath Required?")> _
    Public Property ValidPathRequired As Boolean

        Get
            Return _bValidPathRequired
        End Get
        Set(ByVal value As Boolean)
            _bValidPathRequired = value
        End Set

    End Property

    '###############################################################################################
    Public WriteOnly Property CheckAndSetSelectedFolder As String

        Set(ByVal strNewFolder As String)

            ' And binds tighter than Or, so this runs when the user has not chosen a folder yet,
            ' or when the user has chosen one and UpdateSetSelectedFolderIfUserSelected is True.
            If bUpdateIfUserSelected And bUserSelected Or Not bUserSelected Then

                ' checkValidFilepath also sets _bValidSelection, so a non-existent folder marks
                ' the selection invalid even when ValidPathRequired keeps the old path.
                If checkValidFilepath(strNewFolder) Then
                    _strFolderPath = strNewFolder
                Else
                    If ValidPathRequired = False Then
                        _strFolderPath = strNewFolder
                    End If
                End If

                doRefreshValidity()

            End If

        End Set

    End Property

    '###############################################################################################
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected base folder")> _
Public ReadOnly Property SelectedBaseFolder As String

        Get
            ' Returns an empty string only when the path is invalid and a valid path is required;
            ' doRefreshValidity then clears the text box.
            If ValidSelection Then Return _strFolderPath
            If ValidPathRequired = False Then Return _strFolderPath
            Return ""
        End Get

    End Property

    '###############################################################################################
    <System.ComponentModel.Description("Description for dialog"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property Description() As String
        Set(ByVal strDescription As String)
            _strDescription = strDescription
        End Set
        Get
            Return _strDescription
        End Get

    End Property

    '###############################################################################################
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected folder at startup")> _
    Public Property FolderSelectionStartupPath() As String
        Set(ByVal strFolderPath As String)
            ' Only stores the path and does not refresh the picture, text box or validity flag.
            If My.Computer.FileSystem.DirectoryExists(strFolderPath) Then
                _strFolderPath = strFolderPath
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
        Get
            Return _strFolderPath
        End Get

    End Property

    '###############################################################################################
    <System.ComponentModel.DefaultValue(GetType(Color), "White"), System.ComponentModel.Description("Color of the button"), _
    System.ComponentModel.Category("UserDefined Settings")> _
Public Property _BorderColor() As Color
        Get
            Return colButton
        End Get

        Set(ByVal value As Color)
            colButton = value

            btnChooseFolder.BackColor = colButton

            ' Forces a repaint so the new button color shows at once.
            Me.Invalidate()
        End Set
    End Property


    '###############################################################################################
    '########################################################################################################################
    '########################################################################################################################


    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout

        ' Keeps the button 2 pixels from the right edge; for example a 300-wide control and
        ' 100-wide button give X = 198.
        btnChooseFolder.Location = New Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
        ' The expression reduces to the button's right edge minus the text box's X, so with the
        ' example above and X = 7 the width is 291 and both controls end at 298.
        tbFilePath.Width = ((Me.Width - tbFilePath.Location.X) - (Me.Width - (btnChooseFolder.Location.X + btnChooseFolder.Width)))

        ' Aligns the picture's right edge with the button's right edge.
        pbValidSelection.Location = New Point(btnChooseFolder.Location.X + btnChooseFolder.Width - pbValidSelection.Width, pbValidSelection.Location.Y)


    End Sub


    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFolder.Click

        ' Every path through doChooseFolder calls checkValidFilepath, which recomputes this flag.
        _bValidSelection = False
        doChooseFolder()

    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)

        ' Adds nothing to the base behavior; positions are set in the Layout handler.
        MyBase.OnSizeChanged(e)

    End Sub

    '###############################################################################################
    Private Sub doRefreshValidity()

        ' Relies on _bValidSelection having just been set by checkValidFilepath.
        If _bValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If

        setGUIFilePath(SelectedBaseFolder)

        ' Handlers receive ValidSelection, the same value used to pick the picture above.
        RaiseEvent ValidSelectionEvent(ValidSelection)

    End Sub


    '###############################################################################################
    Public Sub doChooseFolder()
        Dim strSelectedFolder As String = ""

        Dim arOut As FileInfo() = {}


        ' The delegate takes priority; no dialog is created or shown when it is set.
        If _dFolderBrowserDialogDelegate IsNot Nothing Then

            strSelectedFolder = _dFolderBrowserDialogDelegate.Invoke(arOut)

        Else

            ' Created lazily on first use and then kept in the field for later clicks.
            If _frmFolderBrowserDialog Is Nothing Then
                _frmFolderBrowserDialog = New FolderBrowserDialog
            End If

            _frmFolderBrowserDialog.Description = Me.Description
            _frmFolderBrowserDialog.ShowNewFolderButton = False
            _frmFolderBrowserDialog.RootFolder = System.Environment.SpecialFolder.Desktop
            ' Opens the dialog at the currently stored path.
            _frmFolderBrowserDialog.SelectedPath = _strFolderPath

            If _frmFolderBrowserDialog.ShowDialog = DialogResult.OK Then
                strSelectedFolder = _frmFolderBrowserDialog.SelectedPath
            End If

            ' On cancel strSelectedFolder stays empty, and the current path and its validity are
            ' kept.
            _strFolderPath = _frmFolderBrowserDialog.SelectedPath

        End If

        ' No selection: the stored path is rechecked so validity, picture and event match it
        ' again.
        If String.IsNullOrEmpty(strSelectedFolder) Then
            checkValidFilepath(_strFolderPath)
            doRefreshValidity()
            Exit Sub
        End If


        ' A valid folder is always accepted; an invalid one only when ValidPathRequired is False,
        ' and otherwise bUserSelected is cleared, so CheckAndSetSelectedFolder can set the path
        ' again.
        If checkValidFilepath(strSelectedFolder) Then
            _strFolderPath = strSelectedFolder
            bUserSelected = True
        Else
            If ValidPathRequired = False Then
                _strFolderPath = strSelectedFolder
                bUserSelected = True
            Else
                strSelectedFolder = ""
                bUserSelected = False
            End If

        End If


        doRefreshValidity()

    End Sub


    '###############################################################################################
    Private Sub setGUIFilePath(ByVal strFilePath As String)

        ' The shortened text is computed for the text box's current width, so it is not redone
        ' when the control is resized.
        tbFilePath.Text = doShortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    
    End Sub


    '###############################################################################################
    Private Function checkValidFilepath(ByVal strFilePath As String) As Boolean

        Dim oFolderInfo As DirectoryInfo

        Try

            ' An empty or malformed path makes the DirectoryInfo constructor throw, which the
            ' catch turns into an invalid selection.
            oFolderInfo = New DirectoryInfo(strFilePath)

            _bValidSelection = oFolderInfo.Exists

        Catch ex As Exception

            _bValidSelection = False

        End Try

        Return _bValidSelection

    End Function


    Private Shared Function doShortenToElipsisString(ByVal strString As String,
                                                             ByVal intWidth As Integer,
                                                             ByVal oFont As Font,
                                                             Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

        ' With ModifyString, MeasureText rewrites the passed string in place to the ellipsized
        ' text, so a copy is measured to keep the caller's string unchanged.
        Dim strText As String = String.Copy(strString)

        ' A height of 0 limits only the width; PathEllipsis removes characters from the middle of
        ' the path so the start and the last folder name stay visible.
        TextRenderer.MeasureText(strText, oFont, New Drawing.Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

        Return strText

    End Function

    Private Sub EnhancedFolderChooseDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
