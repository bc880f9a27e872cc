Namespace FileDialog
Public Class EnhancedFileSaveDialogV
#Region "Members"
    Private _frmSaveFileDialog As SaveFileDialog
    ''' <summary>
    ''' Callback style delegate that is called when we open the SaveFileDialog
    ''' </summary>
    ''' <returns>Path to the file.</returns>
    Delegate Function delegateFileSaveDialog() As String
    ''' <summary>
    ''' Callback style delegate that is called after we open the SaveFileDialog
    ''' to let the parent decide if a file path is valid.
    ''' </summary>
    ''' <param name="strFilePath">Path to the file.</param>
    ''' <returns>True if the file path is a valid selection.</returns>
    Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
    Private _dFileSaveDialogDelegate As delegateFileSaveDialog
    Private _dCheckValidFile As delegateCheckValidFile
    ''' <summary>
    ''' Default file extension when saving if no filter is set.
    ''' </summary>
    Private _strFileExtension As String = "ext"
    Const C_CONTROLINDENT As Integer = 7
    Private imgValid As Image = My.Resources.plain_green
    ''' <summary>
    ''' The designer also starts the indicator on the red image, matching the initial invalid state.
    ''' </summary>
    Private imgNotValid As Image = My.Resources.plain_red
    ''' <summary>
    ''' Holds the result of the last validity check.
    ''' <seealso cref="ValidSelection()"/>
    ''' <seealso cref="SelectedFilePath()"/>
    ''' </summary>
    Private _bValidSelection As Boolean = False
    ''' <summary>
    ''' Holds a copy of the path to the selected file.
    ''' <seealso cref="ValidSelection()"/>
    ''' <seealso cref="SelectedFilePath()"/>
    ''' </summary>
    Private _strSelectedFilePath As String = ""
    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose your file..."
    Private _strButtonText As String = "Choose File..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' The folder we are showing files in.
    ''' </summary>
    ''' <remarks>This is changed when we choose a file</remarks>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' Used to prevent the button from being clicked twice in the circumstance when the form is waiting on the user.
    ''' </summary>
    Private bLock As Boolean = False
    ''' <summary>
    ''' Let's us know when the parent sets the path or the user sets a new path
    ''' </summary>
    ''' <param name="bValid">True if valid</param>
    Public Event ValidSelectionEvent(ByVal bValid As Boolean)
    Private bDisposed As Boolean = False
#End Region
#Region "Constructor"
    ''' <summary>
    ''' With no extension added, the dialog gets the all-files filter and the default extension
    ''' stays "ext".
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        ' The setter strips "*" and "." from the extension passed in.
        DefaultFileExtension = strFileExtension
    End Sub
    ''' <summary>
    ''' Use the given delegate to get folder selection
    ''' </summary>
    ''' <param name="dFileSaveDialogDelegate">Selects a file to save.</param>
    ''' <param name="dCheckValidFile">Checks validity and lets the user know when the selection is changed</param>
    Public Sub New(ByRef dFileSaveDialogDelegate As delegateFileSaveDialog, ByRef dCheckValidFile As delegateCheckValidFile)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _dFileSaveDialogDelegate = dFileSaveDialogDelegate
        _dCheckValidFile = dCheckValidFile

    End Sub
    ''' <summary>
    ''' Use the given SaveFileDialog as the FileDialogSave
    ''' </summary>
    ''' <param name="frmSaveFileDialog">The SaveFileDialog we will use to get file locations.</param>
    Public Sub New(ByVal frmSaveFileDialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmSaveFileDialog = frmSaveFileDialog
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension
    End Sub
    ''' <summary>
    ''' Use the given SaveFileDialog as the FileDialogSave
    ''' </summary>
    ''' <param name="frmSaveFileDialog">The SaveFileDialog we will use to get file locations.</param>
    ''' <param name="dCheckValidFile">Checks validity and lets the user know when the selection is changed</param>
    Public Sub New(ByVal frmSaveFileDialog As SaveFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmSaveFileDialog = frmSaveFileDialog
        FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
        DefaultFileExtension = strFileExtension
        _dCheckValidFile = dCheckValidFile

    End Sub
    ''' <summary>
    ''' The finalizer runs with disposing False, so child controls are not touched; only the flag is
    ''' set and the base is called.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Try
            ' only perform if this hasn't already been disposed
            Dispose(False)
        Finally
            MyBase.Finalize()
        End Try
    End Sub
    ''' <summary>
    ''' This only hides the base Dispose. Calls through a Component or IDisposable reference reach
    ''' the base method, which also ends in Dispose(True).
    ''' </summary>
    Public Overloads Sub Dispose()
        GC.SuppressFinalize(Me)
        Dispose(True)
    End Sub
    Private Sub EnhancedFileSaveDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
#End Region
#Region "Properties"
    ''' <summary>
    ''' Title (above button and filepath)
    ''' </summary>
    <System.ComponentModel.Description("Title"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set
    End Property
    ''' <summary>
    ''' Result of last checkFileValidity() check.
    ''' </summary>
    ''' <value>True if the file exists.</value>
    ''' <returns>True if the previous file existence check is true.</returns>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property
    ''' <summary>
    ''' Callback style delegate that is called after we open the FileSaveDialog
    ''' to let the parent decide if a file path is valid.
    ''' </summary>
    ''' <value>Result of parent's decision.</value>
    ''' <returns>True if the parent deems the file path a valid selection.</returns>
    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal value As delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property
    ''' <summary>
    ''' Changes the default path to a user specified path.
    ''' </summary>
    ''' <value>An existing folder path.</value>
    ''' <returns>The default path or the first user specified path to exist.</returns>
    ''' <remarks>Set this path prior to opening the FileSaveDialog in order to specify the behavior of this control.</remarks>
    <System.ComponentModel.Description("Selected folder at startup"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal value As String)
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                ' An invalid value resets to the default folder, not to the previous value.
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property
    ''' <summary>
    ''' Path to the selected file.
    ''' </summary>
    ''' <value>Sets the path to the file so long as it exists.</value>
    ''' <returns>If the previous file existence check is true then return that file path, no matter what.</returns>
    ''' <remarks>This usually returns what the user selected.</remarks>
    <System.ComponentModel.Description("Selected path to file"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property SelectedFilePath() As String
        Get
            If ValidSelection Then
                Return _strSelectedFilePath
            Else
                ' A stored path is hidden while the last check failed.
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            _strSelectedFilePath = value
            ' The check uses the callback when one is set, otherwise file existence. This setter
            ' does not raise ValidSelectionEvent; only chooseFileSave does.
            _bValidSelection = checkFileValidity()
            updateValidityIndicator()
        End Set
    End Property
    ''' <summary>
    ''' Is the default file extension used if no filter is set.
    ''' </summary>
    <System.ComponentModel.Description("Default file extension"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property DefaultFileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal value As String)
            'Clean
            value = value.Replace("*", "")
            ' Example: "*.txt" becomes "txt". A Nothing value throws at the first Replace.
            value = value.Replace(".", "")
            _strFileExtension = value
        End Set
    End Property
    ''' <summary>
    ''' Repaint if a property is changed
    ''' </summary>
    Private Sub changedProperties(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Me.Invalidate()
    End Sub
    ''' <summary>
    ''' Allows enumeration of the filters for the FileDialogOpen
    ''' </summary>
    Private WithEvents lstFileExtensions As System.Collections.Generic.List(Of FileExtension) = New System.Collections.Generic.List(Of FileExtension)
    ''' <summary>
    ''' Specifies allowed file types
    ''' </summary>
    <System.ComponentModel.Description("Description of file format"), _
    System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.DesignerSerializationVisibilityAttribute(System.ComponentModel.DesignerSerializationVisibility.Content)> _
    Public Property FileExtensionList() As System.Collections.Generic.List(Of FileExtension)
        Get
            Return lstFileExtensions
        End Get
        Set(ByVal value As System.Collections.Generic.List(Of FileExtension))
            lstFileExtensions = value

            If Not IsNothing(lstFileExtensions) Then
                ' Removing before adding keeps a reassigned list from being subscribed twice.
                ' Items added to the list later, including those added by the constructors, are
                ' not hooked.
                For Each oFileExtension As FileExtension In lstFileExtensions
                    'Remove the event
                    RemoveHandler oFileExtension.PropertyChanged, AddressOf changedProperties
                    'Add the event
                    'To repaint if a property is changed
                    AddHandler oFileExtension.PropertyChanged, AddressOf changedProperties
                Next
            End If
        End Set
    End Property

    ''' <summary>
    ''' Combines the filters for the FileDialogOpen
    ''' </summary>
    Private ReadOnly Property FilterList() As String
        Get
            Dim oFilter As FileDialogFilterBuilder = New FileDialogFilterBuilder
            'This is built so it looks like
            'Result = "Matlab m-file (*.m)|*.m;|Adobe Flash (.swf)|*.swf;"
            'if there are no files, build a complex filter so that the file dialog does not complain about lacking filters
            If Not IsNothing(FileExtensionList) AndAlso FileExtensionList.Count > 0 Then
                For Each oFileExtension As FileExtension In FileExtensionList
                    oFilter.Infos.Add(New FilterInfo(oFileExtension.Description, oFileExtension.FileExtensions))
                Next
            Else
                oFilter.addAllFileTypes("Any File Type")
            End If
            ' The filter string is rebuilt on every call, so list changes apply at the next dialog
            ' open.
            Return oFilter.toFilterString()
        End Get
    End Property
    ''' <summary>
    ''' Color of the border
    ''' </summary>
    ''' <value>Border color</value>
    ''' <returns>Current border color</returns>
    <System.ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White"), _
    System.ComponentModel.Description("Color of the button"), _
    System.ComponentModel.Category("UserDefined Settings")> _
    Public Property BorderColor() As Color
        Get
            Return colButton
        End Get
        Set(ByVal value As Color)
            ' Despite the property name, this colors the button.
            colButton = value
            btnChooseFile.BackColor = colButton
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.Description("Button Text"), _
    System.ComponentModel.Category("UserDefined Settings")> _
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
#Region "Events"

    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Example at width 264 with a 100 wide button: button X = 162, path box width = 264 - 100
        ' - 7 = 157, indicator X = 162 + 100 - 16 = 246, right-aligned with the button.
        btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        tbFilePath.Width = Me.Width - btnChooseFile.Width - C_CONTROLINDENT
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
    End Sub
    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        'Verify single entrance
        If bLock Then Return

        'set the lock
        bLock = True

        'Try because we want to unlock no matter what happens
        Try
            'File path has not been validated
            _bValidSelection = False

            ' Validity is cleared before the dialog opens, so ValidSelection reads False while the
            ' dialog is showing. It also makes SelectedFilePath return "", so the file name is
            ' preselected from the stored path.
            chooseFileSave()
        Finally
            'unlock the button
            bLock = False
        End Try

    End Sub
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub
#End Region
#Region "Methods"
    ''' <summary>
    ''' Clears the saved path.
    ''' </summary>
    Public Sub clearPath()

        'Clear the values
        _strSelectedFilePath = ""
        _bValidSelection = False

        'Update the GUI
        updateValidityIndicator()
    End Sub

    ''' <summary>
    ''' Refreshes the Valid/NotValid icon so that it matches if the selected file is valid or not.
    ''' </summary>
    Private Sub updateValidityIndicator()

        'Enable or disable the indicator
        If ValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        ' SelectedFilePath is "" when invalid, so an invalid selection shows an empty box.
        setGUIFilePath(SelectedFilePath)
    End Sub

    ''' <summary>
    ''' Displays the current file path in the path box
    ''' </summary>
    ''' <param name="strFilePath">Path to file.</param>
    Private Sub setGUIFilePath(ByVal strFilePath As String)
        ' The text is shortened for the box's width at this moment; a later resize does not
        ' shorten it again.
        tbFilePath.Text = shortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub

    ''' <summary>
    ''' When the selection is changed, this ValidSelectionEvent will fire
    ''' </summary>
    Private Sub refreshValidity()
        updateValidityIndicator()
        ' The event is raised on every call, even when validity has not changed, and only after
        ' the indicator is updated.
        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub

    ''' <summary>
    ''' Checks whether the selected file path is valid.
    ''' </summary>
    Private Function checkFileValidity() As Boolean
        Dim bResult As Boolean = False
        'If there's a delegate, use it
        If Not IsNothing(_dCheckValidFile) Then
            ' The callback may receive an empty path after clearPath or a cancelled dialog.
            bResult = _dCheckValidFile.Invoke(_strSelectedFilePath)
        Else
            bResult = My.Computer.FileSystem.FileExists(_strSelectedFilePath)
        End If
        Return bResult
    End Function

    ''' <summary>
    ''' Select a file from the initial default folder. Be sure to set a filter for Extension
    ''' </summary>
    Public Sub chooseFileSave()
        chooseFileSave("")
    End Sub

    ''' <summary>
    ''' Opens a dialog that allows the user to select a file. Be sure to set a filter for Extension
    ''' Only updates the results if the folder still exists.
    ''' </summary>
    ''' <param name="strInitialDirectory">Sets the initial directory to this folder if the folder still exists.</param>
    Public Sub chooseFileSave(ByVal strInitialDirectory As String)

        If Not IsNothing(_dFileSaveDialogDelegate) Then

            'Parent handles creating and setting up the file dialog.
            _strSelectedFilePath = _dFileSaveDialogDelegate.Invoke
            ' In this branch a non-empty returned name is valid unless the validation callback
            ' rejects it.
            _bValidSelection = _strSelectedFilePath <> "" AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))

        Else

            'We handle directing the parent to set up the file dialog
            If IsNothing(_frmSaveFileDialog) Then
                ' The dialog is created once and reused, so settings not reset below, such as
                ' InitialDirectory and FileName, carry over to the next open. A dialog passed to a
                ' constructor has its settings overwritten here.
                _frmSaveFileDialog = New SaveFileDialog
            End If

            'We set defaults
            _frmSaveFileDialog.CheckPathExists = True
            _frmSaveFileDialog.AddExtension = True
            ' With RestoreDirectory False, the process's current directory may be left at the
            ' folder the user browsed to.
            _frmSaveFileDialog.RestoreDirectory = False

            'We set the filter
            _frmSaveFileDialog.Filter = FilterList()
            _frmSaveFileDialog.DefaultExt = DefaultFileExtension

            If strInitialDirectory <> "" Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    ' A missing folder is ignored, and the reused dialog keeps whatever
                    ' InitialDirectory it had before.
                    _frmSaveFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                'If there is a selected file, the OpenFileDialog1 will open the folder where it was last set.
                'Setting the directory to the file forces the OpenFileDialog1 to open the folder with the selected file.
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmSaveFileDialog.InitialDirectory = _strFolderPath
                End If
                'If there is a previous file selected, try and select it
                Try
                    If _strSelectedFilePath <> "" Then
                        ' Only the file name is passed; the folder comes from InitialDirectory
                        ' above.
                        _frmSaveFileDialog.FileName = System.IO.Path.GetFileName(_strSelectedFilePath)
                    End If
                Catch ex As Exception

                End Try
            End If

            'We tell them to get the file.
            If _frmSaveFileDialog.ShowDialog() = DialogResult.OK Then
                'We get the selection
                If My.Computer.FileSystem.DirectoryExists(System.IO.Path.GetDirectoryName(_frmSaveFileDialog.FileName)) Then
                    _strSelectedFilePath = _frmSaveFileDialog.FileName
                    'Check validity of the file after selection
                    'In the future this will fall to the FileSaveDialog control but until then a delegate is the best way to handle this
                    If Not IsNothing(_dCheckValidFile) Then
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) Then
                            _bValidSelection = True
                        Else
                            ' A path the callback rejects is discarded rather than kept as an
                            ' invalid selection.
                            _strSelectedFilePath = ""
                            _bValidSelection = False
                        End If
                    Else
                        'confirmed selection
                        _bValidSelection = True
                    End If
                Else
                    _strSelectedFilePath = ""
                    _bValidSelection = False
                End If
            Else
                'if dialog was cancelled
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If

        End If

        'Remember the path
        rememberPath(_strSelectedFilePath)

        'Print out the selection to the textbox
        tbFilePath.Text = shortenToElipsisString(_strSelectedFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)

        'refresh GUI
        refreshValidity()

    End Sub

    ''' <summary>
    ''' Save for reference the name of the folder so we don't have to recalculate it
    ''' </summary>
    ''' <param name="strFilePath">Path to the file.</param>
    ''' <remarks>If the file is <em>c:\folder1\folder2\file.txt</em> then _strFolderPath turns to <em>c:\folder1\folder2</em></remarks>
    Private Sub rememberPath(ByVal strFilePath As String)
        Try
            'Remember the folder selected
            If strFilePath <> "" Then
                Dim oFileInfo As New System.IO.FileInfo(strFilePath)
                _strFolderPath = oFileInfo.DirectoryName
            End If
        Catch ex As Exception
            ' The empty folder fails DirectoryExists, so the next open does not set
            ' InitialDirectory from it.
            _strFolderPath = ""
        End Try
    End Sub

    ''' <summary>
    ''' Given a string, truncate it to fit the width provided by concatenating the end with an elipsis(...)
    ''' </summary>
    ''' <param name="strString">The string to manipulate.</param>
    ''' <param name="intWidth">The maximum width.</param>
    ''' <param name="oFont">The Font to use.</param>
    ''' <param name="oFormatFlags">Format flags, default is FileFormatFlags.PathEllipsis.</param>
    ''' <returns>The string with an elipsis at the end that is short enough to fit in the space.</returns>
    Private Shared Function shortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As System.Drawing.Font, Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        ' ModifyString makes MeasureText write the shortened text into the string it is given, so
        ' a copy is measured to keep the caller's string untouched.
        Dim strShorten As String = String.Copy(strString)
        'Shortens the string to whatever can fit with the width
        TextRenderer.MeasureText(strShorten, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)
        Return strShorten
    End Function

#End Region
End Class
End Namespace
