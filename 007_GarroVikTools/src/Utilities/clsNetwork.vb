Imports System.Runtime.InteropServices
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.NetworkInformation

Namespace Utilities
    ''' <summary>
    ''' Shared reachability helpers. Every check returns False on failure instead of throwing,
    ''' except checkInternetConnection, which rethrows.
    ''' </summary>
    Public Class clsNetwork

#Region "Properties"

#End Region


#Region "Internet connection"

        ''' <summary>
        ''' Diese Aufzählung entält die standardisierten Rückgabewerte des Windows InternetGetConnectedState API-Methodenaufrufs
        ''' </summary>
        ''' <remarks>Diese Methode sollte nicht aufgerufen werden, solange die InteropServices nicht geprüft wurden. Etliche Anbieterdienste stellen nämlich ihre eigenen DLLs bereit, die die Windows API Aufrufe verdecken. Diese Methode sollte eher nur im YouCan-Hinweis und in einer etwaigen Hilfe Beachtung finden. Siehe hierzu auch weiterführende Links etwa <a href="http://www.pinvoke.net/default.aspx/wininet.internetgetconnectedstateex" target="_blank">Pinvoke</a></remarks>
        <Flags()>
        Enum enInternetConnectionState
            ''' <summary>
            ''' Internet-Verbindung mittels Modem
            ''' </summary>
            INTERNET_CONNECTION_MODEM = &H1
            ''' <summary>
            ''' Internet-Verbindung mittels LAN
            ''' </summary>
            INTERNET_CONNECTION_LAN = &H2
            ''' <summary>
            ''' Proxy-Internet-Verbindung
            ''' </summary>
            INTERNET_CONNECTION_PROXY = &H4
            ''' <summary>
            ''' Präsens der RAS-Software (Remote Access Service) als indirektes Indiz für etwaige Option der Standleitungen >> bei Internet-Option wichtig zu verstehen, dass die gleiche RAS-Installtion auch Voraussetzung für LAN ist, dennoch Lan primär abgeprüft wird
            ''' </summary>
            INTERNET_RAS_INSTALLED = &H10
            ''' <summary>
            ''' keine aktive Internet-Verbindung bestehend, unter Umständen aber wenn das lokale System durchaus mit dem Internet via Standleitung über ein Netzwerk verbunden ist, durhus mit einem registrierten Socketserver im Netzwerk verbunden, was der Test allerdings nicht weiter auswertet 
            ''' </summary>
            INTERNET_CONNECTION_OFFLINE = &H20
            ''' <summary>
            ''' Konfiguration entspricht der Internet <see cref="GarroVik.Tools.Utilities.clsNetwork.enInternetConnectionState.INTERNET_CONNECTION_OFFLINE">OFFLINE-Option</see>
            ''' </summary>
            INTERNET_CONNECTION_CONFIGURED = &H40
        End Enum
#End Region

#Region "Function sendPing"

        ''' <summary>
        ''' Test, ob zum spezifizierten Internet-Ressource ein aktiver Netzwerk-Pfad besteht
        ''' </summary>
        ''' <param name="intTimeout">Optional optionales Timeout in Millisekunden</param>
        ''' <returns>True, wenn ein aktiver, verfügbarer Pfad zur spezifizierten Netzwerk-Ressource besteht, ansonsten False</returns>
        Public Shared Function sendPing(Optional intTimeout As Integer = 1500) As Boolean
            Return clsNetwork.sendPing("https://www.vendor-site.example", intTimeout)
        End Function

        ''' <summary>
        ''' Test, ob zum spezifizierten Internet-Ressource ein aktiver Netzwerk-Pfad besteht
        ''' </summary>
        ''' <param name="strRemoteAddress">Internet-Adresse der Resource der anzupingenden Webseite</param>
        ''' <param name="intTimeout">Optional optionales Timeout in Millisekunden</param>
        ''' <returns>True, wenn ein aktiver, verfügbarer Pfad zur spezifizierten Netzwerk-Ressource besteht, ansonsten False</returns>
        ''' <remarks>Bei Verwendung von Ressourcen ohne Unterseiten muss auch ein / nach dem Aufruf übergeben werden</remarks>
        Public Shared Function sendPing(strRemoteAddress As String, Optional intTimeout As Integer = 1500) As Boolean

            Dim bReturn As Boolean = True
            Try
#Disable Warning BC42016 ' Conversion from 'String' to 'Uri' 
                Dim oUrl As New Uri(strRemoteAddress)
#Enable Warning BC42016 ' Conversion from 'String' to 'Uri' 

                Using oPing As New NetworkInformation.Ping()
                    ' Only IPStatus.Success counts. Timeouts, unreachable hosts and ping exceptions
                    ' all end as False.
                    Return oPing.Send(oUrl.Host, intTimeout).Status = IPStatus.Success
                End Using

            Catch oEx As Exception
                bReturn = False
            End Try

            Return bReturn

        End Function

#End Region

#Region "Function sendPingAlternate"

        ''' <summary>
        ''' sendPingAlternate überprüft, ob eine Verbindung zum Server besteht. Bevorzugt über eine http-Request
        ''' </summary>
        ''' <param name="iCount">Gibt an, wie oft eine Verbindung versucht werden soll, bevor ein Fehler ausgegeben wird</param>
        ''' <returns>True, wenn eine Verbindung besteht, ansonsten False</returns>
        Public Shared Function sendPingAlternate(iCount As Integer) As Boolean
            Dim strRemoteAddress As String = "https://www.vendor-site.example"
            Return sendPingAlternate(iCount, strRemoteAddress)
        End Function

        ''' <summary>
        ''' sendPingAlternate überprüft, ob eine Verbindung zum Server besteht. Bevorzugt über eine http-Request
        ''' </summary>
        ''' <param name="iCount">Gibt an, wie oft eine Verbindung versucht werden soll, bevor ein Fehler ausgegeben wird</param>
        ''' <param name="strRemoteAddress">Internet-Adresse der Resource der anzupingenden Webseite</param>
        ''' <returns>True, wenn eine Verbindung besteht, ansonsten False</returns>
        Public Shared Function sendPingAlternate(iCount As Integer, strRemoteAddress As String) As Boolean
            Dim bResult As Boolean = False
            ' Zero or negative counts still make one attempt. Example: iCount = 3 with all
            ' failures gives three attempts and three 150 ms pauses, since the pause also follows
            ' the last try.
            If iCount <= 0 Then iCount = 1

            For i As Integer = 0 To iCount - 1
                bResult = clsNetwork.sendPingAlternate(strRemoteAddress)
                If bResult Then
                    Exit For
                End If
                System.Threading.Thread.Sleep(150)
            Next i
            Return bResult
        End Function

        ''' <summary>
        ''' sendPingAlternate überprüft, ob eine Verbindung zum Server besteht. Bevorzugt über eine http-Request
        ''' </summary>
        ''' <returns>True, wenn eine Verbindung besteht, ansonsten False</returns>
        Public Shared Function sendPingAlternate() As Boolean
            Return clsNetwork.sendPingAlternate("https://www.vendor-site.example")
        End Function

        ''' <summary>
        ''' sendPingAlternate überprüft, ob eine Verbindung zum Server besteht. Bevorzugt über eine http-Request
        ''' </summary>
        ''' <param name="strRemoteAddress">Internet-Adresse der Resource der anzupingenden Webseite</param>
        ''' <returns>True, wenn eine Verbindung besteht, ansonsten False</returns>
        Public Shared Function sendPingAlternate(strRemoteAddress As String) As Boolean

            Dim bReturn As Boolean = True

            ' This sets the protocols for the whole process, so every later HTTPS connection in
            ' the application is limited to TLS 1.2 and 1.3, not just this check.
            System.Net.ServicePointManager.SecurityProtocol = (System.Net.SecurityProtocolType.Tls13 Or System.Net.SecurityProtocolType.Tls12)

            Try
                ' DirectCast fails for non-HTTP schemes such as ftp or file. The exception is
                ' caught and the check falls through to the general WebRequest path below.
                Dim oReqHttp As HttpWebRequest = DirectCast(WebRequest.Create(strRemoteAddress), HttpWebRequest)

                oReqHttp.Timeout = 3000                  ' TimeOut used for sending a http HEAD
                ' With redirects off, a 3xx reply still comes back as a response, so any status
                ' below 400 counts as reachable. A 4xx or 5xx status throws and triggers the
                ' fallback.
                oReqHttp.AllowAutoRedirect = False        ' Don't follow redirections (30x) so we don't eat too much bandwith
                oReqHttp.Method = "HEAD"                  ' Use the HEAD method, so no body (content) gets submitted 

                ' make the actual request 
                Using oResponse As HttpWebResponse = DirectCast(oReqHttp.GetResponse(), HttpWebResponse)
                    bReturn = True
                End Using

            Catch exWeb As WebException
                If exWeb.Response IsNot Nothing Then exWeb.Response.Close()
                bReturn = False
            Catch ex As Exception
                bReturn = False
            End Try
            ' The fallback sends a plain request with default redirect handling and a 10 s
            ' timeout. One address can therefore cost up to about 3 s plus 10 s.
            If Not bReturn Then
                Dim oUri As Uri = Nothing
                Dim oRequest As System.Net.WebRequest
                Try
                    oUri = New Uri(strRemoteAddress)
                    Try
                        ' Creation is retried once, and only after an IOException. Any other
                        ' exception goes to the outer Catch and yields False.
                        oRequest = System.Net.WebRequest.Create(oUri)
                    Catch exIO As System.IO.IOException
                        oRequest = System.Net.WebRequest.Create(oUri)
                    End Try
                    oRequest.Timeout = 10000
                    ' The response is closed without reading its body. Only the absence of an
                    ' exception marks the address as reachable.
                    oRequest.GetResponse.Close()
                    bReturn = True
                    Return bReturn
                Catch ex As Exception
                    bReturn = False
                    Return bReturn
                Finally
                    oRequest = Nothing
                    oUri = Nothing
                End Try
            End If
            Return bReturn
        End Function

        ''' <summary>
        ''' Alternate 2 für sendPingAlternate
        ''' </summary>
        Public Shared Function sendPingAlternate2(Optional strRemoteAddress As String = "http://www.vendor-site-at.example") As Boolean

            Dim strPageContent As String
            Dim bResult As Boolean = False
            Dim myWebClient As New WebClient()

            Try
                strPageContent = myWebClient.DownloadString(strRemoteAddress)
                ' A reply with an empty body is treated as unreachable, even if the request itself
                ' succeeded.
                If strPageContent = "" Then
                    bResult = False
                Else
                    bResult = True
                End If
                Return bResult

            Catch ex As Exception
                bResult = False
                Return bResult
            Finally
                myWebClient.Dispose()
                myWebClient = Nothing
            End Try

        End Function

#End Region

#Region "Function checkInternetConnection"

        ''' <summary>
        ''' checkInternetConnection überprüft, ob eine Internet-Verbindung besteht
        ''' </summary>
        ''' <returns>True, wenn eine Internet-Verbindung besteht, ansonsten false</returns>
        Public Shared Function checkInternetConnection() As Boolean
            Dim State As enInternetConnectionState = CType(0, enInternetConnectionState)
            Try
                ' True means Windows reports some connection state. The flags written into State
                ' are not evaluated.
                If InternetGetConnectedState(State, 0) Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                ' Unlike the ping helpers, interop errors such as a missing WinINet entry point
                ' reach the caller.
                Throw
            Finally
                State = CType(0, enInternetConnectionState)
            End Try
        End Function

        <DllImport("WININET", CharSet:=CharSet.Auto)>
        Private Shared Function InternetGetConnectedState(ByRef lpdwFlags As enInternetConnectionState, ByVal dwReserved As Integer) As Boolean
        End Function

#End Region

        ''' <summary>
        ''' Only mac(0) to mac(5) are read. An array shorter than 6 bytes throws
        ''' IndexOutOfRangeException before anything is sent.
        ''' </summary>
        Private Shared Sub sendWakeOnLan(mac() As Byte)

            ' WOL packet is sent over UDP 255.255.255.255:40000.

            Dim client As New UdpClient
            ' Connect only fixes the default destination for Send. No datagram is sent here.
            client.Connect(IPAddress.Broadcast, 40000)

            ' WOL packet contains a 6-bytes header and 16 times a 6-bytes sequence containing the MAC address.

            Dim packet(5 + 16 * 6) As Byte

            ' Header of 6 times 0xFF.

            For i As Integer = 0 To 5
                packet(i) = &HFF
            Next i

            ' Body of magic packet contains 16 times the MAC address.

            For i As Integer = 1 To 16
                For j As Integer = 0 To 5
                    ' Repetition i starts at offset i × 6, so the 16th copy fills bytes 96 to 101,
                    ' the last index.
                    packet((i * 6) + j) = mac(j)
                Next j
            Next i

            client.Send(packet, packet.Length)
        End Sub

    End Class
End Namespace
