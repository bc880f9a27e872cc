Imports System.IO
Imports System.Windows.Forms

Public Class EnhancedFileChooseDialogV

#Region "Constructors"

    Sub New()
        InitializeComponent()
    End Sub

    Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        InitializeComponent()
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub

    ''' <summary>
    ''' When a dialog delegate is given, it replaces the built-in dialog entirely, so FileExtension
    ''' and FileExtensionDescription keep their defaults unused.
    ''' </summary>
    Sub New(ByRef dFileOpenDialogDelegate As delegateFileOpenDialog, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        _dFileOpenDialogDelegate = dFileOpenDialogDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub

    Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
        InitializeComponent()
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
    End Sub

    Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        InitializeComponent()
        _frmOpenFileDialog = frmOpenFileDialog
        FileExtension = strFileExtension
        FileExtensionDescription = strFileExtensionDescription
        _dCheckValidFile = dCheckValidFile
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Title of Control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Also sets the text for the PromptLabel</remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Title")> Public Property Title() As String
        Set(ByVal value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set
        Get
            Return strTitle
        End Get
    End Property

    Dim _frmOpenFileDialog As OpenFileDialog

    Dim _strFileExtension As String = "dorterio"
    Dim _strFileExtensionDescription As String = "Garrovik differential parameter file"

    ''' <summary>
    ''' Each instance holds its own copy of the resource images for the validity icon.
    ''' </summary>
    Private imgValid As Image = My.Resources.plain_green
    Private imgNotValid As Image = My.Resources.plain_red


    ''' <summary>
    ''' Set to True only by a successful dialog pick or an existence check. It is read together with
    ''' ValidPathRequired to decide what SelectedFilePath returns.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    ''' <summary>
    ''' Valid Selection read-only property. Keeps the valid
    ''' state of selected File
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property


    ''' <summary>
    ''' Raised by doRefreshValidity after every dialog run and every accepted
    ''' CheckAndSetSelectedFile, even when the value did not change. clearPath does not raise it.
    ''' </summary>
    Public Event ValidSelectionEvent(ByVal bValid As Boolean)


    ''' <summary>
    ''' If the file chosen should have a specific ending and not a valid 
    ''' file format ending, you can make use of a predefined file reading
    ''' and comparing sub. If the value set by this parameter is true, 
    ''' the previous valid file remains valid, otherwise the value will
    ''' be reset.
    ''' </summary>
    ''' <remarks>This CheckValidFileDelegate expects a filepath and must return
    ''' a Boolean value, if the file has the desired content for example the 
    ''' right root folder name. If expecting a specific file ending, the 
    ''' check will be done even before the checkValidFile Sub
    ''' </remarks>
    Public Delegate Function delegateCheckValidFile(ByVal strFilePath As String) As Boolean
    ''' <summary>
    ''' If the file chosen should have a specific ending and not a valid 
    ''' file format ending, you can make use of a predefined file reading
    ''' and comparing sub. If the value set by this parameter is true, 
    ''' the previous valid file remains valid, otherwise the value will
    ''' be reset.
    ''' </summary>
    ''' <remarks>This CheckValidFileDelegate expects a filepath and must return
    ''' a Boolean value, if the file has the desired content for example the 
    ''' right root folder name. If expecting a specific file ending, the 
    ''' check will be done even before the checkValidFile Sub
    ''' </remarks>
    Private _dCheckValidFile As delegateCheckValidFile

    <System.ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal value As delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property


    ''' <summary>
    ''' If the file chosen is not a file directly, but based on custom rules
    ''' a return function that opens a dialog or similar must be implemented to
    ''' get the file path. The file is then automatically checked against the 
    ''' CheckValidFile Sub/Delegate
    ''' </summary>
    ''' <remarks>The OpenFileDialog Delegate must return only one string value, 
    ''' which is the path to the desired file
    ''' </remarks>
    ''' <returns>Function returns what is passed to the set property
    ''' CheckAndSetSelectedFile, the SelectedFile does not have to be a valid
    ''' file path at the time it is passed to the GUI control</returns>
    Delegate Function delegateFileOpenDialog() As String
    Private _dFileOpenDialogDelegate As delegateFileOpenDialog

    Private _strSelectedFilePath As String = ""


    Private _bValidPathRequired As Boolean = True

    Private Const C_CONTROLINDENT As Integer = 7
    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose file..."
    Private _strButtonText As String = "Choose File..."
    Private _strDefaultFolderPath As String = "c:\"
    Private _strFolderPath As String = _strDefaultFolderPath
    Private bOpenDialog As Boolean = True
    Private bUserSelected As Boolean = False
    Private bUpdateIfUserSelected As Boolean = False

    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected folder at startup")> Public Property FolderSelectionStartupPath() As String
        Set(ByVal value As String)
            ' A folder that does not exist falls back to the default "c:\" instead of being
            ' stored.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
        Get
            Return _strFolderPath
        End Get
    End Property

    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Update SelectedFile set via property when folder selected by user, too?")> Public Property UpdateSetSelectedFileIfUserSelected() As Boolean
        Set(ByVal value As Boolean)
            bUpdateIfUserSelected = value
        End Set
        Get
            Return bUpdateIfUserSelected
        End Get
    End Property

    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("ValidPath Required?")> Property ValidPathRequired() As Boolean
        Set(ByVal value As Boolean)
            _bValidPathRequired = value
        End Set
        Get
            Return _bValidPathRequired
        End Get
    End Property


    ''' <summary>
    ''' Use this function to set the path if you do validate this path with the FileCheck function.
    ''' Might be used for a background process setting the file, with reading the file in a Dialog for example
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property CheckAndSetSelectedFile() As String
        Set(ByVal value As String)
            ' Once the user has picked a file through the dialog, values set here are ignored
            ' unless UpdateSetSelectedFileIfUserSelected is True. Before any pick, or after a
            ' cancelled or rejected pick, they always apply.
            If (bUpdateIfUserSelected And bUserSelected) Or Not (bUserSelected) Then
                'To test the path, syntax is customizable, see also CheckValidFile Delegate for the path validity...
                'In Deafult, we check if the file exists...
                If Not (_dCheckValidFile Is Nothing) Then
                    ' When the custom check returns False, the previous path is kept, and file
                    ' existence is not checked on this branch.
                    If _dCheckValidFile.Invoke(value) Then
                        _strSelectedFilePath = value
                        _bValidSelection = True
                    End If
                ElseIf checkValidFilepath(value) Then
                    _strSelectedFilePath = value
                ElseIf Not (ValidPathRequired) Then
                    _strSelectedFilePath = value
                End If

                ' An empty path leaves the remembered folder unchanged.
                doRememberPath(_strSelectedFilePath)

                doRefreshValidity()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Get the selected file path. Use 'ValidSelection'
    ''' and 'ValidPathRequired' to check for validity.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Set to the Selected File Path using the Set property CheckAndSetSelectedFile</remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Selected path to file")> ReadOnly Property SelectedFilePath() As String
        Get
            ' When the selection is invalid and a valid path is required, "" is returned instead
            ' of the stored path.
            If (ValidSelection) Then
                Return _strSelectedFilePath
            Else
                If Not (ValidPathRequired) Then
                    Return _strSelectedFilePath
                Else
                    Return ""
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' File extension to be chosen
    ''' Set to "dorterio" as default.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("File extension")> Property FileExtension() As String
        Set(ByVal value As String)
            ' "*.txt", ".txt" and "txt" all become "txt". The filter adds "*." back when the
            ' dialog is built.
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
        Get
            Return _strFileExtension
        End Get
    End Property

    ''' <summary>
    ''' File type description
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Used only in the File-Chooser Dialog</remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Desription of file format")> Property FileExtensionDescription() As String
        Set(ByVal value As String)
            _strFileExtensionDescription = value
        End Set
        Get
            Return _strFileExtensionDescription
        End Get
    End Property

    ''' <summary>
    ''' Color of the border of the Button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Color of the button"), _
        ComponentModel.DefaultValueAttribute(GetType(Color), "White")> Public Property _BorderColor() As Color
        Set(ByVal value As Color)
            colButton = value
            ' Despite the property name, this sets the button's background color.
            btnChooseFile.BackColor = colButton
            Invalidate()
        End Set
        Get
            Return colButton
        End Get
    End Property

    ''' <summary>
    ''' Text to be displayed on the Button
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Set to Default: Choose File...</remarks>
    <System.ComponentModel.Category("UserDefined Settings"), _
    System.ComponentModel.Description("Button Text")> Property ButtonText() As String
        Set(ByVal value As String)
            _strButtonText = value
            btnChooseFile.Text = _strButtonText
        End Set
        Get
            Return _strButtonText
        End Get
    End Property


#End Region


    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Keeps the button's right edge 2 px inside the control.
        btnChooseFile.Location = New Point(Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
        ' The text box ends where the button ends. Example: Width 264 and a button 100 wide give
        ' button X 162, right edge 262, and a text box width of 262.
        tbFilePath.Width = Width - tbFilePath.Location.X - (Width - (btnChooseFile.Location.X + btnChooseFile.Width))

        'Update Location of Image
        pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)

    End Sub

#Region "GUI Changed"

    ''' <summary>
    ''' Handles the Choose Button, clearing the old path and option,
    ''' executing the DoChooseFileOpen function
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
        ' Validity is cleared before the dialog opens. doChooseFileOpen always sets it again and
        ' refreshes the indicator.
        _bValidSelection = False
        doChooseFileOpen()
    End Sub

    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        MyBase.OnSizeChanged(e)
    End Sub

#End Region


#Region "Refresh UI"

    ''' <summary>
    ''' Only the path, the icon and the text change here. ValidSelectionEvent is not raised and
    ''' bUserSelected is left as it is.
    ''' </summary>
    Public Sub clearPath()
        _strSelectedFilePath = ""
        _bValidSelection = False
        updateValidityIndicator()
    End Sub


    Private Sub updateValidityIndicator()
        If (ValidSelection) Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If
        ' Shows SelectedFilePath, not the raw field, so the box is empty for an invalid selection
        ' when a valid path is required.
        setGUIFilePath(SelectedFilePath)
    End Sub

    ''' <summary>
    ''' Refresh validity of GUI and vaildity
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub doRefreshValidity()
        updateValidityIndicator()
        'Update the Event that holds the selection status
        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub

    Private Sub setGUIFilePath(ByVal strFilePath As String)
        'Trim the Path in front if too long...
        tbFilePath.Text = doShortenToElipsisString(strFilePath, tbFilePath.Width, tbFilePath.Font, TextFormatFlags.PathEllipsis)
    End Sub


#End Region


#Region "File Open Dialog"

    ''' <summary>
    ''' Open OpenFileDialog, filtered to FileExtension/type, check for valid file and refresh GUI
    ''' </summary>
    ''' <remarks>Default method of opening the file in the same folder as before.
    ''' Uses externally defined OpenDialog if one is defined, else uses its own
    ''' dialog. If the extension is not defined, it will default to "dorterio" (=.. for 
    ''' first steps files.) </remarks>
    Sub doChooseFileOpen()
        ' An empty start folder means the remembered folder is used and the current file name is
        ' pre-filled.
        doChooseFileOpen("")
    End Sub

    ''' <summary>
    ''' Open OpenFileDialog, filtered to FileExtension/type, check for valid file and refresh GUI
    ''' </summary>
    ''' <param name="strInitialDirectory">Can be used to set an vertain starting path.</param>
    ''' <remarks>Openes the FileOpenDialog with the predefined Initial Directory/Folder. Uses
    ''' and externals Dialog, if one is defined, else uses its own dialog. If the extension is
    ''' not defined, it will default to "dorterio" (=.. for first steps files.)
    ''' </remarks>
    Sub doChooseFileOpen(ByVal strInitialDirectory As String)

        If Not (_dFileOpenDialogDelegate Is Nothing) Then
            ' The chosen path goes straight into the field. Validity here is whether the file
            ' exists and passes the file check delegate if one is set, and the built-in dialog
            ' settings below are not used.
            _strSelectedFilePath = _dFileOpenDialogDelegate.Invoke()
            _bValidSelection = My.Computer.FileSystem.FileExists(_strSelectedFilePath) AndAlso (_dCheckValidFile Is Nothing OrElse _dCheckValidFile.Invoke(_strSelectedFilePath))
        Else
            If _frmOpenFileDialog Is Nothing Then
                ' The dialog is created once and kept for reuse. A dialog passed to a constructor
                ' is reconfigured on every call, so its FileName, Filter and other settings below
                ' are overwritten.
                _frmOpenFileDialog = New OpenFileDialog
            End If
            _frmOpenFileDialog.FileName = ""
            _frmOpenFileDialog.CheckFileExists = True
            _frmOpenFileDialog.CheckPathExists = True
            _frmOpenFileDialog.AddExtension = True
            _frmOpenFileDialog.Multiselect = False
            _frmOpenFileDialog.RestoreDirectory = False

            ' Example: description "Text" and extension "txt" give "Text (*.txt)|*.txt".
            _frmOpenFileDialog.Filter = FileExtensionDescription & " (*." & FileExtension & ")|*." & FileExtension
            _frmOpenFileDialog.DefaultExt = FileExtension

            ' An explicit start folder that does not exist is ignored, and the dialog keeps
            ' whatever InitialDirectory it had before.
            If Not (strInitialDirectory = "") Then
                If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
                    _frmOpenFileDialog.InitialDirectory = strInitialDirectory
                End If
            Else
                'Check for valid folder
                If My.Computer.FileSystem.DirectoryExists(_strFolderPath) Then
                    _frmOpenFileDialog.InitialDirectory = _strFolderPath
                End If

                'Check for a valid current File
                Try
                    ' The click handler has already cleared the valid flag, so the stored path
                    ' is read, not SelectedFilePath. The Try absorbs exceptions from paths with
                    ' invalid characters.
                    If Not (_strSelectedFilePath = "") Then
                        _frmOpenFileDialog.FileName = System.IO.Path.GetFileName(_strSelectedFilePath).ToString
                    End If
                Catch ex As Exception

                End Try
            End If

            If (_frmOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
                ' Existence is checked again after the dialog returns, whatever its own
                ' CheckFileExists setting did.
                If My.Computer.FileSystem.FileExists(_frmOpenFileDialog.FileName) Then
                    _strSelectedFilePath = _frmOpenFileDialog.FileName

                    'Now let us check if it is the right file for our purposes, that being an overwriting function to replace the following
                    'line...
                    If Not _dCheckValidFile Is Nothing Then
                        If _dCheckValidFile.Invoke(_strSelectedFilePath) Then
                            _bValidSelection = True
                        Else
                            ' A rejected file clears the path, so the remembered folder does not
                            ' move and bUserSelected ends False.
                            _strSelectedFilePath = ""
                            _bValidSelection = False
                        End If
                    Else
                        'If not then Yes it is a valid File
                        _bValidSelection = True
                    End If
                Else
                    'Select Again...
                    _strSelectedFilePath = ""
                    _bValidSelection = False
                End If
            Else
                'Select Again...
                _strSelectedFilePath = ""
                _bValidSelection = False
            End If
        End If

        doRememberPath(_strSelectedFilePath)

        If (_strSelectedFilePath = "") Then
            ' This flag gates CheckAndSetSelectedFile. A cancel or a rejected file lets
            ' programmatic values apply again.
            bUserSelected = False
        Else
            bUserSelected = True
        End If

        'update
        doRefreshValidity()

    End Sub

    ''' <summary>
    ''' Updates the path of the current folder and thus ensures a always same/same
    ''' location of the file chooser when using the userdialog
    ''' </summary>
    ''' <param name="strFilePath"></param>
    ''' <remarks></remarks>
    Private Sub doRememberPath(ByVal strFilePath As String)
        Try
            'Remember UmBaustellen location
            If Not (strFilePath = "") Then
                ' FileInfo throws on a malformed path. The folder is then set to "", which fails
                ' the DirectoryExists test, so the dialog gets no InitialDirectory from it.
                Dim fmi As New FileInfo(strFilePath)
                _strFolderPath = fmi.DirectoryName
            End If
        Catch ex As Exception
            _strFolderPath = ""
        End Try
    End Sub

    ''' <summary>
    ''' See if the file given in the input param exists
    ''' </summary>
    ''' <param name="strFilePath"></param>
    ''' <returns></returns>
    ''' <remarks>Fills _bValidSelection with the result as well.</remarks>
    Private Function checkValidFilepath(ByVal strFilePath As String) As Boolean
        Try
            Dim fmi As New FileInfo(strFilePath)
            ' This is a side effect: callers of this function also change ValidSelection.
            _bValidSelection = fmi.Exists
        Catch ex As Exception
            _bValidSelection = False
        End Try
        Return _bValidSelection
    End Function

#End Region

#Region "Refit content to space"

    ''' <summary>
    ''' Get a string to fit into Pixel width; Appends "..." if neccessary
    ''' </summary>
    ''' <param name="strString">String that must be made shorter</param>
    ''' <param name="intWidth">Width that the string may have</param>
    ''' <param name="oFont">Font one wants to use</param>
    ''' <param name="oFormatFlags">Optional Parameter of the Formatting which defaults to a PathEllipsis</param>
    ''' <returns>String that will fit within the given width when rendered</returns>
    ''' <remarks>Font.FontFamily.GetLineSpacing(oFont.Style) is a possible parameter for the "intWidth" parameter if used on typesetting</remarks>
    Private Shared Function doShortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Font, Optional ByVal oFormatFlags As System.Windows.Forms.TextFormatFlags = TextFormatFlags.PathEllipsis) As String
        Dim strFileNameLong As String = String.Copy(strString)

        'Format String to fit within the intWidth Pixel
        System.Windows.Forms.TextRenderer.MeasureText(strFileNameLong, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

        Return strFileNameLong
    End Function


#End Region

#Region "File Extend GUI"
    Private Sub EnhancedFileChooseDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub
#End Region
End Class
