' Lets the user pick a folder, checks that it exists, shows the result with a green or red image,
' and raises ValidSelectionEvent. A pick comes from a caller-supplied delegate or from a
' FolderBrowserDialog, in chooseFolder, or from code, through CheckAndSetSelectedFolder.
' checkValidFilepath sets the shared _bValidSelection flag as a side effect, so it must run before
' refreshValidity, which reads that flag. The stored path may be rewritten relative to a base
' folder by produceRelativePath and turned back into a full path by resolveRelativePath.
' SelectedBaseFolder returns the stored path or an empty string, depending on validity and
' ValidPathRequired.
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Environment


Namespace FileDialog
Public Class EnhancedFolderChooseSimpleDialogV

  Private _frmFolderBrowserDialog As FolderBrowserDialog
  ''' <summary>
  ''' The array is passed by reference, but chooseFolder only ever passes an empty array and reads
  ''' only the returned string; an empty return is handled like a cancelled dialog.
  ''' </summary>
  Public Delegate Function delegateFolderBrowserDialog(ByRef arFiles() As IO.FileInfo) As String
  Dim _dFolderBrowserDialogDelegate As delegateFolderBrowserDialog

  Dim _strDescription As String = "Please choose folder with parameter files..."
  Dim _strDefaultFolderPath As String = "c:\"
  ''' <summary>
  ''' Starts out equal to the default folder, because field initialisers run in order. This one
  ''' field backs both SelectedBaseFolder and FolderSelectionStartupPath.
  ''' </summary>
  Dim _strFolderPath As String = _strDefaultFolderPath

  Dim _bValidSelection As Boolean = False
  Dim imgValid As Image = My.Resources.plain_green
  Dim imgNotValid As Image = My.Resources.plain_red

  Dim _bValidPathRequired As Boolean = True

  Dim _strConvertToRelativePathBaseFolder As String = ""
  Dim _bConvertToRelativePath As Boolean = False
  Dim _bShowRelativePathCheckbox As Boolean = False

  Const C_CONTROLINDENT As Integer = 7

  Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
  End Sub
  Sub New(strDescription As String)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    Me.Description = strDescription
  End Sub
  ''' <summary>
  ''' When a delegate is supplied, chooseFolder calls it and never opens a FolderBrowserDialog.
  ''' </summary>
  Sub New(ByRef dFileFolderBrowsergDelegate As delegateFolderBrowserDialog)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    Me._dFolderBrowserDialogDelegate = dFileFolderBrowsergDelegate
  End Sub
  ''' <summary>
  ''' The supplied dialog is reused on every browse. chooseFolder overwrites its Description,
  ''' RootFolder, SelectedPath and ShowNewFolderButton each time.
  ''' </summary>
  Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, strDescription As String, ByVal strFolderSelectionStartupPath As String)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    Me._frmFolderBrowserDialog = frmFolderBrowserDialog
    Me.Description = strDescription
    ' The startup path is converted only if ConvertToRelativePath is true at the time of this
    ' call, and a missing folder falls back to the default folder.
    Me.FolderSelectionStartupPath = strFolderSelectionStartupPath
  End Sub
  Sub New(ByVal frmFolderBrowserDialog As FolderBrowserDialog, strDescription As String)
    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.
    Me._frmFolderBrowserDialog = frmFolderBrowserDialog
    Me.Description = strDescription
  End Sub

  Protected Overrides Sub Finalize()
    Try
      ' The Finally block makes sure the base finalizer still runs if Dispose(False) throws.
      Dispose(False)
    Finally
      MyBase.Finalize()
    End Try
  End Sub

  Private Sub EnhancedFolderChooseDialog_Load(ByVal sender As System.Object, e As System.EventArgs) Handles Me.Load

  End Sub
  Dim strTitle As String = "Please choose your target folder..."
  <Description("Title")>
  <Category("UserDefined Settings")>
  Public Property Title() As String
    Get
      Return strTitle
    End Get
    Set(ByVal value As String)
      strTitle = value
      ' The label is updated only by this setter, so strTitle and lblTitle agree only after Title
      ' has been assigned.
      lblTitle.Text = strTitle
    End Set
  End Property

  <Browsable(False)>
  Public ReadOnly Property ValidSelection() As Boolean
    Get
      ' Reflects only the most recent existence check, whichever method made it.
      Return _bValidSelection
    End Get
  End Property
  ''' <summary>
  ''' bUserSelected becomes true once a browse result has been stored. From then on
  ''' CheckAndSetSelectedFolder ignores new values unless bUpdateIfUserSelected is also true.
  ''' </summary>
  Dim bUserSelected As Boolean = False
  Dim bUpdateIfUserSelected As Boolean = False
  <Description("Update SelectedFolder set via property when folder selected by user, too?")>
  <Category("UserDefined Settings")>
  Public Property UpdateSetSelectedFolderIfUserSelected() As Boolean
    Get
      Return bUpdateIfUserSelected
    End Get
    Set(ByVal value As Boolean)
      bUpdateIfUserSelected = value
    End Set
  End Property
  <Description("ValidPath Required?")>
  <Category("UserDefined Settings")>
  Public Property ValidPathRequired() As Boolean
    Get
      Return _bValidPathRequired
    End Get
    Set(ByVal value As Boolean)
      _bValidPathRequired = value
    End Set
  End Property
  <Description("Convert to Relative Path?")>
  <Category("UserDefined Settings")>
  Public Property ConvertToRelativePath() As Boolean
    Get
      Return _bConvertToRelativePath
    End Get
    Set(ByVal value As Boolean)
      _bConvertToRelativePath = value
      ' The checkbox is written only when it differs from the flag. Note that
      ' convertPathToRelativePath reads this field, not the checkbox.
      If Not _bConvertToRelativePath = Me.cbRelativePath.Checked Then
        Me.cbRelativePath.Checked = _bConvertToRelativePath
      End If

    End Set
  End Property
  <Description("Show Convert to Relative Path Checkbox")>
  <Category("UserDefined Settings")>
  Public Property ShowRelativePathCheckbox() As Boolean
    Get
      Return _bShowRelativePathCheckbox
    End Get
    Set(ByVal value As Boolean)
      _bShowRelativePathCheckbox = value
      cbRelativePath.Visible = value
    End Set
  End Property
  <Description("Convert Selected Path to Path Relative to this folder if corresponding checkbox is set")>
  <Category("UserDefined Settings")>
  Public Property ConvertToRelativePathBaseFolder() As String
    Get
      Return _strConvertToRelativePathBaseFolder
    End Get
    Set(ByVal value As String)
      Try
        ' GetFullPath serves only as a validity test, and its result is discarded. If it throws,
        ' for example on an empty string or invalid characters, the base folder becomes "" and
        ' conversions use Application.StartupPath instead. Otherwise the value is stored exactly
        ' as given.
        Dim dir As String = System.IO.Path.GetFullPath(value)
        _strConvertToRelativePathBaseFolder = value
      Catch ex As Exception
        _strConvertToRelativePathBaseFolder = ""
      End Try

    End Set
  End Property
  Public WriteOnly Property CheckAndSetSelectedFolder() As String
    Set(ByVal value As String)
      'Only check when Browse folder dialog invoked...
      If (Me.bUpdateIfUserSelected And Me.bUserSelected) Or Not Me.bUserSelected Then
        If checkValidFilepath(value) Then
          Me._strFolderPath = convertPathToRelativePath(value, True)
        Else
          ' With ValidPathRequired set, an invalid value leaves the stored path alone, but the
          ' validity flag is now false, so SelectedBaseFolder returns "".
          If Not Me.ValidPathRequired Then
            Me._strFolderPath = convertPathToRelativePath(value, True)
          End If
        End If

        refreshValidity()
      End If
    End Set
  End Property
  <Description("Selected base folder")>
  <Category("UserDefined Settings")>
  Public ReadOnly Property SelectedBaseFolder() As String
    Get
      ' Valid path: returned as stored, possibly relative. Invalid path: returned only when
      ' ValidPathRequired is false, otherwise "".
      If Me.ValidSelection Then
        Return Me._strFolderPath
      Else
        If Not Me.ValidPathRequired Then
          Return Me._strFolderPath
        Else
          Return ""
        End If
      End If
    End Get
  End Property
  Private Function convertPathToRelativePath(sPath As String, bCheckCheckbox As Boolean) As String
    convertPathToRelativePath = sPath
    ' With bCheckCheckbox false the path is always converted; with it true, only when
    ' ConvertToRelativePath is set. An empty path, or Nothing (which VB compares as equal to ""),
    ' is returned unchanged.
    If Not sPath = "" And (Not bCheckCheckbox OrElse (bCheckCheckbox And Me.ConvertToRelativePath)) Then
      Try
        If Not Me.ConvertToRelativePathBaseFolder = "" Then
          convertPathToRelativePath = produceRelativePath(Me.ConvertToRelativePathBaseFolder, sPath)
        Else
          convertPathToRelativePath = produceRelativePath(Application.StartupPath, sPath)
        End If
      Catch ex As Exception
        ' Any failure in produceRelativePath leaves the path in its original form.
        convertPathToRelativePath = sPath
      End Try
    End If

  End Function
  Public Shared Function produceRelativePath(ByVal baseLocation As String, ByVal targetLocation As String) As String

    If String.IsNullOrEmpty(baseLocation) Then
      Throw New ArgumentNullException("baseLocation")
    End If

    If String.IsNullOrEmpty(targetLocation) Then
      Throw New ArgumentNullException("targetLocation")
    End If

    ' throw away relative parts

    If Not IO.Path.IsPathRooted(baseLocation) Then
      ' A relative input on either side is returned unchanged, since no common root can be
      ' compared.
      Return targetLocation
    End If

    If Not IO.Path.IsPathRooted(targetLocation) Then
      Return targetLocation
    End If

    ' when we arrived here both paths should have roots

    Dim rootLocation As String = IO.Path.GetPathRoot(baseLocation)
    Dim rootTarget As String = IO.Path.GetPathRoot(targetLocation)

    ' paths aren't on the same root, we cannot create
    ' a relative path... we shouldn't return uri relative
    ' path (in case of linux systems), as target path
    ' is inaccessible without the right credentials from
    ' base location

    If (Not String.Compare(rootLocation, rootTarget, True) = 0) Then
      ' Roots are compared ignoring case, so "c:\" and "C:\" count as the same drive.
      Return targetLocation
    End If

    ' on the same root so start creating a relative path
    ' first let's get the same path segments at the
    ' beginning of both paths

    If (String.Compare(baseLocation.TrimEnd("\"c), targetLocation.TrimEnd("\"c), True) = 0) Then
      ' both on the same location
      Return "."
    End If

    ' Walks baseLocation up one folder per loop, adding "\.." each time, until the target starts
    ' with it. Example: base C:\a\b and target C:\a\c\d give ".\..\c\d\" and then "..\c\d". Base
    ' C:\a and target C:\a\b give ".\b\" and then "b".
    Dim relativeUpperPath As String = "."
    If Not targetLocation.EndsWith("\") Then
      ' The trailing separator lets the StartsWith test match whole folder names, so C:\ab is not
      ' taken to be inside C:\a.
      targetLocation += "\"
    End If

    If baseLocation.EndsWith("\") Then
      baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
    End If

    Do While Not targetLocation.StartsWith(baseLocation + "\", StringComparison.OrdinalIgnoreCase)

      relativeUpperPath += "\.."
      baseLocation = IO.Path.GetDirectoryName(baseLocation)
      ' GetDirectoryName of a first-level folder returns the root with its backslash, such as
      ' "C:\". Trimming that backslash keeps the base + "\" test from producing a double
      ' separator.
      If baseLocation.EndsWith("\") Then
        baseLocation = baseLocation.Substring(0, baseLocation.Length - 1)
      End If

    Loop

    relativeUpperPath += targetLocation.Substring(baseLocation.Length)
    ' Removes the leading ".\" and the trailing "\" that were added, leaving ".." segments
    ' followed by the remainder of the target.
    Return relativeUpperPath.Substring(2, relativeUpperPath.Length - 3)

  End Function
  Public Shared Function resolveRelativePath(ByVal relativePath As String, ByVal basePath As String) As String

    If String.IsNullOrEmpty(basePath) Then
      Throw New ArgumentNullException("basePath")
    End If

    If String.IsNullOrEmpty(relativePath) Then
      Throw New ArgumentNullException("relativePath")
    End If

    ' throw away relative parts

    Dim resolveResult As String = basePath

    ' Rooted input is already absolute and is returned untouched. Only "\" is treated as a
    ' separator.
    If IO.Path.IsPathRooted(relativePath) Then
      Return relativePath
    End If

    If relativePath.EndsWith("\") Then
      relativePath = relativePath.Substring(0, relativePath.Length - 1)
    End If

    ' if current directory
    If relativePath = "." Then
      Return basePath
    End If

    ' startsWith .\
    If relativePath.StartsWith(".\") Then
      relativePath = relativePath.Substring(2)
    End If

    ' After the ".\" prefix and inner "\.\" parts are removed, a trailing "\" is added below, so
    ' every segment ends in a separator the loop can cut on.
    relativePath = relativePath.Replace("\.\", "\")

    ' finish off last / if we have anything left to concentrate
    If Not relativePath.EndsWith("\") Then
      relativePath += "\"
    End If

    While Not String.IsNullOrEmpty(relativePath)

      ' Takes one segment per pass. Example: "..\c\d" on base C:\a\b goes up to C:\a, then
      ' combines to C:\a\c, then C:\a\c\d.
      Dim indexOfNextDir As Integer = relativePath.IndexOf("\") + 1
      Dim nextPathSegment As String = relativePath.Substring(0, indexOfNextDir - 1)
      relativePath = relativePath.Remove(0, indexOfNextDir)

      If nextPathSegment = ".." Then
        ' up
        resolveResult = IO.Path.GetDirectoryName(resolveResult)
      Else
        ' down
        resolveResult = IO.Path.Combine(resolveResult, nextPathSegment)
      End If
    End While

    Return resolveResult
  End Function
  <Description("Description for dialog")>
  <Category("UserDefined Settings")>
  Public Property Description() As String
    Get
      Return _strDescription
    End Get
    Set(ByVal value As String)
      _strDescription = value
    End Set
  End Property
  <Description("Selected folder at startup")>
  <Category("UserDefined Settings")>
  Public Property FolderSelectionStartupPath() As String
    Get
      Return _strFolderPath
    End Get
    Set(ByVal value As String)
      ' The existence check uses the path as given, so a relative value is tested against the
      ' process current directory.
      If My.Computer.FileSystem.DirectoryExists(value) Then
        Me._strFolderPath = convertPathToRelativePath(value, True)
      Else
        Me._strFolderPath = convertPathToRelativePath(_strDefaultFolderPath, True)
      End If
    End Set
  End Property

  Dim colButton As Color = Color.White
  <DefaultValue(GetType(Color), "White")>
  <Description("Color of the button")>
  <Category("UserDefined Settings")>
  Public Property _BorderColor() As Color
    Get
      Return colButton
    End Get
    Set(ByVal value As Color)
      colButton = value
      Me.btnChooseFolder.BackColor = colButton
      ' Only the button's BackColor changes; Invalidate repaints the control so the new colour
      ' appears.
      Me.Invalidate()
    End Set
  End Property

  Dim _strButtonText As String = "Choose Folder..."

  <Description("Button Text")>
  <Category("UserDefined Settings")>
  Public Property ButtonText() As String
    Get
      Return _strButtonText
    End Get
    Set(ByVal value As String)
      _strButtonText = value
      Me.btnChooseFolder.Text = _strButtonText
    End Set
  End Property

  Private Sub EnhancedFileChooseDialog_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles MyClass.Layout
    ' Right-aligns the button 2 pixels from the edge. The textbox width works out to button X +
    ' button width − textbox X, so both end at the same right edge. Example: width 300 and a
    ' button 80 wide put the button at X 218 and give a textbox at X 7 a width of 291.
    Me.btnChooseFolder.Location = New Point(Me.Width - btnChooseFolder.Width - 2, btnChooseFolder.Location.Y)
    Me.tbFilePath.Width = Me.Width - tbFilePath.Location.X - (Me.Width - (btnChooseFolder.Location.X + btnChooseFolder.Width))
    ' The validity image is right-aligned to the button's right edge as well.
    Me.pbValidSelection.Location = New Point(Me.btnChooseFolder.Location.X + Me.btnChooseFolder.Width - Me.pbValidSelection.Width, Me.pbValidSelection.Location.Y)

  End Sub
  Public Event ValidSelectionEvent(ByVal bValid As Boolean)

  Private Sub btnChooseFile_Click(sender As System.Object, e As System.EventArgs) Handles btnChooseFolder.Click
    ' Clears the flag so no result from an earlier pick survives this browse.
    Me._bValidSelection = False
    chooseFolder()
  End Sub
  Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
    MyBase.OnSizeChanged(e)
  End Sub
  Private Sub refreshValidity()
    ' The image follows _bValidSelection, which the caller must have just refreshed through
    ' checkValidFilepath.
    If Me.ValidSelection Then
      Me.pbValidSelection.Image = imgValid
    Else
      Me.pbValidSelection.Image = imgNotValid
    End If
    ' The text is set before the event is raised, so handlers already see the new display. When
    ' the path is invalid and required, the box shows "".
    setGUIFilePath(SelectedBaseFolder)
    RaiseEvent ValidSelectionEvent(Me.ValidSelection)
  End Sub
  Public Sub chooseFolder()
    'If the Delegate Function is provided then invoke it otherwise use the default code.
    Dim strFile As String = ""
    Dim arFiles() As IO.FileInfo = {}

    If Me._dFolderBrowserDialogDelegate IsNot Nothing Then
      strFile = Me._dFolderBrowserDialogDelegate.Invoke(arFiles)
    Else
      ' A dialog created here is kept in the field and reused on later browses.
      If Me._frmFolderBrowserDialog Is Nothing Then Me._frmFolderBrowserDialog = New FolderBrowserDialog()
      Me._frmFolderBrowserDialog.Description = Me.Description
      Me._frmFolderBrowserDialog.ShowNewFolderButton = False
      Me._frmFolderBrowserDialog.RootFolder = System.Environment.SpecialFolder.Desktop
      Me._frmFolderBrowserDialog.SelectedPath = _strFolderPath

      If Me._frmFolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
        strFile = Me._frmFolderBrowserDialog.SelectedPath
      End If
      'Set internalFolderPath as convertPathToRelativePath of checkbox flag is set
      Me._strFolderPath = convertPathToRelativePath(Me._frmFolderBrowserDialog.SelectedPath, True)
    End If
    ' Cancel keeps the current folder and only checks it again.
    If strFile = "" Then
      Try
        ' The stored path may be relative, so it is resolved against the same base that
        ' convertPathToRelativePath uses before its existence is checked. Example: stored "..\c"
        ' with base C:\a\b is checked as C:\a\c.
        Dim strBase As String = Me.ConvertToRelativePathBaseFolder
        If strBase = "" Then strBase = Application.StartupPath
        checkValidFilepath(resolveRelativePath(Me._strFolderPath, strBase))
      Catch ex As Exception
        Me._bValidSelection = False
      End Try
      refreshValidity()
      Exit Sub
    End If

    If checkValidFilepath(strFile) Then
      Me._strFolderPath = convertPathToRelativePath(strFile, True)
      Me.bUserSelected = True
    Else
      ' Resetting bUserSelected on a rejected pick lets CheckAndSetSelectedFolder set the folder
      ' again.
      If Not Me.ValidPathRequired Then
        Me._strFolderPath = convertPathToRelativePath(strFile, True)
        Me.bUserSelected = True
      Else
        strFile = ""
        Me.bUserSelected = False
      End If
    End If

    refreshValidity()

  End Sub
  Private Sub setGUIFilePath(ByVal strFilePath As String)
    ' Shortens the path with a middle ellipsis so that it fits the textbox's current width.
    Me.tbFilePath.Text = shortenToElipsisString(strFilePath, Me.tbFilePath.Width, Me.tbFilePath.Font, TextFormatFlags.PathEllipsis)
  End Sub
  Private Function checkValidFilepath(ByVal strFilePath As String) As Boolean
    Try
      ' The DirectoryInfo constructor throws on empty or malformed paths, which counts as invalid.
      ' A relative path is resolved against the process current directory.
      Dim dirInfo As New System.IO.DirectoryInfo(strFilePath)
      _bValidSelection = dirInfo.Exists
    Catch ex As Exception
      _bValidSelection = False
    End Try
    Return _bValidSelection
  End Function
  Private Shared Function shortenToElipsisString(strString As String, intWidth As Integer, oFont As Font, Optional oFormatFlags As TextFormatFlags = TextFormatFlags.PathEllipsis) As String
    ' TextFormatFlags.ModifyString makes MeasureText write the shortened text back into the string
    ' it receives. Working on a copy keeps the caller's string, which may be shared, unchanged.
    Dim strStringCopy As String = String.Copy(strString)
    Dim size = TextRenderer.MeasureText(strStringCopy, oFont, New Size(intWidth, 0), oFormatFlags Or TextFormatFlags.ModifyString)

    Return strStringCopy
  End Function


  Private bDisposed As Boolean = False
End Class
End Namespace
