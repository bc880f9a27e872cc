' Serializes one parameter set for export as an XML string: an ldparam element wraps a psc
' element. The psc element holds the parameter text, the local parameter text, the extended
' parameter blocks when enabled, and EpromImage as Base64 inside CDATA. Callers fill the
' properties first and then call toXml, which reads them through getPscStartTag,
' getFWInterlockAttr and getImageAttributeString. A FirmwarePlatform of 2 adds the interlock
' attributes on psc and the extendedparameterblock node; any other value leaves both out. No state
' is kept beyond the properties, so repeated toXml calls on unchanged values give the same text.
Option Explicit On

Imports System.Text
Imports GarroVik.ObjectData
Imports System.Text.RegularExpressions

Namespace SQLDBXMLStore

    Public Class clsLPFContainerFileForExport

#Region "Attributes"
        Private strParameterData As String
        Private strLocalParameter As String

        Private bEpromImage() As Byte
        ''' <summary>
        ''' Starts as an empty list, but the setter accepts Nothing, which is why toXml and
        ''' getExtendedParameterBlockEndpointConfigVersion both test for Nothing before iterating.
        ''' </summary>
        Private lstFWInterlockExtendedParameterBlockList As List(Of clsExtendedParameterBlock) = New List(Of clsExtendedParameterBlock)

        Private bSinglePs As Boolean
        Private strShortFWRevision As String = String.Empty
        Private strConfigRevision As String = String.Empty

        Private intBranding As Integer
        Private intBuildNr As Integer
        Private intControlBox As Integer
        ''' <summary>
        ''' Defaults to 1; only the value 2 changes the output, adding the interlock attributes on
        ''' psc and the extendedparameterblock node.
        ''' </summary>
        Private iFirmwarePlatform As Integer = 1
        ''' <summary>
        ''' Reaches the XML only through the structure attribute, which is written only when
        ''' FirmwarePlatform is 2.
        ''' </summary>
        Private iParameterStructure As Integer = 1
        Private intControlBoxID As Integer
        ''' <summary>
        ''' Like ControlBoxID, these three version strings appear only in platform 2 output; they
        ''' start empty so getFWInterlockAttr writes active="" and similar when nothing was set.
        ''' </summary>
        Private strFWInterlockActiveConfigVersion As String = String.Empty
        Private strFWInterlockBaseConfigVersion As String = String.Empty
        Private strFWInterlockEndpointConfigVersion As String = String.Empty
        ''' <summary>
        ''' Starts as an empty string so HasCustomControlboxName can call Trim without a null check.
        ''' </summary>
        Private strCustomControlboxName As String = ""

#End Region

#Region "Properties"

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

        ReadOnly Property HasCustomControlboxName() As Boolean
            Get
                ' True only when the name has something other than whitespace, e.g. "  " gives
                ' False.
                Return strCustomControlboxName.Trim() <> ""
            End Get
        End Property
        Public Property CustomControlboxName() As String
            Get
                Return strCustomControlboxName
            End Get
            Set(ByVal value As String)
                strCustomControlboxName = value
                ' Removes every run of Unicode Other-category characters (control, format,
                ' private-use, surrogate, unassigned), so a tab or line break inside the name is
                ' dropped before it goes into the CustomStationID attribute; assigning Nothing
                ' makes Regex.Replace throw ArgumentNullException.
                strCustomControlboxName = Regex.Replace(strCustomControlboxName, "\p{C}+", String.Empty)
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
        ''' <summary>
        ''' Each entry becomes one PCONTEXT_ attribute on parameterImage, in the dictionary's own
        ''' enumeration order.
        ''' </summary>
        Public Property ParameterContext As Dictionary(Of enParameterContextType, SEncodedPValue) = New Dictionary(Of enParameterContextType, SEncodedPValue)

        Public Property EpromImage() As Byte()
            Get
                Return bEpromImage
            End Get
            Set(ByVal value() As Byte)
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

#End Region
        Public Function toXml() As String
            Dim sb As StringBuilder = New StringBuilder
            sb.Append(clsXmlHelper.getOpenXmlTag("ldparam"))

            ' psc is opened here and closed near the end, so everything appended in between
            ' becomes its content.
            sb.Append(Me.getPscStartTag)

            sb.Append(clsXmlHelper.getBoxedXmlNode(Me.ParameterData, "parameterData"))
            sb.Append(clsXmlHelper.getBoxedXmlNode(Me.LocalParameter, "localParameter"))
            ' The blocks are written only for platform 2 and a non-Nothing list; an empty list
            ' still calls getBoxedXmlNode, with an empty string as content.
            If Me.FirmwarePlatform = 2 Then
                If Me.FWInterlockExtendedParameterBlockList IsNot Nothing Then
                    Dim sbParamList As StringBuilder = New StringBuilder
                    For Each oExtendedParameterBlck As clsExtendedParameterBlock In Me.FWInterlockExtendedParameterBlockList
                        sbParamList.Append(oExtendedParameterBlck.toXML)
                    Next
                    sb.Append(clsXmlHelper.getBoxedXmlNode(sbParamList.ToString, "extendedparameterblock"))
                End If
            End If
            ' EpromImage must be set before toXml runs: Convert.ToBase64String throws
            ' ArgumentNullException for Nothing, while an empty array gives an empty string.
            Dim strBlobEprom As String = Convert.ToBase64String(Me.EpromImage)
            Dim attrStr As String = Me.getImageAttributeString
            ' getImageAttributeString already starts with a space, so the tag gets two spaces
            ' after its name, which XML allows.
            Dim tagWithAttr As String = String.Format("parameterImage {0}", attrStr)
            sb.Append(String.Format("<{0}>", tagWithAttr))
            ' Base64 text contains only letters, digits, '+', '/' and '=', so it holds no markup
            ' characters inside the CDATA section.
            sb.Append(clsXmlHelper.getCDataEncoded(strBlobEprom))
            sb.Append(("</parameterImage>"))

            sb.Append(clsXmlHelper.getClosingTag("psc"))

            sb.Append(clsXmlHelper.getClosingTag("ldparam"))

            Return sb.ToString

        End Function

        Private Function getPscStartTag() As String
            Dim retval As String = String.Empty

            ' Single sets get the psc opening tag written by hand with singleset="true" ahead of
            ' the interlock attributes; otherwise the helper builds the tag from the element name
            ' with those attributes appended.
            If Me.SingleSet = True Then
                retval = "<psc singleset=""true""" & Me.getFWInterlockAttr & " > """
            Else
                retval = clsXmlHelper.getOpenXmlTag("psc" & Me.getFWInterlockAttr)
            End If

            Return retval
        End Function
        Private Function getFWInterlockAttr() As String
            Dim retval As String = ""
            ' Returns an empty string unless the platform is 2; each attribute starts with a space
            ' so the result can follow the element name directly. The string properties read here
            ' must not be Nothing, since ToString is called on them.
            If Me.FirmwarePlatform = 2 Then
                retval &= " platform=""" & Me.FirmwarePlatform.ToString & """"
                retval &= " structure=""" & Me.ParameterStructure.ToString & """"
                retval &= " controlboxid=""" & Me.ControlBoxID.ToString & """"
                retval &= " active=""" & Me.FWInterlockActiveConfigVersion.ToString & """"
                retval &= " base=""" & Me.FWInterlockBaseConfigVersion.ToString & """"
                retval &= " endpoint=""" & Me.FWInterlockEndpointConfigVersion.ToString & """"
                retval &= " extendpoint=""" & getExtendedParameterBlockEndpointConfigVersion() & """"
            End If
            Return retval
        End Function
        Private Function getExtendedParameterBlockEndpointConfigVersion() As String
            ' Keeps the highest ConfigRevisionVersion, starting from 0.0.0; e.g. blocks 1.2.0 and
            ' 1.10.3 give 1.10.3 because Version compares component by component. An empty or
            ' Nothing list leaves 0.0.0. With >= an equal later version replaces the earlier one,
            ' which does not change the result.
            Dim oVer As New Version(0, 0, 0)
            If Me.FWInterlockExtendedParameterBlockList Is Nothing = False Then
                For Each oExtendPBlk As clsExtendedParameterBlock In Me.FWInterlockExtendedParameterBlockList
                    If oExtendPBlk.ConfigRevisionVersion.CompareTo(oVer) >= 0 Then
                        oVer = oExtendPBlk.ConfigRevisionVersion
                    End If
                Next
            End If

            ' ToString(3) gives major.minor.build and throws ArgumentException if the chosen
            ' version has no build component.
            Return oVer.ToString(3)
        End Function

        Private Function getParameterContextAttributeString() As String
            Dim sb As New StringBuilder
            If Me.ParameterContext IsNot Nothing Then
                ' Each pair becomes PCONTEXT_<enum member name>="<encoded value>" followed by a
                ' space, so a non-empty result ends with a trailing space; a key with no named
                ' enum member prints as its number.
                For Each keyvalPair As KeyValuePair(Of enParameterContextType, SEncodedPValue) In Me.ParameterContext
                    sb.Append("PCONTEXT_" & keyvalPair.Key.ToString() & "=""" & keyvalPair.Value.encodeString().ToString() & """ ")
                Next
            End If
            Return sb.ToString()
        End Function
        Private Function getImageAttributeString() As String
            Dim retval As String = String.Empty

            Dim sFwInterlockAttr As String = String.Empty
            Dim sParameterContextAttributeStr As String = Me.getParameterContextAttributeString
            ' Fixed attributes come first with a leading space, in the order ControlboxType,
            ' Revision, ConfigRevision, Branding, CustomStationID, BuildNr. The context attributes
            ' follow after one more space only when there are any. E.g. device type 3 and build 12
            ' with no context give ' ControlboxType="3" … BuildNr="12"'. IIf evaluates both
            ' branches, which is harmless here since both are plain strings.
            retval = " ControlboxType=""" & Me.ControlBoxDeviceType.ToString & """ Revision=""" & Me.Short_FW_Revision.ToString & """ ConfigRevision=""" & Me.ConfigRevision.ToString & """ Branding=""" & Me.Branding.ToString & """ CustomStationID=""" & Me.CustomControlboxName.ToString &
                """ BuildNr=""" & Me.BuildNumber.ToString & """" & IIf(sParameterContextAttributeStr.Equals(String.Empty), "", " " & sParameterContextAttributeStr)

            Return retval
        End Function
    End Class
End Namespace
