Namespace FileDialog

Public Class EnhancedFileChooseDialogV
#Region "hidden variables"
		Private _frmOpenFileDialog As OpenFileDialog
		Private _dFileOpenDialogDelegate As Func(Of String)

		Private _dCheckValidFile As Predicate(Of String)
		Private _strFileExtension As String = "ext"

		Private ReadOnly imgValid As Image = My.Resources.plain_green
		Private ReadOnly imgNotValid As Image = My.Resources.plain_red

		Private oFileSelection As New Tools.Utilities.FilePathHandler()

		Private _bConvertToRelativePath As Boolean = False
		Private _bShowRelativePathCheckbox As Boolean = False
		Private colButton As Color = Color.White

		Private strTitle As String = "Please choose file..."
		Private _strButtonText As String = "Choose File..."
		Private _strDefaultFolderPath As String = "c:\"
		''' <summary>
		''' This relies on _strDefaultFolderPath being declared above, because initializers run in
		''' declaration order.
		''' </summary>
		Private _strFolderPath As String = _strDefaultFolderPath

		Dim bOpenDialog As Boolean = True
		Dim bUserSelected As Boolean = False

		Private bLock As Boolean = False

#End Region


		Public Event ValidSelectionEvent(ByVal bValid As Boolean)

		Public Sub New()
			InitializeComponent()
		End Sub

		''' <summary>
		''' for a file with a single extension
		''' </summary>
		Public Sub New(ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)

			InitializeComponent()

			FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
			Me.DefaultFileExtension = strFileExtension

		End Sub

		''' <summary>
		''' with a OpenFileDialog open as a standard dialog box
		''' </summary>
		''' <param name="dFileOpenDialogDelegate">Function that after the completion of successful selection the selected on-disk path to be treated as valid </param>
		''' <param name="dCheckValidFile">Predicate that custom check validity of selected on-disk path</param>
		Public Sub New(ByRef dFileOpenDialogDelegate As Func(Of String), ByRef dCheckValidFile As Predicate(Of String))
			' Chaining to New() runs InitializeComponent before the fields are assigned.
			Me.New()
			_dFileOpenDialogDelegate = dFileOpenDialogDelegate
			_dCheckValidFile = dCheckValidFile
		End Sub

		''' <summary>
		''' with OpenFileDialog where multiple extensions and a wildcard may be
		''' defined
		''' </summary>
		Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String)
			Me.New()
			_frmOpenFileDialog = frmOpenFileDialog
			FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
			Me.DefaultFileExtension = strFileExtension
		End Sub

		''' <summary>
		''' with OpenFileDialog where multiple extensions and a wildcard may be
		''' defined
		''' </summary>
		Public Sub New(ByVal frmOpenFileDialog As OpenFileDialog, ByVal strFileExtension As String, ByVal strFileExtensionDescription As String, ByRef dCheckValidFile As Predicate(Of String))
			Me.New()
			_frmOpenFileDialog = frmOpenFileDialog
			FileExtensionList.Add(New FileExtension(strFileExtension, strFileExtensionDescription))
			Me.DefaultFileExtension = strFileExtension
			_dCheckValidFile = dCheckValidFile
		End Sub

		''' <summary>
		''' Set in the Finally of Dispose(Boolean), so repeated calls skip disposing the children
		''' again.
		''' </summary>
		Private bDisposed As Boolean = False

		''' <summary>
		''' Finalizer to ensure disposal when this object gets garbage collected
		''' </summary>
		Protected Overrides Sub Finalize()
			Try
				' With disposing False, child controls and components are not disposed from the
				' finalizer thread.
				Dispose(False)
			Finally
				MyBase.Finalize()
			End Try
		End Sub

		Overloads Sub Dispose()
			' The finalizer is suppressed before disposing, so Dispose(False) does not run later.
			System.GC.SuppressFinalize(Me)
			Dispose(True)
		End Sub

		Private Sub EnhancedFileChooseDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		End Sub

#Region "properties"
		''' <summary>
		''' Returns or sets the title
		''' </summary>
		<ComponentModel.Description("Title")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property Title() As String
			Get
				Return strTitle
			End Get
			Set(ByVal Value As String)
				strTitle = Value
				lblTitle.Text = strTitle
			End Set
		End Property

		''' <summary>
		''' Returns if the selection is valid. If a predicate is given
		''' also check that is TRUE for the selected filepath
		''' </summary>
		<ComponentModel.Browsable(False)>
		Public ReadOnly Property ValidSelection() As Boolean
			Get
				' The predicate is evaluated again on every read.
				Return oFileSelection.CheckValidity(_dCheckValidFile)
			End Get
		End Property

		<ComponentModel.Browsable(False)>
		Public WriteOnly Property CheckValidFileDelegate() As Predicate(Of String)
			Set(ByVal value As Predicate(Of String))
				_dCheckValidFile = value
			End Set
		End Property

		''' <summary>
		''' Returns or sets the startup folder of the file selection dialog
		'''  (if the selected FilePath  has no path information)
		''' </summary>
		<ComponentModel.Description("Selected folder at startup")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property FolderSelectionStartupPath() As String
			Get
				Return _strFolderPath
			End Get
			Set(ByVal value As String)
				' A folder that does not exist falls back to the default folder.
				If My.Computer.FileSystem.DirectoryExists(value) Then
					_strFolderPath = value
				Else
					_strFolderPath = _strDefaultFolderPath
				End If
			End Set
		End Property

		''' <summary>
		''' Update check and select SelectedFile if set via property when folder selected by user, too?
		''' </summary>
		<ComponentModel.Description("Update check and select SelectedFile if set via property when folder selected by user, too?")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property UpdateCheckAndSetSelectedFileIfUserSelected() As Boolean
			Get
				Return _UpdateCheckAndSetSelectedFileIfUserSelected
			End Get
			Set(ByVal value As Boolean)
				_UpdateCheckAndSetSelectedFileIfUserSelected = value
			End Set
		End Property
		Private _UpdateCheckAndSetSelectedFileIfUserSelected As Boolean

		<ComponentModel.Description("ValidPath Required?")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property ValidPathRequired() As Boolean
			Get
				Return _ValidPathRequired
			End Get
			Set(ByVal value As Boolean)
				_ValidPathRequired = value
			End Set
		End Property
		Private _ValidPathRequired As Boolean

		''' <summary>
		''' Returns or sets whether to print a relative path instead of an absolute
		''' path to the selected file.
		''' </summary>
		<ComponentModel.Description("Show as Relative Path?")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property ShowAsRelativePath() As Boolean
			Get
				Return _bConvertToRelativePath
			End Get
			Set(ByVal value As Boolean)
				_bConvertToRelativePath = value
				' The Checked value is set only when it differs, to avoid re-entering through
				' CheckedChanged.
				If _bConvertToRelativePath <> cbRelativePath.Checked Then
					cbRelativePath.Checked = _bConvertToRelativePath
				End If
				updateValidityIndicator()
			End Set
		End Property

		''' <summary>
		''' Returns or sets whether to the Convert to Relative Path Checkbox
		''' is shown
		''' </summary>
		<ComponentModel.Description("Show Convert to Relative Path Checkbox")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property ShowRelativePathCheckbox() As Boolean
			Get
				Return _bShowRelativePathCheckbox
			End Get
			Set(ByVal value As Boolean)
				_bShowRelativePathCheckbox = value
				cbRelativePath.Visible = value
			End Set
		End Property

		''' <summary>
		''' Returns or sets the base path which is used for converting the selected
		''' path into a path which is relative to this path.
		''' This means absolute paths for the same base path will be transformed
		''' into a relative path, whereas relative paths of the selection
		''' will be transformed into absolute ones.
		''' </summary>
		<ComponentModel.Description("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property ConvertToRelativePathBaseFolder() As String
			Get
				Return oFileSelection.ReleativeBaseDirectory
			End Get
			Set(ByVal value As String)
				Try
					' An empty value skips GetFullPath, which throws on an empty string. If
					' GetFullPath throws, the old base folder stays.
					If value <> String.Empty Then
						value = IO.Path.GetFullPath(value)
					End If
					oFileSelection.ReleativeBaseDirectory = value
					updateValidityIndicator()
				Catch ex As Exception

				End Try
			End Set
		End Property

		Public WriteOnly Property CheckAndSetSelectedFile As String
			Set(ByVal value As String)
				' A programmatic path is applied only while the user has not picked a file, or
				' when UpdateCheckAndSetSelectedFileIfUserSelected allows overriding the user's
				' pick.
				If (UpdateCheckAndSetSelectedFileIfUserSelected And bUserSelected) Or Not bUserSelected Then
					' The candidate is checked on a separate handler built from the current one;
					' only a value that passes is assigned to oFileSelection.
					Dim oFilePathVerificator As New Tools.Utilities.FilePathHandler(oFileSelection)
					If Not ValidPathRequired Then
						oFileSelection.Path = value
					Else
						' With no predicate, a required path must name an existing file.
						If _dCheckValidFile Is Nothing Then
							If IO.File.Exists(value) Then
								oFileSelection.Path = value
							End If
						Else
							oFilePathVerificator.Path = value
							If oFilePathVerificator.CheckValidity(_dCheckValidFile) Then
								oFileSelection.Path = value
							End If
						End If
					End If
					' This runs even when the value was rejected, so the remembered folder and the
					' event then reflect the current selection.
					rememberPath(oFileSelection.Path)
					refreshValidity()
				End If
			End Set
		End Property
		''' <summary>
		''' Returns or sets the path to the selected file
		''' </summary>
		<ComponentModel.Description("Selected path to file")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property SelectedFilePath() As String
			Get
				Return oFileSelection.Path
			End Get
			Set(ByVal value As String)
				' The handler is rebuilt but keeps the relative base folder. This setter never
				' raises ValidSelectionEvent.
				oFileSelection = New Tools.Utilities.FilePathHandler(oFileSelection.ReleativeBaseDirectory, value)

				updateValidityIndicator()

				' The startup folder follows the new path only when it is valid.
				If oFileSelection.CheckValidity(_dCheckValidFile) Then
					rememberPath(value)
				End If
			End Set
		End Property
		''' <summary>
		''' Returns or sets the default file extension.
		''' </summary>
		<ComponentModel.Description("Default file extension")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property DefaultFileExtension() As String
			Get
				Return _strFileExtension
			End Get
			Set(ByVal Value As String)
				' This strips wildcards and dots, so "*.txt" becomes "txt". A Nothing value
				' throws.
				_strFileExtension = Value.Replace("*", "").Replace(".", "")
			End Set
		End Property

		Private WithEvents lstFileExtensions As New List(Of FileExtension)

		Private Sub changedProperties(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
			Me.Invalidate()
		End Sub

		''' <summary>
		''' Works together with the DefaultFile property of the open file dialog.
		''' (If you do not want to have the DefaultFile extension to be the 
		''' only one, you can widen the file types to *.*.)
		''' </summary>
		<ComponentModel.Description("Description of file format")>
		<ComponentModel.Category("UserDefined Settings")>
		<ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Content)>
		Public Property FileExtensionList() As List(Of FileExtension)
			Get
				Return lstFileExtensions
			End Get
			Set(ByVal value As List(Of FileExtension))
				lstFileExtensions = value

				Try
					If Not lstFileExtensions Is Nothing Then
						For Each _ext As FileExtension In lstFileExtensions
							' Removing before adding keeps exactly one subscription per item when
							' the same list is assigned again.
							RemoveHandler _ext.PropertyChanged, AddressOf changedProperties
							AddHandler _ext.PropertyChanged, AddressOf changedProperties
						Next
					End If
				Catch ex As Exception

				End Try
			End Set
		End Property

		Private ReadOnly Property FilterList() As String
			Get
				Dim _fltr As New FileDialogFilterBuilder

				' A Nothing or empty list falls back to an all-file-types filter.
				If (Me.FileExtensionList IsNot Nothing) AndAlso (Me.FileExtensionList.Count > 0) Then
					For Each _filter As FileExtension In Me.FileExtensionList
						_fltr.Infos.Add(New FilterInfo(_filter.Description, _filter.FileExtensions))
					Next
				Else
					_fltr.addAllFileTypes("Any File Type")
				End If

				Return _fltr.toFilterString
			End Get
		End Property

		''' <summary>
		''' Returns or sets the color of the button
		''' </summary>
		<ComponentModel.DefaultValue(GetType(Color), "White")>
		<ComponentModel.Description("Color of the button")>
		<ComponentModel.Category("UserDefined Settings")>
		Public Property BorderColor() As Color
			Get
				Return colButton
			End Get
			Set(ByVal Value As Color)
				colButton = Value
				btnChooseFile.BackColor = colButton
				Me.Invalidate()
			End Set
		End Property

		''' <summary>
		''' Returns or sets the button Text
		''' </summary>
		<ComponentModel.Description("Button Text")>
		<ComponentModel.Category("UserDefined Settings")>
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
#Region "events"
		Private Sub EnhancedFileChooseDialog_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
			' The button is placed first because the text box width and the marker position are
			' computed from its new location.
			btnChooseFile.Location = New Point(Me.Width - btnChooseFile.Width - 2, btnChooseFile.Location.Y)
			' The text box ends at the button's right edge. For example, at width 264 the button
			' is at 162 and ends at 262, so the text box gets 264 - 0 - 2 = 262.
			tbFilePath.Width = Me.Width - tbFilePath.Location.X - (Me.Width - (btnChooseFile.Location.X + btnChooseFile.Width))
			' The marker is right-aligned with the button. With the button ending at 262 and a
			' 16-pixel image, it sits at 246.
			pbValidSelection.Location = New Point(btnChooseFile.Location.X + btnChooseFile.Width - pbValidSelection.Width, pbValidSelection.Location.Y)
		End Sub

		''' <summary>
		''' react on user pressing the button to select a file
		''' </summary>
		Private Sub btnChooseFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnChooseFile.Click
			' This blocks a second dialog or delegate call while one is running. Finally clears
			' the lock even if chooseFileOpen throws.
			If Not bLock Then
				bLock = True
				Try
					chooseFileOpen()
				Finally
					bLock = False
				End Try
			End If
		End Sub

		Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
			MyBase.OnSizeChanged(e)
		End Sub

		Private Sub cbRelativePath_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbRelativePath.CheckedChanged
			' Both this handler and the ShowAsRelativePath setter change the other side only when
			' it differs, which stops them calling each other endlessly.
			If ShowAsRelativePath <> cbRelativePath.Checked Then
				ShowAsRelativePath = cbRelativePath.Checked
			End If

			If cbRelativePath.Checked Then
				' Reassigning through SelectedFilePath rewrites the stored path in relative or
				' absolute form and redraws the indicator.
				SelectedFilePath = oFileSelection.RelativePath
			Else
				SelectedFilePath = oFileSelection.AbsolutePath
			End If
		End Sub
#End Region

#Region "functions"

		''' <summary>
		''' empties the selected path
		''' </summary>
		Public Sub clearPath()
			oFileSelection = New Tools.Utilities.FilePathHandler()
			updateValidityIndicator()
		End Sub

		''' <summary>
		''' This redraws the marker, text and tooltip but raises no event. refreshValidity adds the
		''' event.
		''' </summary>
		Private Function updateValidityIndicator() As Boolean
			Dim bValid As Boolean = ValidSelection

			If bValid Then
				pbValidSelection.Image = imgValid
			Else
				pbValidSelection.Image = imgNotValid
			End If

			setGUIFilePath(SelectedFilePath)

			' Old tips are cleared first, so an empty path shows no tooltip.
			ttNameToolTip.RemoveAll()

			If SelectedFilePath <> "" Then
				ttNameToolTip.SetToolTip(tbFilePath, SelectedFilePath)
			End If

			Return bValid
		End Function

		Private Sub refreshValidity()
			Dim bValid As Boolean = updateValidityIndicator()
			RaiseEvent ValidSelectionEvent(bValid)
		End Sub

		Private Sub setGUIFilePath(ByVal strFilePath As String)
			' The character budget allows about 6 pixels per character, using integer division. A
			' 262-pixel box gives 43 characters.
			tbFilePath.Text = Tools.Utilities.PathHandler.shortenToElipsisString(strFilePath, tbFilePath.Width \ 6, 0.35, "..")
		End Sub

		''' <summary>
		''' opens a dialog to choose the file
		''' </summary>
		Public Sub chooseFileOpen()
			chooseFileOpen("")
		End Sub

		Public Sub chooseFileOpen(ByVal strInitialDirectory As String)

			' A custom delegate takes precedence over the dialog. Its result is stored as an
			' absolute path without an existence check here.
			If Not _dFileOpenDialogDelegate Is Nothing Then

				oFileSelection.PathType = Tools.Utilities.PathHandler.EPathType.ABSOLUTE
				oFileSelection.Path = _dFileOpenDialogDelegate.Invoke()
			Else
				If _frmOpenFileDialog Is Nothing Then
					_frmOpenFileDialog = New OpenFileDialog
				End If

				' Fill the OpenFileDialog object with the information about the file to be opened
				_frmOpenFileDialog.FileName = ""
				_frmOpenFileDialog.CheckFileExists = True
				_frmOpenFileDialog.CheckPathExists = True
				_frmOpenFileDialog.AddExtension = True
				_frmOpenFileDialog.Multiselect = False
				_frmOpenFileDialog.RestoreDirectory = False
				_frmOpenFileDialog.Filter = Me.FilterList
				_frmOpenFileDialog.DefaultExt = Me.DefaultFileExtension

				' An existing explicit folder is used as is. Otherwise the remembered folder is
				' used, with the current file's name prefilled.
				If strInitialDirectory <> "" Then
					If My.Computer.FileSystem.DirectoryExists(strInitialDirectory) Then
						_frmOpenFileDialog.InitialDirectory = strInitialDirectory
					ElseIf My.Computer.FileSystem.DirectoryExists(Me._strFolderPath) Then
						_frmOpenFileDialog.InitialDirectory = Me._strFolderPath
						Try
							If SelectedFilePath <> "" Then
								_frmOpenFileDialog.FileName = System.IO.Path.GetFileName(SelectedFilePath).ToString
							End If
						Catch ex As Exception
							' ignoring errors
						End Try
					End If
				ElseIf My.Computer.FileSystem.DirectoryExists(Me._strFolderPath) Then
					_frmOpenFileDialog.InitialDirectory = Me._strFolderPath
					Try
						If SelectedFilePath <> "" Then
							_frmOpenFileDialog.FileName = System.IO.Path.GetFileName(SelectedFilePath).ToString
						End If
					Catch ex As Exception
						' ignoring errors
					End Try

				End If

				If _frmOpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
					' Note that frmOpenFileDialog.FileName property actually stores the path and file name of the selected file. 

					If My.Computer.FileSystem.FileExists(_frmOpenFileDialog.FileName) Then
						oFileSelection.PathType = Tools.Utilities.PathHandler.EPathType.ABSOLUTE
						oFileSelection.Path = _frmOpenFileDialog.FileName
					Else
						oFileSelection = New Tools.Utilities.FilePathHandler("")
					End If
				Else
					oFileSelection = New Tools.Utilities.FilePathHandler("")
				End If
			End If

				rememberPath(oFileSelection.Path)
				' A cancelled or empty pick resets this, so CheckAndSetSelectedFile applies again.
				bUserSelected = (oFileSelection.Path <> "")
				refreshValidity()
		End Sub
		''' <summary>
		''' An empty path leaves the remembered folder unchanged.
		''' </summary>
		Private Sub rememberPath(ByVal strFilePath As String)
			Try
				If strFilePath <> "" Then
					Dim oFile As New System.IO.FileInfo(strFilePath)

					_strFolderPath = oFile.DirectoryName
				End If
			Catch ex As Exception
				' A path FileInfo rejects leaves an empty folder. That bypasses the
				' FolderSelectionStartupPath fallback, and the dialog then skips the folder
				' because DirectoryExists fails.
				_strFolderPath = ""
			End Try

		End Sub

#End Region
End Class
End Namespace
