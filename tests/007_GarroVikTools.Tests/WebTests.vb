Imports System.Net
Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The web updater and the SOAP call against a local HTTP listener standing in for the web server.
''' </summary>
Public Class WebTests

    ''' <summary>Serves one request per call of Serve on 127.0.0.1; the handler gets path and body and returns the reply text.</summary>
    Private Class LocalServer
        Implements IDisposable
        Private ReadOnly oListener As New HttpListener
        Public ReadOnly Url As String

        Public Sub New()
            ' Binding to port 0 lets the system pick a free loopback port. The listener is stopped
            ' so that HttpListener can take the same port, and the prefix ends in /, as
            ' HttpListener requires.
            Dim oPortFinder As New TcpListener(IPAddress.Loopback, 0)
            oPortFinder.Start()
            Url = "http://127.0.0.1:" & CType(oPortFinder.LocalEndpoint, IPEndPoint).Port & "/"
            oPortFinder.Stop()
            oListener.Prefixes.Add(Url)
            oListener.Start()
        End Sub

        ''' <summary>
        ''' Each call answers exactly one request on a worker task. GetContext blocks until the
        ''' request arrives, the handler gets the URL path and the body, and its text goes back
        ''' UTF-8 encoded; closing the response sends it.
        ''' </summary>
        Public Function Serve(handler As Func(Of String, String, String)) As Threading.Tasks.Task
            Return Threading.Tasks.Task.Run(
                Sub()
                    Dim oContext = oListener.GetContext()
                    Dim strBody = New IO.StreamReader(oContext.Request.InputStream).ReadToEnd()
                    Dim btReply = Encoding.UTF8.GetBytes(handler(oContext.Request.Url.AbsolutePath, strBody))
                    oContext.Response.OutputStream.Write(btReply, 0, btReply.Length)
                    oContext.Response.Close()
                End Sub)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            oListener.Close()
        End Sub
    End Class

    <Fact>
    Public Sub WebUpdaterReadsTheManifestFromTheServer()
        Using oServer As New LocalServer
            ' Only the manifest path gets the XML and any other path gets an empty reply, so the
            ' updater must ask for manifest.xml under the folder URL.
            Dim oServed = oServer.Serve(Function(p, b) If(p = "/update/manifest.xml",
                "<manifest><versioninfo><main>false</main><scope>application</scope><versionnumber>2.1.0</versionnumber><configbuild>7</configbuild></versioninfo>" &
                "<file><entry><filename>tool.exe</filename><type>file</type></entry><entry><filename>readme.txt</filename><type>file</type></entry></file></manifest>", ""))
            Dim oUpdater As New clsWebUpdater
            Assert.True(oUpdater.doDownloadManifest(oServer.Url & "update"))
            ' The wait confirms that the single request reached the server within five seconds.
            Assert.True(oServed.Wait(5000))
            Assert.Equal("2.1.0", oUpdater.getVersionFromManifest())
            Assert.Equal("7", oUpdater.getConfigBuildFromManifest())
            Dim oEntries = oUpdater.getManifestDescriptor().ManifestFileEntries
            Assert.Equal(2, oEntries.Count)
            ' Each entry's download path is the folder URL, then /, then the entry's file name.
            Assert.Equal(oServer.Url & "update/tool.exe", CType(oEntries(0), clsWebUpdater.clsManifestEntry).DownloadPath)
        End Using
    End Sub

    <Fact>
    Public Sub SoapCallPostsTheParametersToTheMethodUrl()
        Using oServer As New LocalServer
            ' The server echoes the path and the body inside a string element, and the call
            ' returns that element's text. This shows a POST to the method URL with a form-encoded
            ' body, in which the space in AB 12 becomes +.
            Dim oServed = oServer.Serve(Function(p, b) "<string>" & p & "?" & b & "</string>")
            Dim oService As New clsSOAPWebService(oServer.Url & "service.asmx", "GetKey")
            oService.MethodParameters.addParameter("request", "AB 12")
            Assert.Equal("/service.asmx/GetKey?request=AB+12", oService.callWebServiceResultString())
            Assert.True(oServed.Wait(5000))
        End Using
    End Sub

End Class
