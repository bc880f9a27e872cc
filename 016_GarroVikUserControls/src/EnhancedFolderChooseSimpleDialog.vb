' A folder-picker user control: a text box shows the chosen path shortened with a path ellipsis, a
' button opens a folder browser (or a caller-supplied delegate), and a picture box shows a green
' or red image for validity. Button selections go through doChooseFolder and code selections
' through CheckAndSetSelectedFolder. Both check the path with checkValidFilepath, which stores its
' result in _bValidSelection, and then call doRefreshValidity to update the image and text and
' raise ValidSelectionEvent. Once the user has picked a folder, paths set from code are ignored
' unless UpdateSetSelectedFolderIfUserSelected is True. When ValidPathRequired is False,
' nonexistent paths are kept and reported.
Imports System.Drawing


Public Class EnhancedFolderChooseSimpleDialog
    ''' <summary>
    ''' Lets the caller run its own dialog. It returns the chosen folder, with an empty string
    ''' meaning cancel, and receives by reference an array that doChooseFolder starts empty and does
    ''' not read afterwards.
    ''' </summary>
    Public Delegate Function delegateFolderBrowserDialog(ByRef arFiles() As IO.FileInfo) As String

    Private _strDescription As String = "Please choose folder with parameter files..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Shared by the property setters and doChooseFolder. It can hold a nonexistent path, so read
    ''' it through SelectedBaseFolder to honour ValidPathRequired.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath ' Path to folder to check for parameters
    ''' <summary>
    ''' Only checkValidFilepath sets this to True. doRefreshValidity and SelectedBaseFolder read it,
    ''' so it must be recomputed before either runs.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    Private _bValidPathRequired As Boolean = True

    Private imgValid As Image = My.Resources.Resources.plain_green
    Private imgNotValid As Image = My.Resources.Resources.plain_red
    Private Const C_CONTROLINDENT As Integer = 7

    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose your target folder..."
    Private _strButtonText As String = "Choose Folder..."
    ''' <summary>
    ''' Becomes True when the user accepts a folder in doChooseFolder, and False when a required
    ''' path was rejected. CheckAndSetSelectedFolder uses it to decide whether code may overwrite
    ''' the selection.
    ''' </summary>
    Private bUserSelected As Boolean = False
    Private bUpdateIfUserSelected As Boolean = False

    Private _frmFolderBrowserDialog As FolderBrowserDialog
    Private _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog

    Public Event ValidSelectionEvent(ByVal bValid As Boolean)

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal strDescription As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Description = strDescription
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' With this constructor, doChooseFolder calls the delegate instead of showing a
    ''' FolderBrowserDialog.
    ''' </summary>
    Public Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Description is set before the startup path. A startup path that does not exist falls back to
    ''' the default folder.
    ''' </summary>
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.Description = strDescription
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strDescription As String)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.Description = strDescription

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Title")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
            lblTitle.Text = strTitle
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            ValidSelection = _bValidSelection
        End Get
    End Property


    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Update SelectedFolder set via property when folder selected by user, too?")> _
    Public Property UpdateSetSelectedFolderIfUserSelected() As Boolean
        Get
            Return bUpdateIfUserSelected
        End Get
        Set(ByVal Value As Boolean)
            bUpdateIfUserSelected = Value
        End Set
    End Property

    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("ValidPath Required?")> _
    Public Property ValidPathRequired() As Boolean
        Get
            Return _bValidPathRequired
        End Get
        Set(ByVal Value As Boolean)
            _bValidPathRequired = Value
        End Set
    End Property

    ''' <summary>
    ''' Example: after a user pick with the update flag False, assigning does nothing. With no user
    ''' pick, a nonexistent path and ValidPathRequired True keeps the old path but marks the
    ''' selection invalid, so SelectedBaseFolder then returns an empty string.
    ''' </summary>
    Public WriteOnly Property CheckAndSetSelectedFolder() As String
        Set(ByVal strBaseDirectory As String)
            If (bUpdateIfUserSelected And bUserSelected) Or Not bUserSelected Then
                ' Recheck for validity
                If checkValidFilepath(strBaseDirectory) Then
                    _strFolderPath = strBaseDirectory
                ElseIf Not Me.ValidPathRequired Then
                    _strFolderPath = strBaseDirectory
                End If
                doRefreshValidity()
            End If
        End Set
    End Property

    <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Selected base folder")> _
    Public ReadOnly Property SelectedBaseFolder() As String
        Get
            ' A nonexistent path is still returned when ValidPathRequired is False. Only the
            ' combination invalid-and-required yields an empty string.
            If Me.ValidSelection Then
                Return _strFolderPath
            Else
                If Not Me.ValidPathRequired Then
                    Return _strFolderPath
                Else
                    Return ""
                End If
            End If
        End Get
    End Property

    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' The button is right-aligned with a 2 px margin, the text box fills the rest less 7 px,
        ' and the picture box is aligned to the button's right edge. Example: width 300 and button
        ' 100 put the button at X 198, make the text box 193 wide and put the picture box's right
        ' edge at 298.
        btnChooseFolder.Location = New Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
        tbFilePath.Width = Me.Width - btnChooseFolder.Width - 7
        pbValidSelection.Location = New Point(btnChooseFolder.Location.X + btnChooseFolder.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFolder.Click
        ' Cleared before the dialog. Every path through doChooseFolder recomputes it via
        ' checkValidFilepath before doRefreshValidity reads it.
        _bValidSelection = False
        doChooseFolder()
    End Sub

   <System.ComponentModel.Description("Description for dialog")> _
   <System.ComponentModel.Category("UserDefined Settings")> _
   Public Property Description() As String
      Get
         Return _strDescription
      End Get
      Set(ByVal Value As String)
         _strDescription = Value
      End Set
   End Property


   <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Selected folder at startup")> _
   Public Property FolderSelectionStartupPath() As String
      Get
         Return _strFolderPath
      End Get
      Set(ByVal Value As String)
         ' Unlike CheckAndSetSelectedFolder, this neither updates the validity flag nor the text
         ' box, so the display changes only on the next refresh.
         If My.Computer.FileSystem.DirectoryExists(Value) Then
            _strFolderPath = Value
         Else
            _strFolderPath = _strDefaultFolderPath
         End If
      End Set
   End Property

   <System.ComponentModel.Category("UserDefined Settings"), _
   System.ComponentModel.Description("Color of the button"), _
   System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White")> _
   Public Property _BorderColor() As Color
      Get
         Return colButton
      End Get
      Set(ByVal Value As Color)
         ' Sets the button's background rather than a border, then repaints the control.
         colButton = Value
         Me.btnChooseFolder.BackColor = colButton
         Me.Invalidate()
      End Set
   End Property

   <System.ComponentModel.Category("UserDefined Settings"), System.ComponentModel.Description("Button Text")> _
   Public Property ButtonText() As String
      Get
         Return _strButtonText
      End Get
      Set(ByVal Value As String)
         _strButtonText = Value
         btnChooseFolder.Text = _strButtonText
      End Set
   End Property
   Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
      MyBase.OnSizeChanged(e)
   End Sub

   Private Sub doRefreshValidity()
      If (Me.ValidSelection) Then
         pbValidSelection.Image = imgValid
      Else
         pbValidSelection.Image = imgNotValid
      End If
      ' Order matters: the image and the event use _bValidSelection, which checkValidFilepath must
      ' already have set. The text shows SelectedBaseFolder, so an invalid required path is
      ' displayed as empty.
      setGUIFilePath(Me.SelectedBaseFolder)
      RaiseEvent ValidSelectionEvent(Me.ValidSelection)
   End Sub

   Public Sub doChooseFolder()
      Dim strDir As String = ""
      Dim arFiles() As IO.FileInfo = New IO.FileInfo() {}
      If _dFolderBrowserDialogDelegate IsNot Nothing Then
         ' Run dialog via delegate
         strDir = _dFolderBrowserDialogDelegate(arFiles)
      Else
         ' The dialog is created lazily and reused, so Description, root and start path are
         ' reapplied on each call to reflect current property values.
         If _frmFolderBrowserDialog Is Nothing Then _frmFolderBrowserDialog = New FolderBrowserDialog
         _frmFolderBrowserDialog.Description = Me.Description
         _frmFolderBrowserDialog.ShowNewFolderButton = False
         _frmFolderBrowserDialog.RootFolder = Environment.SpecialFolder.Desktop
         _frmFolderBrowserDialog.SelectedPath = _strFolderPath
         If _frmFolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            strDir = _frmFolderBrowserDialog.SelectedPath
         End If
         ' This runs even on Cancel, so the stored path follows the dialog. strDir stays empty and
         ' the previous selection is kept below.
         _strFolderPath = _frmFolderBrowserDialog.SelectedPath
      End If
      If strDir = "" Then
         ' Cancelled: keep the previous selection and recheck it
         checkValidFilepath(_strFolderPath)
         doRefreshValidity()
         Exit Sub
      End If
      If checkValidFilepath(strDir) Then
         _strFolderPath = strDir
         bUserSelected = True
      ElseIf Not Me.ValidPathRequired Then
         _strFolderPath = strDir
         bUserSelected = True
      Else
         ' Rejected: _bValidSelection is now False, so SelectedBaseFolder returns empty and the
         ' image turns red. In the dialog branch _strFolderPath already holds the dialog's path.
         strDir = ""
         bUserSelected = False
      End If
      doRefreshValidity()
   End Sub

   Private Sub setGUIFilePath(ByVal strFilePath As String)
      ' The text is fitted to the text box's width at this moment. The Layout handler resizes the
      ' box without calling this, so the shortened text is not refitted until the next refresh.
      tbFilePath.Text = doShortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
   End Sub

   Private Function checkValidFilepath(ByVal strFilePath As String) As Boolean

      Try
         Dim di As New System.IO.DirectoryInfo(strFilePath)
         ' Exists is False for missing folders and for paths naming a file. Constructor
         ' exceptions, such as for malformed paths, are caught and count as invalid.
         _bValidSelection = di.Exists
      Catch ex As Exception
         _bValidSelection = False
      End Try
      checkValidFilepath = _bValidSelection
   End Function

   Private Shared Function doShortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Font, Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
      ' With ModifyString, MeasureText writes the shortened text into the passed string in place.
      ' The copy keeps the caller's string unchanged, and strNewPath ends up holding the ellipsis
      ' version.
      Dim strNewPath As String = String.Copy(strString)
      TextRenderer.MeasureText(strNewPath, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
      doShortenToElipsisString = strNewPath
   End Function

   Private Sub EnhancedFolderChooseDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
   End Sub
End Class
