' Reads values from an LPF parameter file loaded as an XmlDocument. Header values are attributes
' of the first node found for psc and ldparam, image data and image attributes come from the first
' parameterImage node, and firmware and controlbox IDs from the first Firmware node found with
' parameterData. When a node or attribute is missing the getters return -1, an empty string, False
' or Nothing, but a value that is present and not convertible makes CInt, CBool or the Base64
' decoder throw.
Imports System.Xml

Namespace SQLDBXMLStore

    Public Class clsXMLHelperLPFParameterFile

#Region "Header"

        ''' <summary>
        ''' CBool accepts the Boolean literals and numeric text, nonzero counting as True; a missing
        ''' header or attribute means not a single exported set.
        ''' </summary>
        Public Shared Function isSingleExportedSet(ByVal oXmlDoc As XmlDocument) As Boolean
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return False
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("singleset")
            If oAttr Is Nothing Then
                Return False
            End If
            Return CBool(oAttr.Value)
        End Function

        ''' <summary>
        ''' Each integer header getter returns -1 when the header node or its attribute is missing.
        ''' </summary>
        Public Shared Function getFirmwarePlatform(ByVal oXmlDoc As XmlDocument) As Integer
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return -1
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("platform")
            If oAttr Is Nothing Then
                Return -1
            End If
            Return CInt(oAttr.Value)
        End Function

        Public Shared Function getParameterStructureType(ByVal oXmlDoc As XmlDocument) As Integer
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return -1
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("structure")
            If oAttr Is Nothing Then
                Return -1
            End If
            Return CInt(oAttr.Value)
        End Function

        ''' <summary>
        ''' Reads the controlbox ID from the header; getControlboxIdFromLpfFile reads the
        ''' FK_ControlboxID attribute of the Firmware node instead.
        ''' </summary>
        Public Shared Function getControlboxID(ByVal oXmlDoc As XmlDocument) As Integer
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return -1
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("controlboxid")
            If oAttr Is Nothing Then
                Return -1
            End If
            Return CInt(oAttr.Value)
        End Function

        ''' <summary>
        ''' The string getters return String.Empty for a missing header or attribute, so an
        ''' attribute present with empty text looks the same as one that is absent.
        ''' </summary>
        Public Shared Function getFWInterlockActive(ByVal oXmlDoc As XmlDocument) As String
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return String.Empty
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("active")
            If oAttr Is Nothing Then
                Return String.Empty
            End If
            Return oAttr.Value
        End Function

        Public Shared Function getFWInterlockBase(ByVal oXmlDoc As XmlDocument) As String
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return String.Empty
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("base")
            If oAttr Is Nothing Then
                Return String.Empty
            End If
            Return oAttr.Value
        End Function

        Public Shared Function getFWInterlockEndpoint(ByVal oXmlDoc As XmlDocument) As String
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return String.Empty
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("endpoint")
            If oAttr Is Nothing Then
                Return String.Empty
            End If
            Return oAttr.Value
        End Function

        Public Shared Function getFWInterlockExtendedParameterBlockEndpoint(ByVal oXmlDoc As XmlDocument) As String
            Dim oHeaderNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oHeaderNode Is Nothing Then
                Return String.Empty
            End If
            Dim oAttr As XmlAttribute = oHeaderNode.Attributes("extendpoint")
            If oAttr Is Nothing Then
                Return String.Empty
            End If
            Return oAttr.Value
        End Function

        ''' <summary>
        ''' Only the first matching node is used and later ones are ignored; Nothing is returned
        ''' both when the helper gives no list and when the list is empty.
        ''' </summary>
        Private Shared Function getHeaderXMLNode(ByVal oXmlDoc As XmlDocument) As XmlNode
            Dim oNodeList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "psc", "ldparam", Nothing)
            If oNodeList Is Nothing Then
                Return Nothing
            End If
            Dim oNode As XmlNode = oNodeList.Item(0)
            If oNode Is Nothing Then
                Return Nothing
            End If
            Return oNode
        End Function

#End Region

#Region "Image / Firmware"

        ''' <summary>
        ''' The node text is Base64; a missing node gives Nothing, while text that is not valid
        ''' Base64 throws FormatException.
        ''' </summary>
        Public Shared Function getEpromImageFromLpfFile(ByVal oXmlDoc As XmlDocument) As Byte()
            Dim oNodeList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "parameterImage", "psc", Nothing)
            If oNodeList Is Nothing Then
                Return Nothing
            End If
            Dim oNode As XmlNode = oNodeList.Item(0)
            If oNode Is Nothing Then
                Return Nothing
            End If
            Return Convert.FromBase64String(oNode.InnerText)
        End Function

        ''' <summary>
        ''' Unlike the header getter getControlboxID, this reads FK_ControlboxID from the first
        ''' Firmware node.
        ''' </summary>
        Public Shared Function getControlboxIdFromLpfFile(ByVal oXmlDoc As XmlDocument) As Integer
            Dim intResult As Integer = -1
            Dim oNodeList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "Firmware", "parameterData", Nothing)
            If oNodeList Is Nothing Then
                Return intResult
            End If
            Dim oNode As XmlNode = oNodeList.Item(0)
            If oNode Is Nothing Then
                Return intResult
            End If
            Dim oAttr As XmlAttribute = oNode.Attributes("FK_ControlboxID")
            If oAttr Is Nothing Then
                Return intResult
            End If
            intResult = CInt(oAttr.Value)
            Return intResult
        End Function

        ''' <summary>
        ''' Same lookup as getControlboxIdFromLpfFile but for the firmware's ID attribute; -1 when
        ''' node or attribute is missing.
        ''' </summary>
        Public Shared Function getFirmwareIdFromLpfFile(ByVal oXmlDoc As XmlDocument) As Integer
            Dim intResult As Integer = -1
            Dim oNodeList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "Firmware", "parameterData", Nothing)
            If oNodeList Is Nothing Then
                Return intResult
            End If
            Dim oNode As XmlNode = oNodeList.Item(0)
            If oNode Is Nothing Then
                Return intResult
            End If
            Dim oAttr As XmlAttribute = oNode.Attributes("ID")
            If oAttr Is Nothing Then
                Return intResult
            End If
            intResult = CInt(oAttr.Value)
            Return intResult
        End Function

        ''' <summary>
        ''' The integer image getters convert the attribute text with CInt and have no -1 fallback,
        ''' so any conversion failure reaches the caller.
        ''' </summary>
        Public Shared Function getBrandingForImage(ByVal oXmlDoc As XmlDocument) As Integer
            Return CInt(getAttributeForImage(oXmlDoc, "Branding"))
        End Function

        ''' <summary>
        ''' Reads attribute strAttrName from item 0 of the parameterImage nodes; every image
        ''' attribute getter goes through here.
        ''' </summary>
        Private Shared Function getAttributeForImage(ByVal oXmlDoc As XmlDocument, ByVal strAttrName As String) As String
            Return clsXmlHelper.getAttribute(oXmlDoc, strAttrName, "parameterImage", "psc", 0)
        End Function

        Public Shared Function getConfigRevisonForImage(ByVal oXmlDoc As XmlDocument) As String
            Return getAttributeForImage(oXmlDoc, "ConfigRevision")
        End Function

        Public Shared Function getFWRevisionForImage(ByVal oXmlDoc As XmlDocument) As String
            Return getAttributeForImage(oXmlDoc, "Revision")
        End Function

        Public Shared Function getBuildNrForImage(ByVal oXmlDoc As XmlDocument) As Integer
            Return CInt(getAttributeForImage(oXmlDoc, "BuildNr"))
        End Function

        Public Shared Function getCustomStationIDForImage(ByVal oXmlDoc As XmlDocument) As String
            Return getAttributeForImage(oXmlDoc, "CustomStationID")
        End Function

        Public Shared Function getControlBoxTypeForImage(ByVal oXmlDoc As XmlDocument) As Integer
            Return CInt(getAttributeForImage(oXmlDoc, "ControlboxType"))
        End Function

#End Region

    End Class

End Namespace
