Imports GarroVik.UserControls.FileDialog

''' <summary>
''' The file and folder chooser controls: a path set from code is taken only when it is valid, a
''' path picked by the user replaces it, and the dialog filter is built from the extension list.
''' </summary>
Public Class FileDialogTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test gets its own folder with a fresh
    ''' GUID, created in the constructor and deleted with its contents in Dispose.
    ''' </summary>
    Private ReadOnly sDir As String = Path.Combine(Path.GetTempPath(), "edfc_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly sFile As String

    Public Sub New()
        Directory.CreateDirectory(sDir)
        sFile = Path.Combine(sDir, "handset.lpt")
        ' The file exists on disk, so existence checks pass for it.
        File.WriteAllText(sFile, "Version=3")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sDir, True)
    End Sub

    <Fact>
    Public Sub FileChooserTakesOnlyValidPathsWhenRequired()
        Dim d As New EnhancedFileChooseDialog() With {.ValidPathRequired = True}
        Dim lstValid As New List(Of Boolean)
        AddHandler d.ValidSelectionEvent, Sub(b) lstValid.Add(b)

        ' With ValidPathRequired, a missing file is refused and the event reports False.
        d.CheckAndSetSelectedFile = Path.Combine(sDir, "missing.lpt")
        Assert.False(d.ValidSelection)
        d.CheckAndSetSelectedFile = sFile
        Assert.Equal(sFile, d.SelectedFilePath)
        Assert.True(d.ValidSelection)
        ' The rejected path leaves the earlier valid file selected, and the event reports True
        ' again rather than False.
        d.CheckAndSetSelectedFile = Path.Combine(sDir, "missing.lpt")
        Assert.Equal(sFile, d.SelectedFilePath)
        Assert.Equal({False, True, True}, lstValid)

        ' A validity check of the host decides instead of the file's existence, on the new path.
        d.CheckValidFileDelegate = Function(p) p.EndsWith(".zip")
        d.CheckAndSetSelectedFile = Path.Combine(sDir, "other.lpt")
        Assert.Equal(sFile, d.SelectedFilePath)
        ' new.zip does not exist on disk, yet the host's delegate accepts it.
        d.CheckAndSetSelectedFile = Path.Combine(sDir, "new.zip")
        Assert.Equal(Path.Combine(sDir, "new.zip"), d.SelectedFilePath)
    End Sub

    <Fact>
    Public Sub UserPickReplacesPathAndIsNotOverwrittenFromCode()
        ' The first delegate supplies the path that chooseFileOpen takes as the user's pick.
        Dim d As New EnhancedFileChooseDialog(Function() sFile, Nothing)
        d.chooseFileOpen()
        Assert.Equal(sFile, d.SelectedFilePath)

        ' After a user pick, a path set from code leaves the selection unchanged.
        d.CheckAndSetSelectedFile = Path.Combine(sDir, "other.lpt")
        Assert.Equal(sFile, d.SelectedFilePath)
    End Sub

    <Fact>
    Public Sub FolderChooserKeepsValidFolderWhenRequired()
        Dim d As New EnhancedFolderChooseSimpleDialog() With {.ValidPathRequired = True}
        d.CheckAndSetSelectedFolder = sDir
        Assert.True(d.ValidSelection)
        ' The missing folder is refused, and the earlier valid folder stays selected.
        d.CheckAndSetSelectedFolder = Path.Combine(sDir, "missing")
        Assert.Equal(sDir, d.SelectedFolderPath)
        Assert.True(d.ValidSelection)
    End Sub

    <Fact>
    Public Sub FolderChooserKeepsRelativeBaseWhenStartupFolderIsSet()
        Dim d As New EnhancedFolderChooseSimpleDialog() With {.ConvertToRelativePathBaseFolder = sDir}
        ' Setting the startup folder must not overwrite the relative base, and clearPath on the V
        ' variant must not either.
        d.FolderSelectionStartupPath = Path.GetTempPath()
        Assert.Equal(sDir, d.ConvertToRelativePathBaseFolder)
        Dim v As New EnhancedFolderChooseSimpleDialogV() With {.ConvertToRelativePathBaseFolder = sDir}
        v.clearPath()
        Assert.Equal(sDir, v.ConvertToRelativePathBaseFolder)
    End Sub

    <Fact>
    Public Sub SaveChooserShowsOnlyPathsTheHostAccepts()
        Dim sNew As String = Path.Combine(sDir, "export.lpt")
        Dim lstValid As New List(Of Boolean)
        ' The host's check accepts a path only when its folder exists.
        Dim d As New EnhancedFileSaveDialog(Function() sFile, Function(p) Directory.Exists(Path.GetDirectoryName(p)))
        AddHandler d.ValidSelectionEvent, Sub(b) lstValid.Add(b)

        ' export.lpt does not exist yet, but its folder does, so it is accepted.
        d.SelectedFilePath = sNew
        Assert.Equal(sNew, d.SelectedFilePath)
        d.SelectedFilePath = Path.Combine(sDir, "nofolder", "export.lpt")
        ' A refused path clears the selection to an empty string instead of keeping the previous
        ' one.
        Assert.Equal("", d.SelectedFilePath)
        Assert.False(d.ValidSelection)

        ' The user's pick through the dialog (here the host's delegate) is reported.
        d.chooseFileSave()
        Assert.Equal(sFile, d.SelectedFilePath)
        ' The event list holds a single True, so setting SelectedFilePath directly raised no
        ' event; only the pick did.
        Assert.Equal({True}, lstValid)
    End Sub

    <Fact>
    Public Sub SaveChooserTakesNewNameFromDialogDelegate()
        Dim sNew As String = Path.Combine(sDir, "export.lpt")
        ' Without a check delegate, the new, not yet existing file is still taken as valid.
        Dim d As New EnhancedFileSaveDialog(Function() sNew, Nothing)
        d.chooseFileSave()
        Assert.True(d.ValidSelection)
        Assert.Equal(sNew, d.SelectedFilePath)
    End Sub

    <Fact>
    Public Sub FolderListChooserKeepsFolderFromBrowseDelegate()
        Dim d As New EnhancedFolderChooseDialog(AddressOf PickFolder, Nothing)
        d.chooseFolder()
        Assert.True(d.ValidSelection)
        Assert.Equal(sDir, d.SelectedBaseFolder)
    End Sub

    Private Function PickFolder(ByRef arFiles() As FileInfo) As String
        ' The browse delegate fills the ByRef file list with the folder's files and returns the
        ' folder.
        arFiles = New DirectoryInfo(sDir).GetFiles()
        Return sDir
    End Function

    <Fact>
    Public Sub FilterStringListsEachTypeAndAllFiles()
        Dim oBuilder As New GarroVik.UserControls.FileDialogFilterBuilder(New GarroVik.Tools2.UserControls.FilterInfo("Parameter files", "*.lpt", " zip "))
        oBuilder.addAllFileTypes("All files")
        ' " zip " is trimmed and turned into *.zip; the types are listed with commas in the label
        ' and semicolons in the pattern, and the all-files label keeps a trailing space before its
        ' pipe.
        Assert.Equal("Parameter files (*.lpt, *.zip)|*.lpt;*.zip|All files |*.*", oBuilder.toFilterString())
    End Sub

    <Fact>
    Public Sub SaveListChooserTakesNewNameTheHostAccepts()
        Dim sNew As String = Path.Combine(sDir, "export.lpt")
        ' The host accepts only .lpt names, and export.lpt passes even though it does not exist
        ' yet.
        Dim d As New EnhancedFileSaveDialogV(Function() sNew, Function(p) p.EndsWith(".lpt"))
        d.chooseFileSave()
        Assert.True(d.ValidSelection)
        Assert.Equal(sNew, d.SelectedFilePath)
    End Sub

End Class
