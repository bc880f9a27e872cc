Imports System.Net
Imports System.Xml

Namespace Utilities
Public Class clsSOAPWebService
    Private strWebServiceUrl As String
    Private strWebServiceMethodToCall As String
    Private oMethodParameters As clsSOAPWebServiceMethodParameters

    Public Sub New(ByVal strUrl As String, ByVal strMethod As String)
        strWebServiceUrl = strUrl
        strWebServiceMethodToCall = strMethod
        oMethodParameters = New clsSOAPWebServiceMethodParameters
    End Sub

    Public ReadOnly Property Url() As String
        Get
            Return strWebServiceUrl
        End Get
    End Property
    Public ReadOnly Property Method() As String
        Get
            Return strWebServiceMethodToCall
        End Get
    End Property

    Private ReadOnly Property PostURL() As String
        Get
            ' For example, Url "svc" and Method "GetX" post to "svc/GetX". A Url ending in "/"
            ' gives a double slash.
            Return strWebServiceUrl + "/" + strWebServiceMethodToCall
        End Get
    End Property

    Public ReadOnly Property MethodParameters() As clsSOAPWebServiceMethodParameters
        Get
            Return oMethodParameters
        End Get
    End Property

    Private Function createRequest() As WebClient
        Dim ws As New WebClient
        'Set the header type and adds other header info
        ws.Headers.Add("Content-Type", "application/x-www-form-urlencoded")
        Return ws
    End Function

    Private Function createMessage() As String
        Return MethodParameters.ToString
    End Function

    Public Function callWebService() As XmlDocument
        Dim ws As WebClient, strResponse As String

        'create your request and message
        ws = createRequest()
        Try
            Dim strData As String = createMessage()

            'get your response into a string
            strResponse = ws.UploadString(PostURL, "POST", strData)
        Finally
            ws.Dispose()
        End Try

        Return getResponseAsXML(strResponse)
    End Function

    Public Function callWebServiceResultString() As String
        Dim xmlDoc As XmlDocument = callWebService()
        ' InnerText joins the text of every node, so a structured reply loses its element
        ' boundaries.
        Return xmlDoc.InnerText
    End Function

    ''' <summary>
    ''' The reply is not parsed, so a non-XML reply does not throw here.
    ''' </summary>
    Public Function callWebServiceReturnString() As String
        'create your request and message
        Dim ws As WebClient
        ws = createRequest()
        Try
            Dim strData As String = createMessage()
            'get your response into a string
            Return ws.UploadString(PostURL, "POST", strData)
        Finally
            ws.Dispose()
        End Try
    End Function

    Private Function getResponseAsXML(ByVal Response As String) As XmlDocument
        Dim xmlDoc As New XmlDocument
        ' Clearing the resolver keeps DTDs and external entities named in the reply from being
        ' fetched while it is parsed.
        xmlDoc.XmlResolver = Nothing

        ' A reply that is not well-formed XML throws XmlException here, after the call itself
        ' succeeded.
        xmlDoc.LoadXml(Response)

        Return xmlDoc
    End Function

    Public Class clsSOAPWebServiceMethodParameters
        Private htParameters As Hashtable

        Public Sub New()
            htParameters = New Hashtable
        End Sub

        ''' <summary>
        ''' Add's a parameter and it's value to the list of parameters that the web method accepts.  Note that if the parameter passed accepts Strings then use the .ToString method on it, for exceptions see the below example.  
        ''' </summary>
        ''' <param name="strName">The name of the parameter that the Web Method accepts</param>
        ''' <param name="oValue">The value of the parameter that is to be passed to the Web Method</param>
        ''' <remarks><example>
        ''' If the parameter MyName accepts a Date value, A String, a Datetime value or any other 
        ''' DataType you can convert to a string from the ToString method then 
        ''' MethodParameters.addParameter("MyName",oValue.ToString) 
        ''' the Exception to this is where 
        ''' the variable is an invoice (or anything besides a standard data type) eg 
        ''' MethodParameters.addParameter("Invoice",oInvoice)
        ''' </example>
        ''' </remarks>
        Public Sub addParameter(ByVal strName As String, ByVal oValue As Object)
            ' Adding a name that is already present throws ArgumentException. Use
            ' changeParameterValue to replace a value.
            htParameters.Add(strName, oValue)
        End Sub

        ''' <summary>
        ''' Retrieves the value of the passed property
        ''' </summary>
        ''' <param name="strName">the name of the property or parameter</param>
        ''' <returns>MethodParameters.getParameter()</returns>
        ''' <remarks>MethodParameters.getParameter().ToString</remarks>
        Public Function getParameter(ByVal strName As String) As Object
            ' A name that is not present gives Nothing, and ToString on it then throws.
            Return htParameters(strName).ToString
        End Function

        ''' <summary>
        ''' Changes the value of a parameter or property 
        ''' </summary>
        ''' <param name="strName">the name of the parameter or property to change</param>
        ''' <param name="oValue">the value that it isto change it to</param>
        ''' <remarks>MethodParameters.changeParameterValue("Order",oOrder</remarks>
        Public Sub changeParameterValue(ByVal strName As String, ByVal oValue As Object)
            ' Assigning to a name that is not present adds it rather than failing.
            htParameters(strName) = oValue
        End Sub

        Public Function getParameterNames() As String()
            Dim strReturn(htParameters.Count - 1) As String
            htParameters.Keys.CopyTo(strReturn, 0)
            Return strReturn
        End Function

        Public Function getParameterValues() As Object()
            Dim oReturn(htParameters.Count - 1) As Object
            ' Keys and Values of an unchanged Hashtable come out in the same order, so index i
            ' here matches index i of getParameterNames.
            htParameters.Values.CopyTo(oReturn, 0)
            Return oReturn
        End Function

        Public Overrides Function ToString() As String
            Dim strReturn As String = ""
            Dim strKey As String

            ' Hashtable order is not defined, so the order of pairs in the body can differ from
            ' the order they were added.
            For Each strKey In htParameters.Keys
                ' Only the value is URL-encoded, e.g. "a b" is sent as "a+b". Every value is sent
                ' through its ToString.
                strReturn = strReturn & _
                 strKey & "=" & _
                System.Web.HttpUtility.UrlEncode(htParameters(strKey).ToString) & "&"
            Next

            ' Every pair ends with "&", so the last one is dropped, e.g. "a=1&b=2&" becomes
            ' "a=1&b=2". With no parameters the body stays empty.
            If strReturn.Length > 0 Then
                strReturn = strReturn.Substring(0, strReturn.Length - 1)
            End If

            Return strReturn
        End Function

    End Class
End Class
End Namespace
