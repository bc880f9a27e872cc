Imports System.Xml
Imports System.Net
Imports System.UriBuilder
Imports System.Threading
Namespace Utilities
Public Class clsWebUpdater


    Public Class clsWebClient
        Inherits WebClient

        Protected Overrides Function GetWebRequest(ByVal address As System.Uri) As System.Net.WebRequest
            Dim req = MyBase.GetWebRequest(address)
            If TypeOf req Is HttpWebRequest Then
                DirectCast(req, HttpWebRequest).KeepAlive = False
            End If
            Return req
        End Function
    End Class

#Region "[Member]"
    Private WithEvents oWebClient As New System.Net.WebClient

    Private Const C_MANIFEST As String = "manifest.xml"

    Private oXMLDocument As XmlDocument

    Private oManifest As clsManifestDescriptor
    Private alDownloadedFiles As New ArrayList
    Private oActualManifestEntry As clsManifestEntry
    Private bCancelDownload As Boolean = False
    Private dAsyncDownloadUpdateDelegate As delegateAsyncDownloadUpdate
    Private dAsynDownloadCompleted As delegateAsyncDownloadCompleted
    Private bAsyncDownloadError As Boolean = False

    ''Fuer nicht-Anonymen FTP-Zugriff erforderlich
    Private sFTPUser As String = ""
    Private sFTPPWD As String = ""
    Private oNetworkCredential As New System.Net.NetworkCredential(sFTPUser, sFTPPWD)

#End Region

    Public Sub New()
        ''Constructor ohne Get-Update-Delegate und Download-Complete Delegate
    End Sub

    Public Sub New(ByRef dAsyncDownloadUpdateDelegate As delegateAsyncDownloadUpdate, _
                   ByRef dAsynDownloadCompleted As delegateAsyncDownloadCompleted)

        ''Delegates setzen
        Me.dAsyncDownloadUpdateDelegate = dAsyncDownloadUpdateDelegate
        Me.dAsynDownloadCompleted = dAsynDownloadCompleted

    End Sub

    Public Sub setAsyncDownloadUpdateDelegate(ByRef dAsyncDownloadUpdateDelegate As delegateAsyncDownloadUpdate)

        Me.dAsyncDownloadUpdateDelegate = dAsyncDownloadUpdateDelegate

    End Sub

    Public Sub setAsynDownloadCompleted(ByRef dAsynDownloadCompleted As delegateAsyncDownloadCompleted)

        Me.dAsynDownloadCompleted = dAsynDownloadCompleted

    End Sub

    Public Function doDownloadFilesIfNewer(ByVal strActualVersion As String, _
                                           ByVal strLocalTargetPath As String, _
                                           Optional ByVal bASyncDownload As Boolean = False) As Boolean

        ''Vergleicht die Actuelle Version gegen die Manifest-Version und
        ''ladet die neueren Manifest-Files vom aktuellen Ort des Manifests

        ''Versionsnummernteile des aktuellen Files
        Dim iActMajor As Integer
        Dim iActMinor As Integer
        Dim iActBuild As Integer

        ''Versionsnummernteile der anzugleichenden Version
        Dim iComMajor As Integer
        Dim iComMinor As Integer
        Dim iComBuild As Integer

        ''Gottlob. Wir sind noch nicht zu blöd über Strings hinaus zu denken.
        Dim strVersionNumber As String

        ''Bei beiden Verarbeitungen ist das Resultat 'Erfolgreich'
        Dim bSuccess As Boolean = True

        ''Kein Manifest eingestellt
        If oManifest Is Nothing Then Return False

        ''Muss von der gleichen Player-Version wie Manifest sein
        ''Daher kein Download auf der Manifest-Hauptdatei (die keinen Inhalt hat, sondern nur eine Liste auf andere Manifests)
        If oManifest.IsMainManifest Then Return False

        ''Die Manifest-Applikation bzw. Versions-Nummer
        strVersionNumber = oManifest.VersionNumber

        ''Versionsnummer des aktuellen Players eruieren
        If clsConvert.parseVersionPartsFromString(strActualVersion, iActMajor, iActMinor, iActBuild) Then

            ''Aus der Manifest-Versionsnummer die Nummern-Teile eruieren
            If clsConvert.parseVersionPartsFromString(strVersionNumber, iComMajor, iComMinor, iComBuild) Then

                ''Zwei Versionsnummern vergleichen und bei Erfolg downloaden
                Dim iRes As Integer
                If clsConvert.compareVersions(strVersionNumber, strActualVersion, iRes, False) Then

                    bSuccess = Me.doDownloadFiles(strLocalTargetPath, bASyncDownload)

                End If

            Else

                ''Die übergebene Versionsnummer ist nicht gültig
                bSuccess = False

            End If

        Else

            ''Die Player-Versionsnummer ist ungültig
            bSuccess = False

        End If

        ''Ergebnis dieser Aktion zurückgeben
        Return bSuccess

    End Function

    Public Sub eventDownloadProgressChangedEvent(ByVal sender As System.Object, _
                                                 ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles oWebClient.DownloadProgressChanged

        If Not Me.dAsyncDownloadUpdateDelegate Is Nothing Then

            Me.dAsyncDownloadUpdateDelegate.Invoke(Me.oActualManifestEntry.Filename, e.BytesReceived, e.TotalBytesToReceive, e.ProgressPercentage)

        End If

    End Sub

    Public Sub eventDownloadDataCompetedEvent(ByVal sender As System.Object, _
                                              ByVal e As System.Net.DownloadDataCompletedEventArgs) Handles oWebClient.DownloadDataCompleted

        Dim bData As Byte()

        If Not e.Error Is Nothing Then

            ''den Write-to-File-Error festhalten
            Me.bAsyncDownloadError = True

        Else

            ''Take data
            bData = e.Result

        End If

        ''Invoke completed Delegate
        If Not Me.dAsynDownloadCompleted Is Nothing Then

            Dim bDownloadSuccess As Boolean = True
            For Each oEntry As clsManifestEntry In Me.oManifest.ManifestFileEntries
                bDownloadSuccess = bDownloadSuccess And oEntry.IsDownloaded
            Next

            ''Nur Ergebnis zurückgeben, wenn Download nicht abgebrochen wurde
            If Not Me.bCancelDownload Then Me.dAsynDownloadCompleted.Invoke(Me.oActualManifestEntry.Filename, True, bDownloadSuccess)

        End If

    End Sub

    Public Sub eventDownloadCompletedEvent(ByVal sender As System.Object, _
                                           ByVal e As System.ComponentModel.AsyncCompletedEventArgs) Handles oWebClient.DownloadFileCompleted

        ''Check for write-to-file-error
        If Not e.Error Is Nothing Then

            ''den Write-to-File-Error festhalten
            Me.bAsyncDownloadError = True

        End If

        ''Status der aktuellen Datei festhalten
        If Not Me.oActualManifestEntry Is Nothing Then Me.oActualManifestEntry.IsDownloaded = (e.Error Is Nothing AndAlso Not e.Cancelled)

        ''Invoke completed Delegate
        If Not Me.dAsynDownloadCompleted Is Nothing Then

            Dim bDownloadSuccess As Boolean = True
            For Each oEntry As clsManifestEntry In Me.oManifest.ManifestFileEntries
                bDownloadSuccess = bDownloadSuccess And oEntry.IsDownloaded
            Next

            ''Nur Ergebnis zurückgeben, wenn Download nicht abgebrochen wurde
            If Not Me.bCancelDownload Then Me.dAsynDownloadCompleted.Invoke(Me.oActualManifestEntry.Filename, True, bDownloadSuccess)

        End If

    End Sub

    Public Function doDownloadFiles(ByVal strLocalTargetPath As String, Optional ByVal bASyncDownload As Boolean = False) As Boolean

        ''Reset the Download-Cancel-Flag
        Me.bCancelDownload = False

        ''Kein Manifest eingestellt
        If oManifest Is Nothing Then Return False

        ''Muss von der gleichen Player-Version wie Manifest sein
        ''Daher kein Download der Hauptdatei (die keinen Inhalt hat)
        If oManifest.IsMainManifest Then Return False

        ''Credendials mitgeben
        Me.oWebClient.Credentials = Me.oNetworkCredential

        ''Download in Shared Events für Delegate
        Me.alDownloadedFiles = New ArrayList

        ''Target Pfad parsen
        If Not strLocalTargetPath.EndsWith("\") Then strLocalTargetPath &= "\"

        ''Verzeichnis-Test:
        Dim dirLocalTargetPath As New IO.DirectoryInfo(strLocalTargetPath)

        ''Fehlerbehandlung, falls das Target-Directory nicht existiert
        ''Keine Directories anlegen oder nach File-Überbleibseln suchen
        If dirLocalTargetPath.Exists Then

            ''Downloaden...
            Dim bSuccess As Boolean = True

            ''Asyn-Download-Error zurückstellen
            Me.bAsyncDownloadError = False

            ''Take all files defined in the manifest and download them
            For Each oEntry As clsManifestEntry In Me.oManifest.ManifestFileEntries

                ''Take targetfilename
                Dim strTargetFilename As String = strLocalTargetPath & oEntry.Filename

                ''Zieldatei muss innerhalb des Target-Verzeichnisses liegen
                If Not isPathInsideFolder(strLocalTargetPath, strTargetFilename) Then
                    bSuccess = False
                    oEntry.IsDownloaded = False
                    Continue For
                End If

                ''Track actual entry (Achtung keine Multi-Thread APP!!!)
                Me.oActualManifestEntry = oEntry

                ''Download-File---------------------------------------------------------------------------------------------------------------------------
                ''Download the files
                Try

                    If Not bASyncDownload Then

                        ''Synchroner Download verwenden
                        Try

                            Me.oWebClient.DownloadFile(oEntry.DownloadPath, strTargetFilename)

                            ''flag setzen, dass Datei gedowloaded wurde
                            oEntry.IsDownloaded = True

                        Catch ex As Exception

                            ''Falls Fehler flag setzen
                            bSuccess = False
                            oEntry.IsDownloaded = False

                        End Try

                    Else

                        Dim newUri As New UriBuilder(oEntry.DownloadPath)

                        ''Asynchronen Download verwenden
                        Try

                            ''Asyn-Download-Error für diese Datei zurückstellen
                            Me.bAsyncDownloadError = False

                            ''Hier kommt ein Sync-File hin:
                            Me.oWebClient.DownloadFileAsync(newUri.Uri, strTargetFilename)

                            ''Solange jetzt DoEvents, bis fertig
                            While Me.oWebClient.IsBusy

                                System.Windows.Forms.Application.DoEvents()

                                ''Pause einfügen, damit einige Downloads angezeigt werden können
                                Threading.Thread.Sleep(50)

                                ''Download-Abbruch und Thread beenden
                                If Me.bCancelDownload Then

                                    ''Flag setzen, dass der Download nicht fertig war
                                    bSuccess = False
                                    Exit For

                                End If

                            End While

                            ''Am Schluss trotzdem ein Doevents, um event zu feuern
                            System.Windows.Forms.Application.DoEvents()
                            Thread.Sleep(30)

                            ''Haben wir einen Filewrite-Error gehabt, dann natürlich den Download-Status auf Faslse setzen und nochmals
                            ''downloaden, solange der Cancel-flag inaktiv
                            If Not Me.bAsyncDownloadError Then

                                ''flag setzen, dass Datei gedowloaded wurde
                                oEntry.IsDownloaded = True

                            Else

                                ''Falls Fehler flag setzen
                                bSuccess = False
                                oEntry.IsDownloaded = False

                            End If

                        Catch ex As Exception

                            ''Falls Fehler flag setzen
                            bSuccess = False
                            oEntry.IsDownloaded = False

                        End Try

                    End If

                    ''Bei Abbruch gleich hier trashen
                    If Me.bCancelDownload Then

                        ''Rückgabewert auf False, da kein Thread-Abschluss
                        bSuccess = False

                        ''flag setzen, dass Datei nicht gedowloaded wurde
                        oEntry.IsDownloaded = False

                        ''Ganze Methode abbrechen
                        Exit For

                    End If

                    ''downloadete Datei protokollieren
                    Me.alDownloadedFiles.Add(strTargetFilename)

                Catch exDownload As Exception
                    ''Falls Fehler flag setzen
                    bSuccess = False
                    oEntry.IsDownloaded = False
                End Try

            Next

            Return bSuccess

        Else

            ''Falls Target Directory nicht existiert
            Return False

        End If

    End Function

    Private Shared Function isPathInsideFolder(ByVal strFolder As String, ByVal strPath As String) As Boolean

        Try
            Dim strBase As String = IO.Path.GetFullPath(strFolder)
            If Not strBase.EndsWith(IO.Path.DirectorySeparatorChar) Then strBase &= IO.Path.DirectorySeparatorChar
            Dim strFull As String = IO.Path.GetFullPath(strPath)
            Return strFull.Length > strBase.Length AndAlso strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function doCancelAsynDownload() As Boolean

        ''Cancel all currently running downloads

        Dim bSuccess As Boolean = True
        Try

            ''Stop downloading
            Me.bCancelDownload = True
            Me.oWebClient.CancelAsync()

            ''Flag setzen, dass Datei noch nicht vollkommen gedowloaded wurde
            If Not Me.oActualManifestEntry Is Nothing Then Me.oActualManifestEntry.IsDownloaded = False

        Catch ex As Exception
            bSuccess = False
        End Try

        Return bSuccess


    End Function

    Public Function getDownloadedFiles() As ArrayList

        ''Return the downloaded files
        Return Me.alDownloadedFiles

    End Function

    Public Function getVersionFromManifest() As String

        If Not Me.oManifest Is Nothing Then
            Return Me.oManifest.VersionNumber
        End If

        Return ""

    End Function

    Public Function getConfigBuildFromManifest() As String

        If Not Me.oManifest Is Nothing Then
            Return Me.oManifest.ConfigBuild
        End If

        Return ""

    End Function

    Public Function getManifestDescriptor() As clsManifestDescriptor

        If Not Me.oManifest Is Nothing Then
            Return Me.oManifest
        End If

        Return New clsManifestDescriptor

    End Function

    Public Function doDownloadManifest(ByVal strRemoteAddress As String) As Boolean

        ''Checked which manifest is the respective to download
        Dim bSuccess As Boolean = True

        ''Das Manifest auf dem Webserver liegt unter: strRemoteAddress & "/manifest.xml"...
        Dim strXMLManifest As String = ""

        ''Taken the content of the fist manifest
        bSuccess = Me.doDownloadManifest(strRemoteAddress, strXMLManifest)

        ''Successful got the respective manifest file
        If bSuccess And strXMLManifest <> "" Then

            ''parse the respective manifest
            bSuccess = Me.parseManifest(strXMLManifest, strRemoteAddress, Me.oManifest)

            ''If there is a main manifest then need to get the actual version manifest
            If bSuccess And (Not Me.oManifest Is Nothing AndAlso Me.oManifest.IsMainManifest) Then

                ''Main manifest file only consists of a list to other manifests downloaded in the course of this call
                ''Take the first manifest file in the list
                If Me.oManifest.ManifestFileEntries.Count >= 1 Then

                    Dim oMFEntry As clsManifestEntry = Me.oManifest.ManifestFileEntries(0)

                    ''Main-Manifest gefunden and lets download the dedicated manifest
                    bSuccess = Me.doDownloadManifest(oMFEntry.DownloadPath, strXMLManifest)

                    ''Download of respective main manifest successfully
                    If bSuccess And strXMLManifest <> "" Then

                        ''Parse the manifest file
                        bSuccess = Me.parseManifest(strXMLManifest, oMFEntry.DownloadPath, Me.oManifest)

                    End If

                Else

                    ''Main manifest file only consists of a list to other manifests downloaded in the course of this call
                    ''this list is empty
                    Return False

                End If

            End If
        End If

        Return bSuccess

    End Function

    Private Function doDownloadManifest(ByVal strRemoteAddress As String, _
                                        ByRef strXMLManifest As String) As Boolean

        ''Downloader for manifest-file
        Dim bSuccess As Boolean = True

        ''Try, catch, throw, kotz, krepiere, brech
        Try

            ''Das Manifest auf dem Webserver liegt unter: strRemoteAddress & "/manifest.xml"...
            Dim strManifestLocation As String = strRemoteAddress & "/" & C_MANIFEST
            Me.oWebClient.Credentials = Me.oNetworkCredential
            strXMLManifest = Me.oWebClient.DownloadString(strManifestLocation)

        Catch ex As Exception

            ''Allocated XML Manifest String reinitialisieren
            strXMLManifest = ""
            bSuccess = False

        End Try


        ''Das Ergebnis des XML-Files abliefern
        Return bSuccess

    End Function

    Public Function parseManifest(ByVal strXML As String, _
                                  ByVal strRemoteAddress As String, _
                                  ByRef oManifest As clsManifestDescriptor) As Boolean

        ''Das Resultat für diesen Methodenaufruf
        Dim bSuccess As Boolean = True

        ''Create new Descriptor
        Dim tmpManifest As New clsManifestDescriptor

        ''Create Manifest List
        Dim alManifestList As New ArrayList

        Try

            ''XML-Document selber verarbeiten kann man dieses
            Dim tmpXML As New XmlDocument
            tmpXML.XmlResolver = Nothing

            tmpXML.LoadXml(strXML)

            ''Do the versioninfo!!!!
            Dim xmlVersionInfo As XmlNodeList = tmpXML.GetElementsByTagName("versioninfo")

            If xmlVersionInfo.Count >= 1 Then

                Dim xmlVersionInfoNode As XmlNode = xmlVersionInfo.Item(0)

                tmpManifest = New clsManifestDescriptor

                ''Weiter alle Versioninfos parsen
                For Each xmlSingleVersionInfo As XmlNode In xmlVersionInfoNode.ChildNodes

                    ''Values in manifest nach MDN parsen und
                    Select Case xmlSingleVersionInfo.Name.ToLower

                        Case "main"

                            ''checken, welches upgrade überhaupt gedownload werden muss...
                            Try
                                tmpManifest.IsMainManifest = CBool(xmlSingleVersionInfo.ChildNodes.Item(0).InnerText)
                            Catch ex As Exception
                                Return False
                            End Try

                        Case "scope"

                            ''Scope des Updates holen
                            Select Case xmlSingleVersionInfo.ChildNodes.Item(0).InnerText.ToLower

                                Case "application"
                                    tmpManifest.Scope = clsManifestDescriptor.enUpdateScope.Application

                                Case "config"
                                    tmpManifest.Scope = clsManifestDescriptor.enUpdateScope.Config

                            End Select

                        Case "versionnumber"
                            tmpManifest.VersionNumber = xmlSingleVersionInfo.ChildNodes.Item(0).InnerText

                        Case "configbuild"
                            tmpManifest.ConfigBuild = xmlSingleVersionInfo.ChildNodes.Item(0).InnerText

                    End Select
                Next

            End If

            ''Jetzt die Files in den Versioninfos downloaden
            xmlVersionInfo = tmpXML.GetElementsByTagName("file")

            If xmlVersionInfo.Count >= 1 Then

                Dim xmlFileInfoNode As XmlNode = xmlVersionInfo.Item(0)

                ''Alle drei File-Informationen parsen
                For Each XmlFileInfo As XmlNode In xmlFileInfoNode.ChildNodes

                    ''Create Entry
                    Dim oEntry As New clsManifestEntry

                    For Each xmlSingleFileItem As XmlNode In XmlFileInfo.ChildNodes

                        ''Remote Path eintragen
                        oEntry.RemoteStartPath = strRemoteAddress

                        ''Teste die Eigenschaften
                        Select Case xmlSingleFileItem.Name.ToLower

                            Case "filename"
                                oEntry.Filename = xmlSingleFileItem.ChildNodes.Item(0).InnerText

                            Case "type"

                                Try
                                    Select Case xmlSingleFileItem.ChildNodes.Item(0).InnerText

                                        Case "directory"
                                            oEntry.IsDirectory = True

                                        Case "file"
                                            oEntry.IsDirectory = False

                                    End Select
                                Catch ex As Exception
                                    Return False
                                End Try

                            Case "filelastmodified", "lastmodified"

                                ''Konvertieren des Datums und der Zeit von deutschem Format
                                ''ist leider notwendig, weil USA-Datum im XML
                                Dim strActDate As String = xmlSingleFileItem.ChildNodes.Item(0).InnerText
                                oEntry.Lastmodified = CDate(clsConvert.convertGermanDateTimeToLocalCulture(strActDate, False, True))

                        End Select

                    Next

                    ''Add Entry to List
                    alManifestList.Add(oEntry)

                Next

            End If

            ''Basis the Manifest Liste als iList
            tmpManifest.ManifestFileEntries = alManifestList

            ''Assign result
            oManifest = tmpManifest

        Catch ex As Exception

            ''Report fail
            bSuccess = False

        End Try

        ''Keep track of manifest file
        Me.oManifest = oManifest

        Return bSuccess

    End Function

    Public Class clsManifestDescriptor

#Region "[Member]"

        Private bMainManifest As Boolean = False

        Public Enum enUpdateScope
            Application
            Config
        End Enum

        Private oScope As enUpdateScope = enUpdateScope.Application

        Private strVersionNumber As String = "0.0.0"
        Private strConfigBuild As String = "0"
        Private alFileList As New ArrayList

#End Region

#Region "[Properties]"

        Public Property IsMainManifest() As Boolean
            Get
                Return Me.bMainManifest
            End Get
            Set(ByVal value As Boolean)
                Me.bMainManifest = value
            End Set
        End Property

        Public Property Scope() As enUpdateScope
            Get
                Return Me.oScope
            End Get
            Set(ByVal value As enUpdateScope)
                Me.oScope = value
            End Set
        End Property

        Public Property VersionNumber() As String
            Get
                Return Me.strVersionNumber
            End Get
            Set(ByVal value As String)
                Me.strVersionNumber = value
            End Set
        End Property

        Public Property ConfigBuild() As String
            Get
                Return Me.strConfigBuild
            End Get
            Set(ByVal value As String)
                Me.strConfigBuild = value
            End Set
        End Property

        Public Property ManifestFileEntries() As ArrayList
            Get
                Return Me.alFileList
            End Get
            Set(ByVal value As ArrayList)
                Me.alFileList = value
            End Set
        End Property

#End Region
    End Class

    Public Class clsManifestEntry

#Region "[Member]"
        ''Filename des Frames
        Private strFilename As String = ""
        ''Verzeichnisangabe
        Private bDirectory As Boolean = False
        ''Frame letzte Modifikation
        Private dtLastmodified As Date = Now
        ''Pfad zum Copy auf Webserver Beginnend ohne "/" endend mit "/"
        Private strStartURL As String = ""
        ''Inhaltlicher Ordner in der Ordnerstrucktur
        Private strRemoteFolder As String = ""
        Private bDownloaded As Boolean = False
#End Region

#Region "[Properties]"
        Public Property IsDownloaded() As Boolean
            Get
                Return bDownloaded
            End Get
            Set(ByVal value As Boolean)
                bDownloaded = value
            End Set
        End Property
        ''' <summary>
        ''' Sets the remote start path
        ''' </summary>
        Public WriteOnly Property RemoteStartPath() As String
            Set(ByVal value As String)

                ''take care, that the remote path is ending with a "/"
                If value.Substring(value.Length - 1, 1) <> "/" Then
                    value &= "/"
                End If

                ''Take endings and trim...
                Me.strStartURL = value
            End Set
        End Property
        ''' <summary>
        ''' Sets the remote folder
        ''' </summary>
        ''' <value>folder name</value>
        Public WriteOnly Property RemoteFolder() As String
            Set(ByVal value As String)

                ''if there was a string assigned
                If value.Length > 0 Then

                    ''take care, that the remote path is ending with a "/"
                    If value.Substring(value.Length - 1, 1) <> "/" Then
                        value &= "/"
                    End If

                    ''Take endings and trim...
                    Me.strRemoteFolder = value

                Else

                    ''if there was no string assigned
                    Me.strRemoteFolder = ""

                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets the full file address
        ''' </summary>
        Public ReadOnly Property DownloadPath() As String
            Get
                ''concatenate address, folder and filename
                Return Me.strStartURL & Me.strRemoteFolder & Me.strFilename
            End Get
        End Property
        ''' <summary>
        ''' Check if entry is a directory
        ''' </summary>
        Public Property IsDirectory() As Boolean
            Get
                Return bDirectory
            End Get
            Set(ByVal value As Boolean)
                bDirectory = value
            End Set
        End Property
        ''' <summary>
        ''' Gets/Sets the file name
        ''' </summary>
        Public Property Filename() As String
            Get
                Return Me.strFilename
            End Get
            Set(ByVal value As String)
                Me.strFilename = value
            End Set
        End Property
        ''' <summary>
        ''' Gets/Sets Last modification
        ''' </summary>
        Public Property Lastmodified() As Date
            Get
                Return Me.dtLastmodified
            End Get
            Set(ByVal value As Date)
                Me.dtLastmodified = value
            End Set
        End Property

#End Region
    End Class
End Class
End Namespace
