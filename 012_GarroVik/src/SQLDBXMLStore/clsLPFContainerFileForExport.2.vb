' Collects everything needed for one parameter export and writes it as an XML string. The
' parameter data, local parameters, the EpromImage bytes and descriptive attributes are set
' through plain properties before toXml is called. toXml builds the text by concatenation in a
' fixed order, ldparam around psc around the data nodes and the image, using clsXmlHelper for
' tags, boxed nodes and CDATA. Only FirmwarePlatform 2 adds the interlock attributes, including
' the highest revision among the extended blocks, and the blocks themselves.
Imports System.Text
Imports Garrovik.ObjectData

Namespace SQLDBXMLStore
Public Class clsLPFContainerFileForExport

    Dim strParameterData As String
    Dim strLocalParameter As String
    Dim bEpromImage() As Byte

    ''' <summary>
    ''' Starts as an empty list, not Nothing, so platform 2 emits the extendedparameterblock element
    ''' even when no blocks were added; setting the property to Nothing suppresses it.
    ''' </summary>
    Dim lstFWInterlockExtendedParameterBlockList As New List(Of clsExtendedParameterBlock)
    Dim bSinglePs As Boolean
    Dim strShortFWRevision As String = String.Empty
    Dim strConfigRevision As String = String.Empty
    Dim intBranding As Integer
    Dim intBuildNr As Integer
    Dim intControlBox As Integer
    ''' <summary>
    ''' Defaults to 1; only 2 turns on the interlock attributes and extended blocks.
    ''' </summary>
    Dim iFirmwarePlatform As Integer = 1
    Dim iParameterStructure As Integer = 1
    Dim intControlBoxID As Integer
    Dim strFWInterlockActiveConfigVersion As String = String.Empty
    Dim strFWInterlockBaseConfigVersion As String = String.Empty
    Dim strFWInterlockEndpointConfigVersion As String = String.Empty
    ''' <summary>
    ''' Starts empty, so HasCustomControlboxName is False and CustomStationID is written empty until
    ''' a name is set.
    ''' </summary>
    Dim strCustomControlboxName As String = ""


    Public Property FirmwarePlatform() As Integer
        Get
            Return iFirmwarePlatform
        End Get

        Set(ByVal value As Integer)
            iFirmwarePlatform = value
        End Set
    End Property


    Public Property ParameterStructure() As Integer
        Get
            Return iParameterStructure
        End Get

        Set(ByVal value As Integer)
            iParameterStructure = value
        End Set
    End Property

    Public Property ControlBoxID() As Integer
        Get
            Return intControlBoxID
        End Get

        Set(ByVal value As Integer)
            intControlBoxID = value
        End Set
    End Property


    Public Property FWInterlockActiveConfigVersion() As String
        Get
            Return strFWInterlockActiveConfigVersion
        End Get

        Set(ByVal value As String)
            strFWInterlockActiveConfigVersion = value
        End Set
    End Property

    Public Property FWInterlockBaseConfigVersion() As String
        Get
            Return strFWInterlockBaseConfigVersion
        End Get

        Set(ByVal value As String)
            strFWInterlockBaseConfigVersion = value
        End Set
    End Property

    Public Property FWInterlockEndpointConfigVersion() As String
        Get
            Return strFWInterlockEndpointConfigVersion
        End Get

        Set(ByVal value As String)
            strFWInterlockEndpointConfigVersion = value
        End Set
    End Property

    Public Property SingleSet() As Boolean
        Get
            Return bSinglePs
        End Get

        Set(ByVal value As Boolean)
            bSinglePs = value
        End Set
    End Property

    Public Property ControlBoxDeviceType() As Integer
        Get
            Return intControlBox
        End Get

        Set(ByVal value As Integer)
            intControlBox = value
        End Set
    End Property

    Public Property BuildNumber() As Integer
        Get
            Return intBuildNr
        End Get

        Set(ByVal value As Integer)
            intBuildNr = value
        End Set
    End Property

    Public Property Short_FW_Revision() As String
        Get
            Return strShortFWRevision
        End Get

        Set(ByVal value As String)
            strShortFWRevision = value
        End Set
    End Property

    Public Property ConfigRevision() As String
        Get
            Return strConfigRevision
        End Get

        Set(ByVal value As String)
            strConfigRevision = value
        End Set
    End Property


    Public Property Branding() As Integer
        Get
            Return intBranding
        End Get

        Set(ByVal value As Integer)
            intBranding = value
        End Set
    End Property


    ''' <summary>
    ''' A name of only spaces counts as no name, because it is trimmed before the comparison.
    ''' </summary>
    Public ReadOnly Property HasCustomControlboxName() As Boolean
        Get
            Return strCustomControlboxName.Trim <> ""
        End Get
    End Property

    Public Property CustomControlboxName() As String
        Get
            Return strCustomControlboxName
        End Get

        Set(ByVal value As String)
            strCustomControlboxName = value
        End Set
    End Property


    Public Property ParameterData() As String
        Get
            Return strParameterData
        End Get

        Set(ByVal value As String)
            strParameterData = value
        End Set
    End Property

    Public Property LocalParameter() As String
        Get
            Return strLocalParameter
        End Get

        Set(ByVal value As String)
            strLocalParameter = value
        End Set
    End Property

    Public Property EpromImage() As Byte()
        Get
            Return bEpromImage
        End Get

        Set(ByVal value As Byte())
            bEpromImage = value
        End Set
    End Property

    Public Property FWInterlockExtendedParameterBlockList() As List(Of clsExtendedParameterBlock)
        Get
            Return lstFWInterlockExtendedParameterBlockList
        End Get

        Set(ByVal value As List(Of clsExtendedParameterBlock))
            lstFWInterlockExtendedParameterBlockList = value
        End Set
    End Property


    ''' <summary>
    ''' Appends in a fixed order: the psc start tag, parameterData, localParameter, the optional
    ''' extendedparameterblock, parameterImage, then the psc and ldparam closing tags.
    ''' </summary>
    Public Function toXml() As String
        Dim myStringBuilder As StringBuilder = New StringBuilder()

        myStringBuilder.Append(clsXmlHelper.getOpenXmlTag("ldparam"))
        myStringBuilder.Append(getPscStartTag())
        myStringBuilder.Append(clsXmlHelper.getBoxedXmlNode(ParameterData, "parameterData", False, ""))
        myStringBuilder.Append(clsXmlHelper.getBoxedXmlNode(LocalParameter, "localParameter", False, ""))

        ' The blocks' own toXML strings are joined and boxed as one extendedparameterblock node;
        ' an empty list passes an empty string as its content.
        If FirmwarePlatform = 2 AndAlso Not FWInterlockExtendedParameterBlockList Is Nothing Then
            Dim stbExtendedParamterBlocks As StringBuilder = New StringBuilder
            For Each oExtendedParameterBlock As clsExtendedParameterBlock In FWInterlockExtendedParameterBlockList
                stbExtendedParamterBlocks.Append(oExtendedParameterBlock.toXML)
            Next
            myStringBuilder.Append(clsXmlHelper.getBoxedXmlNode(stbExtendedParamterBlocks.ToString, "extendedparameterblock", False, ""))
        End If

        ' Convert.ToBase64String throws ArgumentNullException on Nothing, so EpromImage must be
        ' set before toXml; getCDataEncoded then wraps the Base64 text inside parameterImage.
        Dim myBytesEprom As String = Convert.ToBase64String(Me.EpromImage)
        Dim myImageAttributes As String = getImageAttributeString()
        ' The attribute string already starts with a space, so the tag has two spaces before
        ' ControlboxType, which XML allows.
        Dim myXMLTag As String = "parameterImage" & " " & myImageAttributes
        mystringBuilder.Append("<" & myXMLTag & ">")
        mystringBuilder.Append(clsXmlHelper.getCDataEncoded(myBytesEprom))
        mystringBuilder.Append("</parameterImage>")
        myStringBuilder.Append(clsXmlHelper.getClosingTag("psc"))
        myStringBuilder.Append(clsXmlHelper.getClosingTag("ldparam"))
        toXml = myStringBuilder.ToString
    End Function


    ''' <summary>
    ''' With SingleSet, the start tag is written as a literal with singleset="true" ahead of the
    ''' interlock attributes. Otherwise getOpenXmlTag gets the name with the attributes appended,
    ''' which works because each attribute starts with a space.
    ''' </summary>
    Private Function getPscStartTag() As String
        Dim strReturn As String = String.Empty
        If Me.SingleSet = True Then
            strReturn = "<psc singleset=""true""" & getFWInterlockAttr() & " > """
        Else
            strReturn = clsXmlHelper.getOpenXmlTag("psc" & getFWInterlockAttr())
        End If
        getPscStartTag = strReturn
    End Function

    Private Function getFWInterlockAttr() As String
        Dim strReturn As String = ""
        ' Example: platform 2, structure 1, control box ID 7 and active version 2.1 give
        ' platform="2" structure="1" controlboxid="7" active="2.1", then base, endpoint and
        ' extendpoint. Any other platform gives an empty string.
        If FirmwarePlatform = 2 Then
            strReturn &= " platform=""" & Me.FirmwarePlatform.ToString & """"
            strReturn &= " structure=""" & Me.ParameterStructure.ToString & """"
            strReturn &= " controlboxid=""" & Me.ControlBoxID.ToString & """"
            strReturn &= " active=""" & Me.FWInterlockActiveConfigVersion.ToString & """"
            strReturn &= " base=""" & Me.FWInterlockBaseConfigVersion.ToString & """"
            strReturn &= " endpoint=""" & Me.FWInterlockEndpointConfigVersion.ToString & """"
            strReturn &= " extendpoint=""" & getExtendedParameterBlockEndpointConfigVersion() & """"
        End If
        Return strReturn
    End Function

    ''' <summary>
    ''' Takes the highest ConfigRevisionVersion among the blocks, starting from 0.0.0, and because
    ''' of &gt;= a tie keeps the later block. For example, blocks at 1.2.0 and 1.10.3 give "1.10.3",
    ''' and no list or an empty list gives "0.0.0". ToString(3) throws ArgumentException if the
    ''' winning version lacks a build component.
    ''' </summary>
    Private Function getExtendedParameterBlockEndpointConfigVersion() As String
        Dim currentMaxRevision As New Version(0, 0, 0)

        If Not Me.FWInterlockExtendedParameterBlockList Is Nothing Then
            For Each oExtendedParameterBlock As clsExtendedParameterBlock In Me.FWInterlockExtendedParameterBlockList
                If oExtendedParameterBlock.ConfigRevisionVersion.CompareTo(currentMaxRevision) >= 0 Then
                    currentMaxRevision = oExtendedParameterBlock.ConfigRevisionVersion
                End If
            Next
        End If
        Return currentMaxRevision.ToString(3)
    End Function

    ''' <summary>
    ''' Builds the parameterImage attributes with a leading space, inserting values as they stand
    ''' without XML escaping. With device type 3 and build 12 the string starts ControlboxType="3"
    ''' and ends BuildNr="12".
    ''' </summary>
    Private Function getImageAttributeString() As String
        Dim mystringReturn As String = String.Empty

        mystringReturn = " ControlboxType=""" & Me.ControlBoxDeviceType.ToString & """ Revision=""" & Me.Short_FW_Revision.ToString & """ ConfigRevision=""" & Me.ConfigRevision.ToString & """ Branding=""" & Me.Branding.ToString & """ CustomStationID=""" & Me.CustomControlboxName.ToString & """ BuildNr=""" & Me.BuildNumber.ToString & """"

        Return mystringReturn
    End Function
End Class
End Namespace
