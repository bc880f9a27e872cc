' Provides a user control that lets the user pick a folder, shows the files found in it in a
' checked list, and reports whether at least one file is checked. A click on the button runs
' doChooseFolder, which gets a folder and a file array from a caller-supplied browse delegate or
' from a FolderBrowserDialog. It then keeps only the files the check delegate accepts, fills the
' list with every item checked, and recomputes validity. The shared flag _bValidSelection is
' recomputed by doRefreshValidity and the ItemCheck handler, and doSetValidImages turns it into
' the status image, the shortened path text and ValidSelectionEvent. SelectedFiles and
' SelectedBaseFolder read the outcome afterwards.
Imports System.IO

Public Class EnhancedFolderChooseDialog
    Private _frmFolderBrowserDialog As FolderBrowserDialog
    ''' <summary>
    ''' When set, this delegate replaces the built-in dialog entirely in doChooseFolder, so
    ''' _frmFolderBrowserDialog is then never shown.
    ''' </summary>
    Private _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog
    ''' <summary>
    ''' Returns the chosen folder and must fill the ByRef file array itself, because no extension
    ''' filter is applied on this path.
    ''' </summary>
    Public Delegate Function delegateFolderBrowserDialog(ByRef arFiles As System.IO.FileInfo()) As String
    Private _dCheckValidFile As delegateCheckValidFile
    ''' <summary>
    ''' Called once per listed file with its full path; returning False drops that file from the
    ''' list.
    ''' </summary>
    Public Delegate Function delegateCheckValidFile(strFilePath As String) As Boolean

    Private _strFileExtension As String = "lpf"
    Private _strDescription As String = "Please choose folder with parameter files..."
    Private _strDefaultFolderPath As String = "c:\"
    ''' <summary>
    ''' Starts at the default folder and is overwritten by FolderSelectionStartupPath and by each
    ''' browse, so it is both the dialog's start path and the reported base folder.
    ''' </summary>
    Private _strFolderPath As String = _strDefaultFolderPath
    ''' <summary>
    ''' True only while at least one list item is checked.
    ''' </summary>
    Private _bValidSelection As Boolean = False
    Private _bValidPathRequired As Boolean = True
    Dim imgValid As Image = My.Resources.plain_green
    Dim imgNotValid As Image = My.Resources.plain_red
    ''' <summary>
    ''' Horizontal space, in pixels, kept between the path text box and the button during layout.
    ''' </summary>
    Const C_CONTROLINDENT = 7
    Private colButton As Color = Color.White
    Private strTitle As String = "Please choose your folder..."
    Private _strButtonText As String = "Choose Folder..."


#Region "Constructors"
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal strFileExtension As String, ByVal strDescription As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.FileExtension = strFileExtension
        Me.Description = strDescription

    End Sub

    ''' <summary>
    ''' With this overload the caller's browse delegate supplies both folder and files, and the
    ''' optional check delegate filters them; extension and description keep their defaults.
    ''' </summary>
    Public Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog, ByRef dCheckValidFile As delegateCheckValidFile)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
        _dCheckValidFile = dCheckValidFile
    End Sub

    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, ByVal strDescription As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.FileExtension = strFileExtension
        Me.Description = strDescription
    End Sub

    ''' <summary>
    ''' The startup path is routed through FolderSelectionStartupPath, so a folder that does not
    ''' exist falls back to the default folder.
    ''' </summary>
    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.FileExtension = strFileExtension
        Me.Description = strDescription
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath
    End Sub

    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, ByVal strDescription As String, ByRef dCheckValidFile As delegateCheckValidFile)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.FileExtension = strFileExtension
        Me.Description = strDescription
        _dCheckValidFile = dCheckValidFile
    End Sub

    Public Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, ByVal strFileExtension As String, ByVal strDescription As String, ByVal strFolderSelectionStartupPath As String, ByRef dCheckValidFile As delegateCheckValidFile)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _frmFolderBrowserDialog = frmFolderBrowserDialog
        Me.FileExtension = strFileExtension
        Me.Description = strDescription
        Me.FolderSelectionStartupPath = strFolderSelectionStartupPath
        _dCheckValidFile = dCheckValidFile
    End Sub
#End Region
#Region "Properties"
#Region "Non Browseable"
    ''' <summary>
    ''' Raised from doSetValidImages after every folder choice and every check change, carrying the
    ''' recomputed validity.
    ''' </summary>
    Public Event ValidSelectionEvent(ByVal bValid As Boolean)
    <ComponentModel.Category("UserDefined Settings"), _
    ComponentModel.Description("Title")>
    Public Property Title() As String
        Get
            Return strTitle
        End Get
        Set(ByVal value As String)
            strTitle = value
            lblTitle.Text = strTitle
        End Set
    End Property
    <ComponentModel.Browsable(False)> _
    Public ReadOnly Property ValidSelection() As Boolean
        Get
            Return _bValidSelection
        End Get
    End Property
    <ComponentModel.Browsable(False)> _
    Public WriteOnly Property CheckValidFileDelegate() As delegateCheckValidFile
        Set(ByVal value As delegateCheckValidFile)
            _dCheckValidFile = value
        End Set
    End Property

#End Region
#Region "Browseable"
 
    ''' <summary>
    ''' Gets the selected files for parsing
    ''' </summary>
    <ComponentModel.Description("Selected files in base folder"), _
    ComponentModel.Category("UserDefined Settings")>
    Public ReadOnly Property SelectedFiles() As List(Of System.IO.FileInfo)
        Get
            ' The property name acts as the return variable; without a valid selection the result
            ' is an empty list, never Nothing.
            SelectedFiles = New List(Of System.IO.FileInfo)
            If ValidSelection Then
                For ix As Integer = 0 To clbFiles.Items.Count - 1
                    If clbFiles.GetItemCheckState(ix) = CheckState.Checked Then
                        SelectedFiles.Add(clbFiles.Items(ix))
                    End If
                Next
            End If
        End Get
    End Property


    ''' <summary>
    ''' Determines whether an invalid path or no base folder is allowed.  BY default, ValidPathRequired = True which means that an invalid Base Folder path will return an empty string.  
    ''' </summary>
    <ComponentModel.Category("UserDefined Settings"), _
    ComponentModel.Description("ValidPath Required?")>
    Public Property ValidPathRequired() As Boolean
        Get
            Return _bValidPathRequired
        End Get
        Set(ByVal value As Boolean)
            _bValidPathRequired = value
        End Set
    End Property



    ''' <summary>
    ''' Gets the selected base folder selected
    ''' </summary>
    <ComponentModel.Description("Selected base folder"), _
    ComponentModel.Category("UserDefined Settings")>
    Public ReadOnly Property SelectedBaseFolder() As String
        Get
            ' A valid selection returns the path; otherwise the path is returned only when
            ' ValidPathRequired is False, else an empty string.
            If _bValidSelection Then
                Return _strFolderPath
            ElseIf Not ValidPathRequired Then
                Return _strFolderPath

            Else
                Return ""
            End If
        End Get
    End Property


    ''' <summary>
    ''' Gets/Sets the extension used to filter the files
    ''' </summary>
    <ComponentModel.Description("Filter files with by extension"), _
    ComponentModel.Category("UserDefined Settings")>
    Public Property FileExtension() As String
        Get
            Return _strFileExtension
        End Get
        Set(ByVal value As String)
            ' Wildcards and dots are stripped, so "*.lpf" and ".lpf" both become "lpf";
            ' doChooseFolder adds "*." back when building the search pattern.
            _strFileExtension = value.Replace("*", "").Replace(".", "")
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the description on the dialog selection
    ''' </summary>
    <ComponentModel.Description("Description for dialog"), _
    ComponentModel.Category("UserDefined Settings")>
    Public Property Description() As String
        Get
            Return _strDescription
        End Get
        Set(ByVal value As String)
            _strDescription = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/sets the default location for the folder select dialog
    ''' </summary>
    <ComponentModel.Description("Selected folder at startup"), _
    ComponentModel.Category("UserDefined Settings")>
    Public Property FolderSelectionStartupPath() As String
        Get
            Return _strFolderPath
        End Get
        Set(ByVal value As String)
            ' A folder that does not exist is replaced by the default folder rather than stored.
            If My.Computer.FileSystem.DirectoryExists(value) Then
                _strFolderPath = value
            Else
                _strFolderPath = _strDefaultFolderPath
            End If
        End Set
    End Property

    <System.ComponentModel.Description("Color of the button"), _
    ComponentModel.Category("UserDefined Settings"), _
    ComponentModel.DefaultValue(GetType(System.Drawing.Color), "White")> _
    Public Property _BorderColor() As System.Drawing.Color
        Get
            Return colButton
        End Get
        Set(ByVal Value As System.Drawing.Color)
            colButton = Value
            ' The value is applied to the choose button's background.
            btnChooseFolder.BackColor = colButton
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Description("Button Text"), _
    ComponentModel.Category("UserDefined Settings")> _
    Public Property ButtonText() As String
        Get
            Return _strButtonText
        End Get
        Set(value As String)
            _strButtonText = value
            btnChooseFolder.Text = _strButtonText
        End Set
    End Property

#End Region
#End Region
#Region "Form Handling"
    Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout

        ' The file list fills the full width and the height below its own top edge.
        clbFiles.Width = Me.Width

        clbFiles.Height = Me.Height - clbFiles.Location.Y

        ' Right-aligns the button with a 2 pixel margin; for a 300 pixel wide control and a 100
        ' pixel button it lands at x = 198 and the text box becomes 300 - 100 - 7 = 193 pixels
        ' wide.
        btnChooseFolder.Location = New Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)

        tbFilePath.Width = Me.Width - btnChooseFolder.Width - C_CONTROLINDENT

        ' Puts the status image flush with the button's right edge, keeping its vertical position.
        pbValidSelection.Location = New Point(btnChooseFolder.Location.X + btnChooseFolder.Width - pbValidSelection.Width, pbValidSelection.Location.Y)

    End Sub
    Private Sub btnChooseFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnChooseFolder.Click
        ' The selection counts as invalid until doChooseFolder rebuilds the list and
        ' doRefreshValidity decides again.
        _bValidSelection = False
        doChooseFolder()

    End Sub
    Protected Overrides Sub OnSizeChanged(e As System.EventArgs)
        MyBase.OnSizeChanged(e)

    End Sub
    Private Sub doRefreshValidity()
        _bValidSelection = False

        ' An empty list leaves the flag False.
        For ix As Integer = 0 To clbFiles.Items.Count - 1
            If clbFiles.GetItemCheckState(ix) = CheckState.Checked Then
                _bValidSelection = True
                Exit For
            End If
        Next

        doSetValidImages()
    End Sub

    Private Sub doSetValidImages()
        If ValidSelection Then
            pbValidSelection.Image = imgValid
        Else
            pbValidSelection.Image = imgNotValid
        End If

        ' Must run after the flag is set, because SelectedBaseFolder depends on it; an invalid
        ' selection with ValidPathRequired True shows an empty box.
        tbFilePath.Text = doShortenToElipsisString(SelectedBaseFolder, tbFilePath.Width, tbFilePath.Font)
        RaiseEvent ValidSelectionEvent(ValidSelection)
    End Sub
#End Region
#Region "Functionality"
    ''' <summary>
    ''' Call the Folder Browse Dialog
    ''' </summary>
    Public Sub doChooseFolder()
        Dim strFolder As String = ""
        Dim dirFolder As System.IO.DirectoryInfo
        ' Zero-length array, so a cancelled dialog or a missing folder clears the list instead of
        ' passing Nothing to AddRange.
        Dim arFiles As System.IO.FileInfo() = New System.IO.FileInfo(-1) {}


        ' A supplied browse delegate replaces the built-in dialog. It must fill arFiles itself
        ' because no extension filter is applied, and a non-empty folder it returns is stored
        ' in _strFolderPath.
        If _dFolderBrowserDialogDelegate IsNot Nothing Then
            strFolder = _dFolderBrowserDialogDelegate.Invoke(arFiles)
            If Not String.IsNullOrEmpty(strFolder) Then
                _strFolderPath = strFolder
            End If

        Else

            If _frmFolderBrowserDialog Is Nothing Then
                _frmFolderBrowserDialog = New FolderBrowserDialog
            End If

            With _frmFolderBrowserDialog
                .Description = Me.Description
                .ShowNewFolderButton = False
                ' Browsing is rooted at the desktop, and the dialog opens on the current folder
                ' path.
                .RootFolder = Environment.SpecialFolder.Desktop
                .SelectedPath = _strFolderPath
              
            End With
            If _frmFolderBrowserDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
                strFolder = _frmFolderBrowserDialog.SelectedPath

                dirFolder = New DirectoryInfo(strFolder)
                If dirFolder.Exists Then
                    If _strFileExtension = "" Then
                        ' The "*" is written back to the field, so later calls and the
                        ' FileExtension getter both see "*" and every file is listed.
                        _strFileExtension = "*"
                    End If
                    arFiles = dirFolder.GetFiles("*." & _strFileExtension)
                End If
            End If
            ' Copied whether or not OK was chosen, so after a cancel the path is whatever
            ' SelectedPath holds at that point.
            _strFolderPath = _frmFolderBrowserDialog.SelectedPath
        End If


        If _dCheckValidFile IsNot Nothing Then
            Dim liValidFiles As New List(Of FileInfo)
            Dim ix As Integer = 0
            Dim fiFile As System.IO.FileInfo
            ' ix advances in step with the For Each, so arFiles(ix) is the same file as fiFile.
            For Each fiFile In arFiles
                If _dCheckValidFile.Invoke(fiFile.FullName) Then
                    liValidFiles.Add(arFiles(ix))
                End If
                ix += 1
            Next
            arFiles = liValidFiles.ToArray
        End If

        clbFiles.Items.Clear()
        clbFiles.Items.AddRange(arFiles)
        ' With CheckOnClick a single click toggles an item instead of first selecting it.
        clbFiles.CheckOnClick = True
        For ix1 As Integer = 0 To clbFiles.Items.Count - 1
            ' Every file starts checked, so a non-empty list is valid at once; each call also
            ' raises ItemCheck, and doRefreshValidity then recomputes from the final states.
            clbFiles.SetItemCheckState(ix1, CheckState.Checked)
        Next

        doRefreshValidity()

    End Sub

    Private Shared Function doShortenToElipsisString(ByVal strString As String, ByVal intWidth As Integer, ByVal oFont As Drawing.Font, Optional ByVal oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String

        ' MeasureText with ModifyString writes the shortened text into the string it is given, so
        ' a fresh copy is passed to keep the caller's string unchanged.
        doShortenToElipsisString = String.Copy(strString)

        ' PathEllipsis keeps the start and end of a long path and replaces the middle with an
        ' ellipsis until it fits intWidth.
        TextRenderer.MeasureText(doShortenToElipsisString, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

    End Function


    ''' <summary>
    ''' ItemCheck fires before the item's state changes, so the changing item is judged by
    ''' e.NewValue and every other item by its current state.
    ''' </summary>
    Private Sub clbFiles_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles clbFiles.ItemCheck

        _bValidSelection = False
        For ix As Integer = 0 To clbFiles.Items.Count - 1
            ' Checking any item makes the selection valid at once.
            If e.Index = ix And e.NewValue = CheckState.Checked Then
                _bValidSelection = True
                Exit For
            End If
            ' Unchecking the last checked item finds no other checked item, so the flag stays
            ' False.
            If Not e.Index = ix And clbFiles.GetItemCheckState(ix) = CheckState.Checked Then
                _bValidSelection = True
                Exit For
            End If
        Next
        doSetValidImages()
    End Sub

    Private Sub EnhancedFolderChooseDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
#End Region
End Class
