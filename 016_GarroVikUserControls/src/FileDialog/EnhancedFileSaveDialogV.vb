' A text box, a browse button and a green/red indicator for choosing a path to save to. The button
' opens either a caller-supplied picker delegate or a SaveFileDialog whose filter and default
' extension come from FileExtensionList and DefaultFileExtension. The chosen path is checked by an
' optional validator delegate and stored together with a validity flag; the box then shows an
' ellipsis-shortened path, and ValidSelectionEvent is raised. The folder of each accepted path is
' remembered as the next starting folder. Assigning SelectedFilePath directly validates the same
' way but raises no event.
Imports GarroVik
Imports System.ComponentModel
Imports System.ComponentModel.Design.Serialization
Imports System.CodeDom

Namespace FileDialog
Public Class EnhancedFileSaveDialogV
    Delegate Function delegateFileSaveDialog() As String
    Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean

    Private _frmSaveFileDialog As SaveFileDialog

    Private _dFileSaveDialogDelegate As delegateFileSaveDialog
    Private _dCheckValidFile As delegateCheckValidFile

    ''' <summary>
    ''' Stored without "*" or "." characters and passed as the dialog's DefaultExt; it stays "ext"
    ''' unless a constructor or the DefaultFileExtension property sets it.
    ''' </summary>
    Private _strFileExtension As String = "ext"

    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red

    Private _bValidSelection As Boolean = False
    Private _strSelectedFilePath As String = ""
    ''' <summary>
    ''' Pixels left between the path box's right edge and the button in the Layout handler.
    ''' </summary>
    Private Const C_CONTROLINDENT As Integer = 7

    Private colButton As Color = Color.White

    Private strTitle As String = "Please choose your file..."
    Private _strButtonText As String = "Choose File..."

    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Starts at the default folder, which is declared on the line above so it is already set when
    ''' this initializer runs; rememberPath later overwrites it with the folder of each accepted
    ''' file.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' Guard against re-entering the browse handler while a selection is still in progress.
    ''' </summary>
    Private bLock As Boolean = False

    Event ValidSelectionEvent(ByVal bValid As Boolean)

    Private bDisposed As Boolean = False
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Registers one filter entry; passing the extension through DefaultFileExtension strips
    ''' wildcards and dots, so "*.csv" is stored as "csv".
    ''' </summary>
    Public Sub New( _
        ByVal strFileExtension As String, _
        ByVal strFileExtensionDescription As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension
        'Add any initialization after the InitializeComponent() call

    End Sub


    ''' <summary>
    ''' Delegate mode: chooseFileSave calls the picker delegate instead of showing a SaveFileDialog,
    ''' so the filter, extension and folder settings are never used.
    ''' </summary>
    Public Sub New(ByRef dFileSaveDialogDelegate As delegateFileSaveDialog, _
                             ByRef dCheckValidFile As delegateCheckValidFile)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _dFileSaveDialogDelegate = dFileSaveDialogDelegate
        _dCheckValidFile = dCheckValidFile

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New( _
        ByVal frmSaveFileDialog As SaveFileDialog, _
         ByVal strFileExtension As String, _
         ByVal strFileExtensionDescription As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' The caller's dialog is reused, but its Filter, DefaultExt, CheckPathExists,
        ' AddExtension, RestoreDirectory and InitialDirectory are overwritten on every
        ' chooseFileSave call.
        _frmSaveFileDialog = frmSaveFileDialog

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub New( _
        ByVal frmSaveFileDialog As SaveFileDialog, _
         ByVal strFileExtension As String, _
         ByVal strFileExtensionDescription As String, _
         ByRef dCheckValidFile As delegateCheckValidFile)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        _frmSaveFileDialog = frmSaveFileDialog

        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension

        _dCheckValidFile = dCheckValidFile

    End Sub

#End Region

    Private Sub EnhancedFileSaveDialog_Load( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

#Region " Designer Settings "

    <Description("Title"), Category("UserDefined Settings")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal Value As String)
            strTitle = Value
            lblTitle.Text = strTitle
        End Set
    End Property

    <Browsable(False)> Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property

#End Region

#Region "Base Settings"
    <Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As EnhancedFileSaveDialogV.delegateCheckValidFile
        Set(ByVal value As EnhancedFileSaveDialogV.delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property

    <Description("Selected folder at startup"), Category("UserDefined Settings")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal value As String)
            ' A folder that does not exist falls back to the default folder instead of being
            ' stored.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property

    <Description("Selected path to file"), Category("UserDefined Settings")> Public Property SelectedFilePath() As String
        Get
            ' Callers only ever see a path that passed validation; an invalid or cleared selection
            ' reads as "".
            If ValidSelection Then
                Return _strSelectedFilePath
            Else
                Return ""
            End If
        End Get
        Set(ByVal Value As String)
            _strSelectedFilePath = Value
            ' Without a validator delegate this needs the file to exist already, so a new save
            ' target set here reads as invalid. The dialog path instead accepts any name in an
            ' existing folder. The setter refreshes the indicator but does not raise
            ' ValidSelectionEvent.
            _bValidSelection = checkFileValidity()
            updateValidityIndicator()
            If _bValidSelection Then
                rememberPath(Value)
            End If
        End Set
    End Property

    <Description("Default file extension"), Category("UserDefined Settings")> _
    Public Property DefaultFileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal Value As String)
            ' For example, "*.txt" becomes "txt".
            _strFileExtension = Value.Replace("*", "").Replace(".", "")
        End Set
    End Property
#End Region
#Region "File Extensions"


    Private Sub changedProperties(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
        Me.Invalidate()
    End Sub
    Private WithEvents lstFileExtensions As New List(Of FileExtension)

    <Description("Description of file format"), Category("UserDefined Settings"), _
        System.ComponentModel.DesignerSerializationVisibility(DesignerSerializationVisibility.Content)> _
        Public Property FileExtensionList() As List(Of FileExtension)
        Get
            Return lstFileExtensions
        End Get
        Set(ByVal Value As List(Of FileExtension))
            lstFileExtensions = Value
            Try
                ' Handlers are removed before being added so that assigning a list that holds the
                ' same items again does not subscribe changedProperties twice to one item.
                If lstFileExtensions IsNot Nothing Then
                    For Each fe As FileExtension In lstFileExtensions
                        RemoveHandler fe.PropertyChanged, AddressOf changedProperties
                        AddHandler fe.PropertyChanged, AddressOf changedProperties
                    Next
                End If
            Catch ex As Exception
            End Try
            Me.Invalidate()
        End Set
    End Property

    Private ReadOnly Property FilterList() As String
        Get
            Dim oFilterStringBuilder As New FileDialogFilterBuilder
            ' With a Nothing list, the "?." yields Nothing and the comparison is not True, so a
            ' missing list and an empty list both fall back to a single all-file-types filter.
            If FileExtensionList?.Count > 0 Then
                For Each fe As FileExtension In FileExtensionList
                    oFilterStringBuilder.Infos.Add(New FilterInfo(fe.Description, fe.FileExtensions))
                Next
            Else
                oFilterStringBuilder.addAllFileTypes("Any File Type")
            End If
            Return oFilterStringBuilder.toFilterString
        End Get
    End Property

#End Region
#Region " Button Settings "
    <System.ComponentModel.DefaultValue(GetType(Color), "White"), Description("Color of the button"), CategoryAttribute("UserDefined Settings")> _
    Public Property BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(ByVal Value As Color)
            ' Despite the property name, this sets the browse button's background colour.
            colButton = Value
            btnChooseFile.BackColor = colButton
            Me.Invalidate()
        End Set
    End Property

    <Description("Button Text"), Category("UserDefined Settings")> _
    Public Property ButtonText() As String
        Get
            Return _strButtonText
        End Get
        Set(ByVal Value As String)
            _strButtonText = Value
            btnChooseFile.Text = _strButtonText
        End Set
    End Property
#End Region

    Private Sub EnhancedFileChooseDialog_Layout( _
        ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout
        'Keeps the browse button right-aligned and stretches the path box beside it.
        btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        ' For example, with a control 300 wide and a button 100 wide, the button sits at x = 198
        ' and the box is 193 wide. The indicator below is placed so that its right edge lines up
        ' with the button's right edge.
        tbFilePath.Width = Me.Width - btnChooseFile.Width - C_CONTROLINDENT
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

    Private Sub btnChooseFile_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs) Handles btnChooseFile.Click
        ' The Finally block below always releases the guard, even if the picker or validator
        ' throws, so later clicks still work.
        If bLock Then
            Exit Sub
        End If
        bLock = True
        Try
            ' Clearing validity first makes SelectedFilePath read empty while the dialog runs;
            ' the file-name prefill in chooseFileSave reads the stored path instead.
            _bValidSelection = False
            chooseFileSave()
        Finally
            bLock = False
        End Try
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

#Region " File Selection "
#Region "Checks and balances"

    Public Sub clearPath()
        _strSelectedFilePath = ""
        _bValidSelection = False
        updateValidityIndicator()
    End Sub
    ''' <summary>
    ''' The box and tooltip are filled from SelectedFilePath, so an invalid selection shows an empty
    ''' box and no tooltip even if a raw path is still stored.
    ''' </summary>
    Private Function updateValidityIndicator() As Boolean
        Dim bValid As Boolean = Me.ValidSelection
        'Show whether the selection is valid
        If bValid Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        'update the text box to have the path truncated if it is too long
        setGUIFilePath(Me.SelectedFilePath)

        ' The tooltip carries the full, unshortened path, since the box may show only an ellipsis
        ' form of it.
        ttNameToolTip.RemoveAll()
        If SelectedFilePath <> "" Then
            ttNameToolTip.SetToolTip(tbFilePath, SelectedFilePath)
        End If
        Return bValid
    End Function
    Private Sub setGUIFilePath(ByVal strFilePath As String)
        tbFilePath.Text = shortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font)
    End Sub

    Private Sub refreshValidity()
        Dim bValid As Boolean = updateValidityIndicator()
        RaiseEvent ValidSelectionEvent(bValid)
    End Sub

    Private Function checkFileValidity() As Boolean
        Dim bValid As Boolean = False
        ' A validator delegate, when set, fully replaces the default rule that the file must
        ' already exist on disk.
        If _dCheckValidFile IsNot Nothing Then
            bValid = _dCheckValidFile.Invoke(_strSelectedFilePath)
        Else
            bValid = My.Computer.FileSystem.FileExists(_strSelectedFilePath)
        End If
        Return bValid
    End Function

#End Region
#Region "dialog box"
    Public Sub chooseFileSave()
        chooseFileSave("")
    End Sub

    ''' <summary>
    ''' An explicit initial folder is used only if it exists, and then the previous file name is not
    ''' prefilled. Passing "" uses the remembered folder and prefills the name. In delegate mode the
    ''' argument is ignored.
    ''' </summary>
    Public Sub chooseFileSave(ByVal strInitialDirectory As String)
        'Each time the user wants to change it.
        If _dFileSaveDialogDelegate IsNot Nothing Then
            _strSelectedFilePath = _dFileSaveDialogDelegate.Invoke()
            ' On this path a non-empty returned name is valid unless _dCheckValidFile rejects it.
            _bValidSelection = _strSelectedFilePath <> "" AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else
            If _frmSaveFileDialog Is Nothing Then
                _frmSaveFileDialog = New SaveFileDialog
            End If
            ' CheckPathExists makes the dialog reject folders that do not exist, and AddExtension
            ' with DefaultExt appends ".ext" when the user types a name without one.
            _frmSaveFileDialog.CheckPathExists = True
            _frmSaveFileDialog.AddExtension = True
            _frmSaveFileDialog.RestoreDirectory = False
            _frmSaveFileDialog.Filter = FilterList
            _frmSaveFileDialog.DefaultExt = DefaultFileExtension
            If strInitialDirectory <> "" Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmSaveFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmSaveFileDialog.InitialDirectory = _strFolderPath
                End If
                Try
                    If _strSelectedFilePath <> "" Then
                        ' Only the file name part is prefilled; the folder comes from
                        ' InitialDirectory. Exceptions from parsing a malformed stored path are
                        ' swallowed, so the dialog still opens.
                        _frmSaveFileDialog.FileName = System.IO.Path.GetFileName(_strSelectedFilePath)
                    End If
                Catch ex As Exception
                End Try
            End If
            If _frmSaveFileDialog.ShowDialog = DialogResult.OK Then
                ' The returned name is accepted only when its folder exists; otherwise the
                ' selection is cleared.
                If My.Computer.FileSystem.DirectoryExists(IO.Path.GetDirectoryName(_frmSaveFileDialog.FileName)) Then
                    _strSelectedFilePath = _frmSaveFileDialog.FileName
                    ' The validator runs whenever one is set; otherwise any name in an existing
                    ' folder is taken as valid.
                    If _dCheckValidFile IsNot Nothing Then
                        'Checking requires that we actually have a save name selected.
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
                ' Cancelling clears the previous selection rather than keeping it.
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If
        End If
        ' A cleared selection passes "" here, which rememberPath ignores, so the last good folder
        ' is kept for the next dialog.
        rememberPath(_strSelectedFilePath)
        tbFilePath.Text = shortenToElipsisString(_strSelectedFilePath, tbFilePath.Width, tbFilePath.Font)
        ' This raises ValidSelectionEvent, and the indicator update writes the box again from
        ' SelectedFilePath, so the box ends up empty whenever the result is invalid.
        refreshValidity()
    End Sub

    Private Sub rememberPath(ByVal strFilePath As String)
        Try
            If strFilePath <> "" Then
                Dim oFileInfo As New System.IO.FileInfo(strFilePath)
                _strFolderPath = oFileInfo.DirectoryName
            End If
        Catch ex As Exception
            ' If the path cannot be parsed, the remembered folder becomes "", so the next dialog
            ' fails its DirectoryExists check and opens without setting InitialDirectory.
            _strFolderPath = ""
        End Try
    End Sub

    Private Shared Function shortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As System.Drawing.Font, Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        ' MeasureText with ModifyString writes the shortened text back into the string it is
        ' given, so a fresh copy is passed to keep the caller's string unchanged; PathEllipsis
        ' removes characters from the middle of the path to fit intWidth.
        Dim strDisplay As String = String.Copy(strString)
        TextRenderer.MeasureText(strDisplay, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strDisplay
    End Function

#End Region
#End Region

End Class
End Namespace
