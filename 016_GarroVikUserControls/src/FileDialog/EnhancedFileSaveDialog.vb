Imports System.ComponentModel
Imports GarroVik.UserControls.FileDialog.FileDialogFilterBuilder

Namespace FileDialog

''' <summary>
''' Simple Control, used to choose a file path for saving. Contains a ChooseFile button, a filepath TextBox and a
''' validity LED.
''' 
''' Note:
''' The validity LED is enabled, if the filepath is not empty.
''' - The button can be orderd to open a dialog
''' - This dialog preselect the last selected filepath
''' - The dialog close with OK or cancel
''' If the dialog close with OK and a valide filepath is selected, the filepath is printed in the
''' textbox
''' If the dialog close with something ather than ok or a invalide filepath is selected,
''' the ControlPath stay unchange
''' </summary>
Public Class EnhancedFileSaveDialog


#Region "Init, Dispose"

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <param name="strFileExtension">trivial file extension</param>
    ''' <param name="strFileExtensionDescription">optional file extension description - will be used as "Filter Name Pattern" in SaveDialog</param>
    Public Sub New(strFileExtension As String, strFileExtensionDescription As String)
        InitializeComponent()
        ' The description is optional; the extension also becomes DefaultExt once "*" and "." are
        ' removed.
        Me.FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        Me.DefaultFileExtension = strFileExtension
    End Sub

    ''' <summary>
    ''' provide delegate methods to handle dialog and/or file existence checker different from the standard methods
    ''' </summary>
    ''' <param name="dFileSaveDialogDelegate">file save dialog method</param>
    ''' <param name="dCheckValidFile">file existence check mehtod</param>
    Public Sub New(ByRef dFileSaveDialogDelegate As delegateFileSaveDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        ' No extension is added here, so FilterList falls back to the all-files filter and
        ' DefaultExt stays "ext".
        Me._dFileSaveDialogDelegate = dFileSaveDialogDelegate
        Me._dCheckValidFile = dCheckValidFile
    End Sub

    ''' <summary>
    ''' Let the user pass in an alternative saveFileDialog object - might contain
    ''' special settings intented by the surrounding code.
    ''' </summary>
    ''' <param name="frmSaveFileDialog">an existing dialog, that may contain some setting to override the defaults given here</param>
    ''' <param name="strFileExtension">trivial file extension</param>
    ''' <param name="strFileExtensionDescription">optional file extension description - will be used as "Filter Name Pattern"</param>
    Public Sub New(frmSaveFileDialog As SaveFileDialog, strFileExtension As String, strFileExtensionDescription As String)
        InitializeComponent()
        ' The caller's dialog is kept and reused at every opening.
        Me._frmSaveFileDialog = frmSaveFileDialog
        Me.FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        Me.DefaultFileExtension = strFileExtension
    End Sub

    ''' <param name="frmSaveFileDialog">dialog containing often user-relevant preliminary settings</param>
    ''' <param name="strFileExtension">trivial file extension</param>
    ''' <param name="strFileExtensionDescription">optional file extension description - will be used as "Filter Name Pattern"</param>
    ''' <param name="dCheckValidFile">overide the standard file existence check</param>
    Public Sub New(frmSaveFileDialog As SaveFileDialog, strFileExtension As String, strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        Me._frmSaveFileDialog = frmSaveFileDialog
        Me.FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        Me.DefaultFileExtension = strFileExtension
        Me._dCheckValidFile = dCheckValidFile
    End Sub

#End Region

#Region "dispose"
    Dim bDisposed As Boolean = False

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' if this message is sent twice, add a check and dispose only once!
            If Not bDisposed Then
                If disposing Then
                    ' 1. free any other managed object that may have a dispose method
                    For Each ctrl As Control In Me.Controls
                        ctrl.Dispose()
                    Next
                    If Not (components Is Nothing) Then
                        components.Dispose()
                    End If
                End If
                ' here, you would free any other unmanaged resources, that do not permit themselves to be disposed once out of scope:


            End If
        Finally
            ' Set in Finally so a throwing child Dispose still marks the control disposed and a
            ' second call does not dispose again.
            bDisposed = True
            ' don't forget to execute the dispose on the base object and let the garbage collector know about that:
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' deconstructor is called when the garbage collector sweeps up the object
    Protected Overrides Sub Finalize()
        ' False skips the managed children, which may already be finalized when the GC runs this.
        Me.Dispose(False)
    End Sub

    ''' <summary>
    ''' Dispose() method == 
    ''' This method is given to the developer as a way to request an immediate resource disposal.
    ''' It should run only once - if we run it manually, we want to tell the GC, it's job can be skipped
    ''' for this instance.
    ''' </summary>
    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me) ' avoids finalizer and dispose to be called twice
        Me.Dispose(True)
    End Sub
#End Region

    Private Sub EnhancedFileSaveDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
    End Sub

#Region "properties: Interface User Controls"

#Region "user settings"
    Private strTitle As String = "Please choose your file..."

    ''' <summary>Title of the control.</summary>
    <[Category]("UserDefined Settings"), Description("Title")>
    Public Property Title As String
        Set(value As String)
            strTitle = value
            ' The label is updated at once, not on the next layout.
            Me.lblTitle.Text = strTitle
        End Set
        Get
            Return strTitle
        End Get
    End Property

#End Region

#Region "Filepathes (variables, properties and datahandling functions)"

    Private _bValidSelection As Boolean = False
    Private _strSelectedFilePath As String = ""
    Private _dCheckValidFile As delegateCheckValidFile
    Private _dFileSaveDialogDelegate As delegateFileSaveDialog
    Private _frmSaveFileDialog As SaveFileDialog
    Private _strFileExtension As String = "ext"

    ''' <summary>Flag with which you can check if the selection is not only valid in itself but also if a file exists or not.</summary>
    <Browsable(False)>
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property

    ''' <summary>If called this delegate is then used to check if a file exists or not.</summary>
    <Browsable(False)>
    Public WriteOnly Property CheckValidFileDelegate As delegateCheckValidFile
        Set(value As delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property

    ''' <summary>Startup path to use (default: C:\ ) where the file will be searched, .</summary>
    <[Category]("UserDefined Settings"), Description("Selected folder at startup")>
    Public Property FolderSelectionStartupPath As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal value As String)
            ' A folder that does not exist falls back to _strDefaultFolderPath instead of being
            ' stored.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property


    ''' <summary>Path to the file as string. If valid reutnr selected path othewise empty string.</summary>
    <[Category]("UserDefined Settings"), Description("Selected path to file")>
    Public Property SelectedFilePath() As String
        Set(value As String)
            _strSelectedFilePath = value
            _bValidSelection = checkFileValidity()
            ' The indicator is updated here but ValidSelectionEvent is not raised; only
            ' chooseFileSave raises it, through refreshValidity.
            updateValidityIndicator()
            ' Only a valid path moves the remembered folder; the raw value is kept in
            ' _strSelectedFilePath either way, and the getter hides it while invalid.
            If _bValidSelection Then rememberPath(value)
        End Set
        Get
            ' Callers never see an invalid path; it reads as "" until a check passes.
            If ValidSelection Then
                Return _strSelectedFilePath
            Else
                Return ""
            End If
        End Get
    End Property

    ''' <summary>The file we want to chose should have this extension, preferrably without the dot.</summary>
    <[Category]("UserDefined Settings"), Description("Default file extension")>
    Public Property DefaultFileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(value As String)
            ' Strips every "*" and ".", e.g. "*.csv" becomes "csv"; a Nothing value throws here.
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
    End Property

#End Region

#Region "File Dialog Filter"

    Private Sub changedProperties(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Me.Invalidate()
    End Sub

#Region "FileExtensionList"
    Private WithEvents lstFileExtensions As New List(Of FileExtension)

    <[Category]("UserDefined Settings"), Description("Description of file format")>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public Property FileExtensionList As List(Of FileExtension)
        Get
            Return lstFileExtensions
        End Get
        Set(ByVal value As List(Of FileExtension))
            lstFileExtensions = value

            Try
                If Not lstFileExtensions Is Nothing Then
                    Dim oExt As FileExtension
                    For Each oExt In lstFileExtensions
                        RemoveHandler oExt.PropertyChanged, AddressOf changedProperties
                        AddHandler oExt.PropertyChanged, AddressOf changedProperties
                    Next
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

#End Region

    Private ReadOnly Property FilterList As String
        Get
            Dim fd As New FileDialogFilterBuilder

            ' If the list is Nothing, the null-conditional comparison yields Nothing, which If
            ' treats as False, so an empty or missing list gives a single all-files filter.
            If FileExtensionList?.Count > 0 Then
                For Each oExt As FileExtension In FileExtensionList
                    fd.Infos.Add(New FilterInfo(oExt.Description, oExt.FileExtensions))
                Next
            Else
                fd.addAllFileTypes("Any File Type")
            End If

            Return fd.toFilterString()
        End Get
    End Property


#End Region

#Region "visuals"
    Private colButton As Color = Color.White
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red

    ''' <summary>
    ''' Color of the choose-file button.
    ''' </summary>
    <[Category]("UserDefined Settings"), Description("Color of the button")>
    <DefaultValue(GetType(Color), "White")>
    Public Property BorderColor As Color
        Get
            Return colButton
        End Get
        Set(value As Color)
            colButton = value
            btnChooseFile.BackColor = colButton
            Me.Invalidate() ' repaint
        End Set
    End Property

    ''' <summary>Text from choose-file-button.</summary>
    <[Category]("UserDefined Settings"), Description("Button Text")>
    Public Property ButtonText As String
        Get
            Return _strButtonText
        End Get
        Set(value As String)
            _strButtonText = value
            btnChooseFile.Text = _strButtonText
        End Set
    End Property

    Private _strButtonText As String = "Choose File..."
#End Region

    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' VB runs field initializers in declaration order, so _strDefaultFolderPath must stay declared
    ''' above this line; declared below it, this field would start as Nothing.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath

    Private bLock As Boolean = False


#End Region ' vars


#Region "Validity Change Event"

    ''' <summary>Event is raised once a file was selected or other infos on file selection has changed (like file location changed externally).</summary>
    ''' <param name="bValid">True: file is valid - False: file is not valid</param>
    Event ValidSelectionEvent(ByVal bValid As Boolean)

#End Region


    Private Sub EnhancedFileChooseDialog_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Keeps the button right-aligned with a 2 pixel margin, e.g. width 371 and button width
        ' 100 give X = 269.
        btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Me.Width - tbFilePath.Location.X - (Me.Width - (btnChooseFile.Location.X + btnChooseFile.Width))
        ' The LED's right edge lines up with the button's, e.g. 369 - 16 = 353.
        pbValidSelection.Location = New Point((btnChooseFile.Location.X + btnChooseFile.Width) - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub

#Region "private functions"

    Private Sub btnChooseFile_Click(sender As Object, e As EventArgs) Handles btnChooseFile.Click
        ' A second click while chooseFileSave runs returns at once; the Finally below releases the
        ' lock even if the dialog or a delegate throws.
        If bLock Then
            Exit Sub
        Else
            bLock = True
        End If

        Try
            ' Cleared before the dialog opens, so ValidSelection reads False while it is shown; a
            ' cancelled dialog keeps it False and empties the path.
            Me._bValidSelection = False
            chooseFileSave()
        Finally
            bLock = False
        End Try
    End Sub

    Private Const C_CONTROLINDENT As Integer = 7
    Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

    ''' <summary>
    ''' delete fields
    ''' </summary>
    Public Sub clearPath()
        ' Does not raise ValidSelectionEvent and keeps the remembered folder.
        _strSelectedFilePath = ""
        _bValidSelection = False
        updateValidityIndicator()
    End Sub

    ''' <summary>
    ''' Update of validity Indicator and internal variable.
    ''' </summary>
    ''' <returns>returns state of validation <c> true if controls path is valid</c>.</returns>
    Private Function updateValidityIndicator() As Boolean
        ' Assigning to the function name sets the return value; refreshValidity passes it on to
        ' the event.
        updateValidityIndicator = ValidSelection

        If updateValidityIndicator Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        ' SelectedFilePath returns "" while the selection is invalid, so an invalid path clears
        ' the text box and, below, leaves no tooltip.
        setGUIFilePath(SelectedFilePath)

        ttNameToolTip.RemoveAll()
        ' The tooltip shows the full path, since the box shows it shortened.
        If SelectedFilePath <> "" Then
            ttNameToolTip.SetToolTip(tbFilePath, SelectedFilePath)
        End If
    End Function

    ''' <summary>
    ''' shorten the filepath to fit into the textbox
    ''' </summary>
    ''' <param name="strFilePath"></param>
    Private Sub setGUIFilePath(strFilePath As String)
        tbFilePath.Text = shortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub

    Private Sub refreshValidity()
        Dim bValid = updateValidityIndicator()
        ' Raised after every dialog, also when validity did not change, e.g. two valid selections
        ' in a row raise True twice.
        RaiseEvent ValidSelectionEvent(bValid)
    End Sub

    ''' <summary>
    ''' Overloaded refVal to control for valid path selection (File exists)
    ''' </summary>
    ''' <returns>true if the selected path is valid</returns>
    Private Function checkFileValidity() As Boolean
        Dim bValid = False
        ' A delegate replaces the existence check entirely; without one, SelectedFilePath only
        ' accepts files that already exist.
        If Not _dCheckValidFile Is Nothing Then
            bValid = _dCheckValidFile.Invoke(_strSelectedFilePath)
        Else
            ' default function - check if file exists, if no delegate is given
            bValid = My.Computer.FileSystem.FileExists(_strSelectedFilePath)
        End If
        Return bValid
    End Function


    ''' <summary>
    ''' Overloaded refVal
    ''' </summary>
    ''' <remarks>
    ''' If the dialog close with OK and a valide filepath is selected, the filepath is printed in the
    ''' textbox; if the dialog close with something ather than ok or a invalide filepath is selected,
    ''' the ControlPath stay unchange
    ''' </remarks>
    Sub chooseFileSave()
        chooseFileSave(strInitialDirectory:="")
    End Sub

    ''' <summary>
    ''' a valid filepath is returned if any selected filename exists in the selected directory
    ''' this changes the currently stated filename assigned to the control
    ''' </summary>
    ''' <param name="strInitialDirectory">optinoally provide a different base folder than the standard or last selected one</param>
    Sub chooseFileSave(strInitialDirectory As String)
        If Not _dFileSaveDialogDelegate Is Nothing Then
            _strSelectedFilePath = _dFileSaveDialogDelegate.Invoke()
            _bValidSelection = _strSelectedFilePath <> "" AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else
            ' Created on first use and kept, so FileName and other dialog state carry over between
            ' openings.
            If _frmSaveFileDialog Is Nothing Then _frmSaveFileDialog = New SaveFileDialog

            ' These five settings are reapplied at every opening, so the same properties on a
            ' dialog passed to the constructor are overwritten; its other settings are kept.
            _frmSaveFileDialog.CheckPathExists = True
            _frmSaveFileDialog.AddExtension = True
            _frmSaveFileDialog.RestoreDirectory = False
            _frmSaveFileDialog.Filter = FilterList
            _frmSaveFileDialog.DefaultExt = Me.DefaultFileExtension

            ' An explicit directory takes precedence and skips the file name prefill; a directory
            ' that does not exist leaves InitialDirectory as it was.
            If strInitialDirectory <> "" Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmSaveFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmSaveFileDialog.InitialDirectory = _strFolderPath
                End If
                Try
                    ' Only the name part of the earlier selection is prefilled (the stored path,
                    ' as a button click has cleared the valid flag); the folder comes from
                    ' InitialDirectory.
                    If _strSelectedFilePath <> "" Then _frmSaveFileDialog.FileName = IO.Path.GetFileName(_strSelectedFilePath)
                Catch ex As Exception

                End Try
            End If
            If _frmSaveFileDialog.ShowDialog = Global.System.Windows.Forms.DialogResult.OK Then
                ' Without a check delegate, a selection counts as valid when its folder exists;
                ' the file itself need not exist yet.
                If My.Computer.FileSystem.DirectoryExists(IO.Path.GetDirectoryName(_frmSaveFileDialog.FileName)) Then
                    _strSelectedFilePath = _frmSaveFileDialog.FileName

                    If Not _dCheckValidFile Is Nothing Then
                        ' A rejected path is cleared, so the remembered folder stays where it was.
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) Then
                            Me._bValidSelection = True
                        Else
                            Me._bValidSelection = False
                            _strSelectedFilePath = ""
                        End If
                    Else
                        Me._bValidSelection = True
                    End If
                Else
                    _strSelectedFilePath = ""
                    Me._bValidSelection = False
                End If
            Else
                _strSelectedFilePath = ""
                Me._bValidSelection = False
            End If
        End If

        ' end file-existence check hook

        rememberPath(_strSelectedFilePath)

        tbFilePath.Text = shortenToElipsisString(_strSelectedFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)

        refreshValidity()
    End Sub

    Private Sub rememberPath(strFilePath As String)
        Try
            If strFilePath <> "" Then
                Dim fInfo As New IO.FileInfo(strFilePath)
                _strFolderPath = fInfo.DirectoryName
            End If
        Catch ex As Exception
            ' A path FileInfo cannot handle resets the folder; the next opening then leaves
            ' InitialDirectory untouched, since the DirectoryExists check fails.
            _strFolderPath = ""
        End Try
    End Sub

    ''' <summary>
    ''' Shorten the string so the ending (name) is visible, insted of the start (drive).
    ''' </summary>
    ''' <param name="strString">string to shorten</param>
    ''' <param name="intWidth">available width for the resulting string</param>
    ''' <param name="oFont">currently used font</param>
    ''' <param name="oFormatFlags">Optinoally choose the flags to format the string like default pathEllipsis or [name] variant "..\\[file]</param>
    Private Shared Function shortenToElipsisString(strString As String, intWidth As Integer, oFont As Font, Optional oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        ' String.Copy gives a separate instance because TextFormatFlags.ModifyString writes the
        ' shortened text into the string passed to MeasureText; without the copy the caller's path
        ' string, such as _strSelectedFilePath, would be overwritten.
        shortenToElipsisString = String.Copy(strString)

        ' PathEllipsis replaces characters in the middle with an ellipsis so the file name at the
        ' end stays visible within intWidth pixels of oFont.
        Dim sizeText = TextRenderer.MeasureText(shortenToElipsisString, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

    End Function
#End Region

#Region "Parameter passing via Delegation"
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
    Public Delegate Function delegateFileSaveDialog() As String
#End Region

End Class

End Namespace
