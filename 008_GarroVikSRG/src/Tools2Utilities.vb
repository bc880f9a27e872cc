Imports System.Net
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

' GarroVik.Tools2.Utilities classes that 008 calls and 015 (GarroVik.Tools2) does not hold.
Namespace Global.GarroVik.Tools2.Utilities

    Friend NotInheritable Class clsCryptor

        ''' <summary>
        ''' MD5 hash of the UTF-8 text as lower-case hex.
        ''' </summary>
        Friend Shared Function getMD5Hash(ByVal strText As String) As String
            Using oMD5 As MD5 = MD5.Create()
                Return String.Concat(oMD5.ComputeHash(Encoding.UTF8.GetBytes(strText)).Select(Function(b) b.ToString("x2")))
            End Using
        End Function

        ''' <summary>
        ''' The product's hidden settings (service address, action, field names) are encrypted with a
        ''' cipher that is not part of this repository. No decoder is written for it: every call
        ''' throws, and the callers report that the value could not be read.
        ''' </summary>
        Friend Shared Function Decrypt(ByVal strCipherText As String, ByVal strKey As String) As String
            Throw New NotSupportedException("The cipher of the encrypted settings is not available.")
        End Function
    End Class

    Friend NotInheritable Class SOAPRequestHelper

        ''' <summary>
        ''' Posts a SOAP request to strURL and returns the text of each of lstResultNodes found in the
        ''' reply. The envelope is strSoapMessage, or, when that is empty, one that calls the method
        ''' named by the last part of strAction with dictParameters as its elements. bSoap12 selects
        ''' SOAP 1.2 instead of 1.1.
        ''' </summary>
        Friend Shared Async Function SendSOAPRequest(ByVal strURL As String, ByVal strAction As String, ByVal dictParameters As Dictionary(Of String, String),
                                                     ByVal lstResultNodes As List(Of String), ByVal strSoapMessage As String, ByVal bSoap12 As Boolean) As Task(Of Dictionary(Of String, String))
            Dim strEnvelopeNS As String = If(bSoap12, "http://www.w3.org/2003/05/soap-envelope", "http://schemas.xmlsoap.org/soap/envelope/")
            If String.IsNullOrEmpty(strSoapMessage) Then
                Dim iSplit As Integer = strAction.TrimEnd("/"c).LastIndexOf("/"c)
                Dim strMethod As String = strAction.TrimEnd("/"c).Substring(iSplit + 1)
                Dim strMethodNS As String = If(iSplit > 0, strAction.Substring(0, iSplit + 1), "")
                Dim sbBody As New StringBuilder
                For Each kvp As KeyValuePair(Of String, String) In dictParameters
                    sbBody.Append("<" & kvp.Key & ">" & Global.System.Security.SecurityElement.Escape(kvp.Value) & "</" & kvp.Key & ">")
                Next
                strSoapMessage = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & strEnvelopeNS & """><soap:Body>" &
                                 "<" & strMethod & " xmlns=""" & strMethodNS & """>" & sbBody.ToString & "</" & strMethod & "></soap:Body></soap:Envelope>"
            End If

            Dim strReply As String
            Using oClient As New WebClient()
                oClient.Encoding = Encoding.UTF8
                If bSoap12 Then
                    oClient.Headers(HttpRequestHeader.ContentType) = "application/soap+xml; charset=utf-8; action=""" & strAction & """"
                Else
                    oClient.Headers(HttpRequestHeader.ContentType) = "text/xml; charset=utf-8"
                    oClient.Headers.Add("SOAPAction", """" & strAction & """")
                End If
                strReply = Await oClient.UploadStringTaskAsync(strURL, strSoapMessage)
            End Using

            Dim oReply As New XmlDocument
            oReply.LoadXml(strReply)
            Dim dictResult As New Dictionary(Of String, String)
            For Each strNode As String In lstResultNodes
                Dim oNode As XmlNode = oReply.SelectSingleNode("//*[local-name()='" & strNode & "']")
                If oNode IsNot Nothing Then dictResult(strNode) = oNode.InnerText
            Next
            Return dictResult
        End Function
    End Class
End Namespace
