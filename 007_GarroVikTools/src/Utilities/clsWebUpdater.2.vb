Imports System.Net
Imports System.Xml
Imports GarroVik.Tools.Utilities

'
' Implements some methods to download Sources from a webserver and check if ther are newer
' then the actual software version
'
' Methods for getting the manifest file and downloading the files
Namespace Utilities


    ''' <summary>
    ''' Fetches a manifest.xml from a remote address, parses it into a descriptor with a list of
    ''' file entries, and downloads those files into a local folder, either blocking or
    ''' asynchronously. downloadManifest must run first: it fills the shared oManifest field,
    ''' following one redirect when the manifest is marked as main, and downloadFiles,
    ''' downloadFilesIfNewer and the getters all read that field. During asynchronous downloads the
    ''' WebClient event handlers record errors and per-entry status through oActualManifestEntry and
    ''' bAsyncDownloadError, and forward progress and completion to delegates supplied by the
    ''' caller. cancelAsynDownload sets bCancelDownload, which ends the download loop and silences
    ''' the completion delegate.
    ''' </summary>
    Public Class clsWebUpdater

        ''' <summary>
        ''' WebClient variant that sets the protocol list and certificate check before each request
        ''' and turns off keep-alive for HTTP requests.
        ''' </summary>
        Public Class clsWebClient
            Inherits Net.WebClient

            Protected Overrides Function GetWebRequest(address As Uri) As Net.WebRequest

                ' ServicePointManager settings are process-wide, so they apply to every connection
                ' in the application, not only to this client.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls13

                ' The callback accepts a server certificate only when validation reported no
                ' policy errors.
                ServicePointManager.ServerCertificateValidationCallback = _
                                                        New Net.Security.RemoteCertificateValidationCallback(Function(oSender, oCertificate, oChain, ePolicyErrors) ePolicyErrors = Net.Security.SslPolicyErrors.None)

                Dim retVal As Net.WebRequest = MyBase.GetWebRequest(address)
                ' Only HTTP requests have KeepAlive; other request types, such as FTP, are
                ' returned unchanged.
                If (TypeOf retVal Is Net.HttpWebRequest) Then
                    CType(retVal, Net.HttpWebRequest).KeepAlive = False
                End If
                Return retVal


            End Function


        End Class

        ''' <summary>
        ''' Single client shared by manifest and file downloads; WithEvents binds the three handlers
        ''' below to it, and its IsBusy flag drives the wait loop in downloadFiles.
        ''' </summary>
        Private WithEvents oWebClient As New Net.WebClient
        Private Const C_MANIFEST As String = "manifest.xml"

        ''' <summary>
        ''' Parsed content of one manifest: whether it is a main manifest that points to another,
        ''' its scope, its version and config build strings, and the entries to download. These
        ''' defaults are what getManifestDescriptor returns when nothing is loaded.
        ''' </summary>
        Public Class clsManifestDescriptor

            Public Enum enUpdateScope
                Application
                Config
            End Enum

            Private bMainManifest As Boolean = False
            Private oScope As enUpdateScope = enUpdateScope.Application
            Private strVersionNumber As String = "0.0.0"
            Private strConfigBuild As String = "0"

            ''' <summary>
            ''' Holds clsManifestEntry objects; parseManifest replaces the whole list through
            ''' ManifestFileEntries.
            ''' </summary>
            Private alFileList As New ArrayList

            Public Property IsMainManifest() As Boolean
                Set(value As Boolean)
                    bMainManifest = value
                End Set
                Get
                    Return bMainManifest
                End Get
            End Property
            Public Property Scope() As enUpdateScope
                Set(value As enUpdateScope)
                    oScope = value
                End Set
                Get
                    Return oScope
                End Get
            End Property
            Public Property VersionNumber() As String
                Set(value As String)
                    strVersionNumber = value
                End Set
                Get
                    Return strVersionNumber
                End Get
            End Property
            Public Property ConfigBuild() As String
                Set(value As String)
                    strConfigBuild = value
                End Set
                Get
                    Return strConfigBuild
                End Get
            End Property

            Public Property ManifestFileEntries() As ArrayList
                Set(value As ArrayList)
                    alFileList = value
                End Set
                Get
                    Return alFileList
                End Get
            End Property

        End Class

        ''' <summary>
        ''' One file or directory listed in a manifest; its download URL is built from a start path,
        ''' an optional remote folder and the file name.
        ''' </summary>
        Public Class clsManifestEntry

            Private strFilename As String = ""
            Private bDirectory As Boolean = False
            ''' <summary>
            ''' Defaults to the moment the entry is created and keeps that value when the manifest
            ''' has no date element.
            ''' </summary>
            Private dtLastmodified As Date = Now
            Private strStartURL As String = ""
            Private strRemoteFolder As String = ""
            ''' <summary>
            ''' Set by downloadFiles and the file-completion handler; the completion handlers AND
            ''' these flags over all entries to report whether everything arrived.
            ''' </summary>
            Private bDownloaded As Boolean = False

            Public Property IsDownloaded() As Boolean
                Set(value As Boolean)
                    bDownloaded = value
                End Set
                Get
                    Return bDownloaded
                End Get
            End Property

            Public WriteOnly Property RemoteStartPath() As String
                Set(value As String)
                    ' Appends a slash when missing so DownloadPath can join parts by plain
                    ' concatenation; an empty value makes Substring throw
                    ' ArgumentOutOfRangeException because the start index becomes -1.
                    If Not value.Substring(value.Length - 1, 1) = "/" Then value += "/"
                    strStartURL = value
                End Set
            End Property
            Public WriteOnly Property RemoteFolder() As String
                Set(value As String)
                    ' Unlike RemoteStartPath, an empty folder is accepted and adds nothing to
                    ' DownloadPath.
                    If value.Length > 0 Then
                        If Not value.Substring(value.Length - 1, 1) = "/" Then value += "/"
                        strRemoteFolder = value
                    Else
                        strRemoteFolder = ""
                    End If
                End Set
            End Property
            ''' <summary>
            ''' Example: start path "base" (stored as "base/"), no folder and file name "app.dll"
            ''' give "base/app.dll"; with folder "bin" the result is "base/bin/app.dll".
            ''' </summary>
            Public ReadOnly Property DownloadPath() As String
                Get
                    ' strStartURL + strRemoteFolder + strFilename
                    Return strStartURL + strRemoteFolder + strFilename
                End Get
            End Property

            Public Property IsDirectory() As Boolean
                Set(value As Boolean)
                    bDirectory = value
                End Set
                Get
                    Return bDirectory
                End Get
            End Property
            Public Property Filename() As String
                Set(value As String)
                    strFilename = value
                End Set
                Get
                    Return strFilename
                End Get
            End Property
            Public Property Lastmodified() As Date
                Set(value As Date)
                    dtLastmodified = value
                End Set
                Get
                    Return dtLastmodified
                End Get
            End Property

        End Class

        Private oXMLDocument As XmlDocument
        Private oManifest As clsManifestDescriptor
        Private alDownloadedFiles As New ArrayList
        Private oActualManifestEntry As clsManifestEntry
        Private bCancelDownload As Boolean = False ' when canceling the download, Exceptions are thrown, this is to avoid this behaviour
        ''' <summary>
        ''' Optional callbacks; they stay Nothing with the parameterless constructor, and then the
        ''' handlers forward nothing.
        ''' </summary>
        Private dAsyncDownloadUpdateDelegate As delegateAsyncDownloadUpdate
        Private dAsynDownloadCompleted As delegateAsyncDownloadCompleted
        ''' <summary>
        ''' Set by the completion handlers and read once each asynchronous file has finished;
        ''' downloadFiles clears it before every file.
        ''' </summary>
        Private bAsyncDownloadError As Boolean = False
        Private sFTPUser As String = ""
        Private sFTPPWD As String = ""
        ''' <summary>
        ''' Built once at construction from the two fields above, which are initialised first by
        ''' declaration order; assigned to the client before each manifest and file download.
        ''' </summary>
        Private oNetworkCredential As New System.Net.NetworkCredential(sFTPUser, sFTPPWD)

        Public Sub New()

            MyBase.New()

        End Sub
        ''' <summary>
        ''' Stores both callbacks so progress and completion of asynchronous downloads reach the
        ''' creator from the start.
        ''' </summary>
        Public Sub New(ByRef dAsyncDownloadUpdateDelegate As delegateAsyncDownloadUpdate, ByRef dAsynDownloadCompleted As delegateAsyncDownloadCompleted)

            MyBase.New()

            Me.dAsyncDownloadUpdateDelegate = dAsyncDownloadUpdateDelegate
            Me.dAsynDownloadCompleted = dAsynDownloadCompleted

        End Sub

        ' here can the delegates set if the creator of the object wants to take cotrol about the asynchronoous calls
        Public Sub setAsyncDownloadUpdateDelegate(ByRef dAsyncDownloadUpdateDelegate As delegateAsyncDownloadUpdate)

            Me.dAsyncDownloadUpdateDelegate = dAsyncDownloadUpdateDelegate

        End Sub
        Public Sub setAsynDownloadCompleted(ByRef dAsynDownloadCompleted As delegateAsyncDownloadCompleted)

            Me.dAsynDownloadCompleted = dAsynDownloadCompleted

        End Sub


        ' checks if the actual version is newer than the version in the manifest and downloads all files 
        Public Function downloadFilesIfNewer(ByVal strActualVersion As String, ByVal strLocalTargetPath As String, _
                                             Optional ByVal bASyncDownload As Boolean = False) As Boolean

            Dim bResult As Boolean = True
            Dim iMajor As Integer
            Dim iMinor As Integer
            Dim iBuild As Integer
            Dim iManMajor As Integer
            Dim iManMinor As Integer
            Dim iManBuild As Integer

            ' With no loaded manifest, or when the loaded one is still a main manifest, nothing is
            ' downloaded and False is returned.
            If oManifest Is Nothing Then Return False
            If oManifest.IsMainManifest Then Return False ' Haert Ausschluss zum Downloader

            Dim strManifestVersion As String = oManifest.VersionNumber
            ' Both version strings must parse into major, minor and build parts or the result is
            ' False; the parsed parts are not used further, and only clsConvert.compareVersions
            ' decides whether to download.
            If clsConvert.parseVersionPartsFromString(strActualVersion, iMajor, iMinor, iBuild) Then
                If clsConvert.parseVersionPartsFromString(strManifestVersion, iManMajor, iManMinor, iManBuild) Then
                    Dim iComp As Integer
                    ' When compareVersions returns False no files are fetched and the result stays
                    ' True, so True means either a successful download or nothing to do.
                    If clsConvert.compareVersions(strManifestVersion, strActualVersion, iComp, False) Then
                        bResult = downloadFiles(strLocalTargetPath, bASyncDownload)
                    End If
                Else
                    bResult = False
                End If
            Else
                bResult = False
            End If
            Return bResult
        End Function

        Public Sub eventDownloadProgressChangedEvent(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles oWebClient.DownloadProgressChanged

            ' Reports progress for the entry held in oActualManifestEntry; TotalBytesToReceive is
            ' -1 when the server sends no length.
            If dAsyncDownloadUpdateDelegate IsNot Nothing Then
                dAsyncDownloadUpdateDelegate.Invoke(oActualManifestEntry.Filename, e.BytesReceived, e.TotalBytesToReceive, e.ProgressPercentage)
            End If
        End Sub


        Public Sub eventDownloadDataCompetedEvent(ByVal sender As Object, ByVal e As System.Net.DownloadDataCompletedEventArgs) Handles oWebClient.DownloadDataCompleted

            ' Only records the error flag; unlike the file-completion handler, it leaves every
            ' entry's IsDownloaded unchanged.
            If Not e.Error Is Nothing Then
                bAsyncDownloadError = True
            Else
                Dim abResult() As Byte = e.Result ' To fire an error if occured
            End If
            If Not dAsynDownloadCompleted Is Nothing Then
                Dim bAllDownloaded As Boolean = True
                ' The flag becomes False as soon as any entry is not marked downloaded, so the
                ' caller learns whether the whole manifest arrived.
                For Each oManEntry As clsWebUpdater.clsManifestEntry In oManifest.ManifestFileEntries
                    bAllDownloaded = bAllDownloaded And oManEntry.IsDownloaded
                Next
                ' The second delegate argument is always True; after cancelAsynDownload the
                ' delegate is not called at all.
                If Not bCancelDownload Then dAsynDownloadCompleted.Invoke(oActualManifestEntry.Filename, True, bAllDownloaded)
            End If

        End Sub

        ''' <summary>
        ''' Raised when a DownloadFileAsync started in downloadFiles ends, whether it succeeded,
        ''' failed or was cancelled.
        ''' </summary>
        Public Sub eventDownloadCompletedEvent(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles oWebClient.DownloadFileCompleted

            If Not e.Error Is Nothing Then
                bAsyncDownloadError = True
            End If
            ' The current entry counts as downloaded only when there was neither an error nor a
            ' cancellation.
            If oActualManifestEntry IsNot Nothing Then oActualManifestEntry.IsDownloaded = (e.Error Is Nothing AndAlso Not e.Cancelled)
            If Not dAsynDownloadCompleted Is Nothing Then
                Dim bAllDownloaded As Boolean = True
                For Each oManEntry As clsWebUpdater.clsManifestEntry In oManifest.ManifestFileEntries
                    bAllDownloaded = bAllDownloaded And oManEntry.IsDownloaded
                Next
                ' The completion report is suppressed once bCancelDownload is set, so a cancelled
                ' file produces no callback.
                If Not bCancelDownload Then dAsynDownloadCompleted.Invoke(oActualManifestEntry.Filename, True, bAllDownloaded)
            End If

        End Sub

        ''' <summary>
        ''' Downloads every manifest entry into strLocalTargetPath one at a time and returns True
        ''' only if each entry lay inside the folder and arrived without error. A failing entry does
        ''' not stop the loop; cancellation does.
        ''' </summary>
        Public Function downloadFiles(ByVal strLocalTargetPath As String, _
                                      Optional ByVal bASyncDownload As Boolean = False) As Boolean

            Dim bResult As Boolean = True
            ' Cleared first so a cancel left over from an earlier run does not end this one at
            ' once.
            bCancelDownload = False

            If oManifest Is Nothing Then Return False
            If oManifest.IsMainManifest Then Return False ' Haert Ausschluss zum Downloader

            ' Same process-wide settings as in clsWebClient, set again because oWebClient is a
            ' plain WebClient.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls13

            ServicePointManager.ServerCertificateValidationCallback = _
                                                    New Net.Security.RemoteCertificateValidationCallback(Function(oSender, oCertificate, oChain, ePolicyErrors) ePolicyErrors = Net.Security.SslPolicyErrors.None)

            oWebClient.Credentials = oNetworkCredential
            ' A fresh list per call, so getDownloadedFiles only reflects the latest run.
            alDownloadedFiles = New ArrayList

            ' The trailing backslash is needed because target names are built by concatenation
            ' below.
            If Not strLocalTargetPath.EndsWith("\") Then strLocalTargetPath += "\"
            Dim oDirInfo As IO.DirectoryInfo = New IO.DirectoryInfo(strLocalTargetPath)
            ' A missing folder is not created; nothing is downloaded and False is returned.
            If oDirInfo.Exists Then
                bAsyncDownloadError = False
                For Each oManEntry As clsWebUpdater.clsManifestEntry In oManifest.ManifestFileEntries
                    Try
                        Dim strTargetFilename As String = strLocalTargetPath + oManEntry.Filename
                        ' Example: with target "C:\Upd\" and file name "..\x.dll" the full path is
                        ' "C:\x.dll", which is outside the folder, so the entry is skipped and the
                        ' overall result becomes False.
                        If Not isInsideFolder(strLocalTargetPath, strTargetFilename) Then
                            bResult = False
                            oManEntry.IsDownloaded = False
                            Continue For
                        End If
                        ' Set before starting so the event handlers report and mark the entry that
                        ' is actually downloading.
                        oActualManifestEntry = oManEntry

                        If bASyncDownload = False Then ' sync
                            Try
                                ' The blocking call raises no completion event, so the entry
                                ' status is set here instead.
                                oWebClient.DownloadFile(oManEntry.DownloadPath, strTargetFilename)
                                oManEntry.IsDownloaded = True
                            Catch ex As Exception
                                bResult = False
                                oManEntry.IsDownloaded = False
                            End Try

                        Else      ' async
                            Dim oUriBuilder As UriBuilder = New UriBuilder(oManEntry.DownloadPath)

                            Try
                                bAsyncDownloadError = False
                                oWebClient.DownloadFileAsync(oUriBuilder.Uri, strTargetFilename)
                                ' Waits for the asynchronous download while pumping the Windows
                                ' Forms message loop, so progress and completion events and a
                                ' cancel from the UI can run; the call still returns only after
                                ' each file has finished.
                                While oWebClient.IsBusy
                                    System.Windows.Forms.Application.DoEvents()
                                    System.Threading.Thread.Sleep(50)
                                    If bCancelDownload Then
                                        bResult = False
                                        ' Exit Function returns the function's own return value,
                                        ' which is False here; files finished earlier stay in
                                        ' alDownloadedFiles.
                                        Exit Function
                                    End If
                                End While
                                ' One more pump gives the completion event a chance to run and set
                                ' bAsyncDownloadError before it is read below.
                                System.Windows.Forms.Application.DoEvents()
                                System.Threading.Thread.Sleep(30)


                                If Not bAsyncDownloadError Then
                                    oManEntry.IsDownloaded = True
                                Else
                                    bResult = False
                                    oManEntry.IsDownloaded = False
                                End If

                            Catch e As Exception
                                bResult = False
                                oManEntry.IsDownloaded = False
                            End Try

                        End If
                        ' Also catches a cancel made during a blocking download, so the loop stops
                        ' before the next entry.
                        If bCancelDownload Then
                            bResult = False
                            oManEntry.IsDownloaded = False
                            Exit Function
                        End If

                        ' Reached after any attempt that was not cancelled, including a failed
                        ' one; IsDownloaded tells which files really arrived.
                        alDownloadedFiles.Add(strTargetFilename)
                    Catch e As Exception
                        bResult = False
                        oManEntry.IsDownloaded = False
                    End Try
                Next
            Else
                bResult = False
            End If
            Return bResult
        End Function

        ''' <summary>
        ''' Resolves both paths with GetFullPath so ".." segments and relative parts are collapsed
        ''' before the prefix test, and compares case-insensitively as Windows paths are.
        ''' </summary>
        Private Shared Function isInsideFolder(ByVal strBasePath As String, ByVal strPath As String) As Boolean
            Dim strBase As String = IO.Path.GetFullPath(strBasePath)
            ' The trailing separator keeps "C:\Upd" from matching a sibling such as "C:\Update\x".
            If Not strBase.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then strBase += IO.Path.DirectorySeparatorChar
            Return IO.Path.GetFullPath(strPath).StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function cancelAsynDownload() As Boolean

            Dim bResult As Boolean = True
            Try

                ' Set before CancelAsync so the completion event raised by the cancel does not
                ' call the delegate and the wait loop in downloadFiles exits.
                bCancelDownload = True
                oWebClient.CancelAsync()
                ' The interrupted entry is marked as not downloaded so the all-downloaded check
                ' reports False.
                If oActualManifestEntry IsNot Nothing Then oActualManifestEntry.IsDownloaded = False

            Catch e As Exception
                bResult = False
            End Try

            Return bResult
        End Function

        ' returns the filenames of the downloaded and checked update packages
        Public Function getDownloadedFiles() As ArrayList

            ' Returns the list object itself; the next downloadFiles call replaces it with a new
            ' one.
            Return alDownloadedFiles

        End Function

        Public Function getVersionFromManifest() As String
            Dim strResult As String
            ' An empty string signals that no manifest has been loaded yet.
            If Not oManifest Is Nothing Then
                strResult = oManifest.VersionNumber
            Else
                strResult = ""
            End If
            Return strResult
        End Function

        Public Function getConfigBuildFromManifest() As String
            Dim strResult As String
            ' As with the version, an empty string means no manifest is loaded.
            If Not oManifest Is Nothing Then
                strResult = oManifest.ConfigBuild
            Else
                strResult = ""
            End If
            Return strResult
        End Function

        Public Function getManifestDescriptor() As clsManifestDescriptor
            Dim oResult As clsManifestDescriptor
            If Not oManifest Is Nothing Then
                oResult = oManifest
            Else
                ' A default descriptor is handed out but not stored, so oManifest stays Nothing.
                oResult = New clsManifestDescriptor
            End If
            Return oResult

        End Function

        ''' <summary>
        ''' Loads and parses manifest.xml from strRemoteAddress into oManifest. A main manifest is a
        ''' pointer: its first entry's DownloadPath becomes the address of the real manifest, which
        ''' is fetched and parsed in its place.
        ''' </summary>
        Public Function downloadManifest(ByVal strRemoteAddress As String) As Boolean

            Dim bResult As Boolean = True
            Dim strXMLManifest As String = ""
            bResult = downloadManifest(strRemoteAddress, strXMLManifest)

            ' An empty downloaded text counts as failure only through the unchanged result;
            ' nothing is parsed and oManifest keeps its previous value.
            If bResult And Not strXMLManifest = "" Then
                bResult = parseManifest(strXMLManifest, strRemoteAddress, oManifest)
                If bResult Then
                    ' Example: address "base" and a main manifest whose first entry is named "v2"
                    ' give DownloadPath "base/v2", from which "base/v2/manifest.xml" is fetched.
                    If oManifest?.IsMainManifest = True Then
                        If oManifest.ManifestFileEntries.Count >= 1 Then
                            Dim oFileEntry As clsManifestEntry = CType(oManifest.ManifestFileEntries(0), clsManifestEntry)
                            bResult = downloadManifest(oFileEntry.DownloadPath, strXMLManifest)
                            If bResult And Not strXMLManifest = "" Then
                                ' The second manifest replaces the first; if it is also marked
                                ' main it is not followed, and the download methods then refuse
                                ' it.
                                bResult = parseManifest(strXMLManifest, oFileEntry.DownloadPath, oManifest)
                            End If
                        Else
                            ' oManifest still holds the main manifest at this point, so later
                            ' calls see a manifest they will not download.
                            Return False
                        End If

                    End If
                End If
            End If

            Return bResult
        End Function

        ''' <summary>
        ''' Fetches the raw manifest text; any exception, such as a network or HTTP error, becomes
        ''' False with an empty string.
        ''' </summary>
        Private Function downloadManifest(ByVal strRemoteAddress As String, ByRef strXMLManifest As String) As Boolean

            Dim bResult As Boolean = True
            Try

                ' Process-wide settings, repeated here so manifest requests get them before any
                ' file download has run.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls13

                ServicePointManager.ServerCertificateValidationCallback = _
                    New Net.Security.RemoteCertificateValidationCallback(Function(oSender, oCertificate, oChain, ePolicyErrors) ePolicyErrors = Net.Security.SslPolicyErrors.None)

                oWebClient.Credentials = oNetworkCredential
                ' A "/" is always inserted, so an address that already ends with "/" yields a
                ' double slash.
                strXMLManifest = oWebClient.DownloadString(strRemoteAddress + "/" + C_MANIFEST)
            Catch ex As Exception
                strXMLManifest = ""
                bResult = False
            End Try
            Return bResult
        End Function

        ''' <summary>
        ''' Parses manifest XML into a new descriptor and stores it in both the ByRef parameter and
        ''' the field. The parameter shadows the field, and the local oActualManifestEntry shadows
        ''' the field of that name, so parsing does not disturb a running download.
        ''' </summary>
        Public Function parseManifest(ByVal strXML As String, ByVal strRemoteAddress As String, ByRef oManifest As clsManifestDescriptor) As Boolean

            Dim bResult As Boolean = True
            Dim oLocalManifestDesc As New clsManifestDescriptor
            Dim oActualManifestEntry As clsManifestEntry

            Dim alManifestEntries As New ArrayList


            Try
                ' With no XmlResolver, external resources such as DTDs or external entities are
                ' not fetched while loading.
                Dim oManfestDoc As New XmlDocument() With {
                    .XmlResolver = Nothing
                }
                oManfestDoc.LoadXml(strXML)

                ' get the VersionInfos
                Dim oVersionNodeList As XmlNodeList = oManfestDoc.GetElementsByTagName("versioninfo")
                ' Only the first versioninfo element is read; without one the descriptor keeps its
                ' defaults.
                If oVersionNodeList.Count >= 1 Then
                    Dim oVersionNode = oVersionNodeList.Item(0)
                    ' ------------------------- <versioninfo>---------------------

                    oLocalManifestDesc = New clsManifestDescriptor
                    ' ------------------------- <main isMain = "true|false">---------------------
                    ' ------------------------- </main>---------------------
                    For Each oChildnode As XmlNode In oVersionNode.ChildNodes
                        ' Element names are compared in lower case; unknown children are ignored.
                        Select Case oChildnode.Name.ToLower
                            Case ("main")
                                Try
                                    ' CType accepts text such as "true" or "false"; any other text
                                    ' returns False at once, leaving both the parameter and the
                                    ' field unchanged.
                                    oLocalManifestDesc.IsMainManifest = CType(oChildnode.ChildNodes.Item(0).InnerText, Boolean)
                                Catch ex As Exception
                                    Return False
                                End Try


                            Case ("scope")
                                ' A scope text other than application or config leaves the default
                                ' Application.
                                Select Case oChildnode.ChildNodes.Item(0).InnerText.ToLower
                                    Case ("application")
                                        oLocalManifestDesc.Scope = clsManifestDescriptor.enUpdateScope.Application
                                    Case ("config")
                                        oLocalManifestDesc.Scope = clsManifestDescriptor.enUpdateScope.Config
                                End Select

                            Case ("versionnumber")
                                ' An element without a text child makes Item(0) Nothing, and the
                                ' resulting exception is caught by the outer handler, giving
                                ' False.
                                oLocalManifestDesc.VersionNumber = oChildnode.ChildNodes.Item(0).InnerText

                            Case ("configbuild")
                                oLocalManifestDesc.ConfigBuild = oChildnode.ChildNodes.Item(0).InnerText

                        End Select

                    Next

                End If
                oVersionNodeList = oManfestDoc.GetElementsByTagName("file")
                ' ------------------------- <file>---------------------
                If oVersionNodeList.Count >= 1 Then
                    ' Only the first file element is read; each of its child elements becomes one
                    ' entry, whose own children supply name, type and date.
                    Dim oVersionNode = oVersionNodeList.Item(0)

                    ' ------------------------- <filename>---------------------
                    ' ------------------------- </filename>---------------------
                    ' ------------------------- <type>---------------------
                    ' ------------------------- </type>---------------------
                    ' ------------------------- <filelastmodified>---------------------
                    ' ------------------------- </filelastmodified>---------------------
                    For Each oChildnode As XmlNode In oVersionNode.ChildNodes
                        oActualManifestEntry = New clsManifestEntry
                        For Each ooFileNode As XmlNode In oChildnode.ChildNodes
                            ' Set while visiting each child, so an entry element without children
                            ' keeps an empty start path.
                            oActualManifestEntry.RemoteStartPath = strRemoteAddress
                            Select Case ooFileNode.Name.ToLower
                                Case ("filename")
                                    oActualManifestEntry.Filename = ooFileNode.ChildNodes.Item(0).InnerText

                                Case ("type")
                                    Try
                                        ' The type text is compared case-sensitively, unlike the
                                        ' element names; other values leave IsDirectory False.
                                        Select Case ooFileNode.ChildNodes.Item(0).InnerText
                                            Case ("directory")
                                                oActualManifestEntry.IsDirectory = True
                                            Case ("file")
                                                oActualManifestEntry.IsDirectory = False
                                        End Select
                                    Catch ex As Exception
                                        Return False
                                    End Try

                                Case ("filelastmodified"), ("lastmodified")
                                    Dim strDateTime As String = ooFileNode.ChildNodes.Item(0).InnerText
                                    ' A date clsConvert cannot convert, or CDate cannot read,
                                    ' fails the whole parse through the outer handler.
                                    oActualManifestEntry.Lastmodified = CDate(clsConvert.convertGermanDateTimeToLocalCulture(strDateTime, False, True))
                            End Select
                        Next
                        alManifestEntries.Add(oActualManifestEntry)
                    Next

                End If

                oLocalManifestDesc.ManifestFileEntries = alManifestEntries
                ' Reached only when parsing succeeded, so a failed parse never hands back a
                ' half-filled descriptor.
                oManifest = oLocalManifestDesc
            Catch e As Exception
                bResult = False
            End Try

            ' After a caught exception the ByRef parameter is unchanged, so the field gets back
            ' what the caller passed; the early Return False paths skip this line.
            Me.oManifest = oManifest

            Return bResult

        End Function

    End Class

End Namespace
