' Static readers for values in a parameter file loaded as an XmlDocument. Header values such as
' platform, structure type, controlbox ID and interlock fields come from attributes of the first
' node found by getHeaderXMLNode. Image values come from attributes of the first parameterImage
' node under psc, and firmware IDs come from the first Firmware node. The header and Firmware
' readers return -1 or String.Empty when a node or attribute is missing. All integer readers throw
' when CInt meets text that is not a number.
Imports System.Xml

Namespace SQLDBXMLStore

    Public Class clsXMLHelperLPFParameterFile

        Public Shared Function isSingleExportedSet(oXmlDoc As XmlDocument) As Boolean
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return False
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("singleset")
            If oAttrNode Is Nothing Then Return False
            ' CBool accepts "True"/"False" in any casing and numeric text, so "1" gives True and
            ' "0" gives False; other text throws.
            Return CBool(oAttrNode.Value)
        End Function

        ''' <summary>
        ''' Returns firmware platform if available -1 otherwise 
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <returns></returns>
        Public Shared Function getFirmwarePlatform(oXmlDoc As XmlDocument) As Integer
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return -1
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("platform")
            If oAttrNode Is Nothing Then Return -1
            ' A present but empty or non-numeric platform attribute throws instead of returning
            ' -1, so -1 only signals a missing node or attribute.
            Return CInt(oAttrNode.Value)
        End Function

        ''' <summary>
        ''' Return -1 if parameter not found, otherwhise 0 = ASC, 1 = DSC parameterstructure type
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <returns>Enum enDataStructureType from clsFirmwrare</returns>
        ''' <remarks></remarks>
        Public Shared Function getParameterStructureType(oXmlDoc As XmlDocument) As Integer
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return -1
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("structure")
            If oAttrNode Is Nothing Then Return -1
            Return CInt(oAttrNode.Value)
        End Function

        Public Shared Function getControlboxID(oXmlDoc As XmlDocument) As Integer
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return -1
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("controlboxid")
            If oAttrNode Is Nothing Then Return -1
            Return CInt(oAttrNode.Value)
        End Function

        ''' <summary>
        ''' The interlock readers return the raw attribute text unparsed; an empty string means the
        ''' header or the attribute is missing, but an attribute that is present and empty gives the
        ''' same result.
        ''' </summary>
        Public Shared Function getFWInterlockActive(oXmlDoc As XmlDocument) As String
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return String.Empty
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("active")
            If oAttrNode Is Nothing Then Return String.Empty
            Return oAttrNode.Value
        End Function

        Public Shared Function getFWInterlockBase(oXmlDoc As XmlDocument) As String
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return String.Empty
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("base")
            If oAttrNode Is Nothing Then Return String.Empty
            Return oAttrNode.Value
        End Function

        Public Shared Function getFWInterlockEndpoint(oXmlDoc As XmlDocument) As String
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return String.Empty
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("endpoint")
            If oAttrNode Is Nothing Then Return String.Empty
            Return oAttrNode.Value
        End Function

        Public Shared Function getFWInterlockExtendedParameterBlockEndpoint(oXmlDoc As XmlDocument) As String
            Dim oPSCNode As XmlNode = getHeaderXMLNode(oXmlDoc)
            If oPSCNode Is Nothing Then Return String.Empty
            Dim oAttrNode As XmlAttribute = oPSCNode.Attributes("extendpoint")
            If oAttrNode Is Nothing Then Return String.Empty
            Return oAttrNode.Value
        End Function

        Private Shared Function getHeaderXMLNode(oXmlDoc As XmlDocument) As XmlNode
            ' XmlNodeList.Item returns Nothing for an index past the end, so an empty list is
            ' caught by the Nothing check below just like a missing list.
            Dim oXMLListNodePSC As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "psc", "ldparam", Nothing)
            If oXMLListNodePSC Is Nothing Then Return Nothing
            Dim oPSCNode As XmlNode = oXMLListNodePSC.Item(0)
            If oPSCNode Is Nothing Then Return Nothing
            Return oPSCNode
        End Function

        ''' <summary>
        ''' Returns Nothing if XMLDoc does not have an embedded paramater set of LDcontrol 2.x
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <returns>decoded image bytes</returns>
        ''' <remarks>V3.19.20</remarks>
        Public Shared Function getEpromImageFromLpfFile(oXmlDoc As XmlDocument) As Byte()
            Dim strImageBase As String = String.Empty
            Dim oList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "parameterImage", "psc", Nothing)
            If oList Is Nothing Then Return Nothing
            Dim oNode As XmlNode = oList.Item(0)
            If oNode Is Nothing Then Return Nothing
            ' Decodes the text of the first parameterImage node from Base64. Text that is not
            ' valid Base64 throws FormatException, and an empty node decodes to an empty array,
            ' not Nothing.
            Return Convert.FromBase64String(oNode.InnerText)
        End Function

        Public Shared Function getControlboxIdFromLpfFile(oXmlDoc As XmlDocument) As Integer
            Dim ret As Integer = -1
            ' getControlboxIdFromLpfFile and getFirmwareIdFromLpfFile read the same first Firmware
            ' node and differ only in the attribute name; each returns -1 when the list, the node
            ' or the attribute is missing.
            Dim oList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "Firmware", "parameterData", Nothing)
            If oList Is Nothing Then Return ret
            Dim oFirmwareNode As XmlNode = oList.Item(0)
            If oFirmwareNode Is Nothing Then Return ret
            Dim oAttr As XmlAttribute = oFirmwareNode.Attributes("FK_ControlboxID")
            If oAttr Is Nothing Then Return ret
            ret = CInt(oAttr.Value)
            Return ret
        End Function

        Public Shared Function getFirmwareIdFromLpfFile(oXmlDoc As XmlDocument) As Integer
            Dim ret As Integer = -1
            Dim oList As XmlNodeList = clsXmlHelper.getNodeList(oXmlDoc, "Firmware", "parameterData", Nothing)
            If oList Is Nothing Then Return ret
            Dim oFirmwareNode As XmlNode = oList.Item(0)
            If oFirmwareNode Is Nothing Then Return ret
            Dim oAttr As XmlAttribute = oFirmwareNode.Attributes("ID")
            If oAttr Is Nothing Then Return ret
            ret = CInt(oAttr.Value)
            Return ret
        End Function

        Public Shared Function getBrandingForImage(oXmlDoc As XmlDocument) As Integer
            ' CInt turns a Nothing string into 0 and throws on empty or non-numeric text, so how a
            ' missing Branding attribute ends up depends on what clsXmlHelper.getAttribute returns
            ' for it.
            Return CInt(getAttributeForImage(oXmlDoc, "Branding"))
        End Function

        ''' <summary>
        ''' Returns all parameter context type from Embedded SW Image. If PContext is NOT_AVAILABLE in IMAGE not included!
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getParameterContext(oXmlDoc As XmlDocument) As Dictionary(Of ObjectData.enParameterContextType, ObjectData.SEncodedPValue)
            Dim oDict As Dictionary(Of ObjectData.enParameterContextType, ObjectData.SEncodedPValue) = New Dictionary(Of ObjectData.enParameterContextType, ObjectData.SEncodedPValue)
            ' Each context name is read as the attribute "PCONTEXT_" followed by the enum member's
            ' name. NOT_AVAILABLE is skipped, and contexts whose attribute is missing or empty are
            ' left out, so the dictionary may hold fewer entries than the enum has members, or
            ' none.
            For Each enCtx As ObjectData.enParameterContextType In [Enum].GetValues(GetType(ObjectData.enParameterContextType))
                If enCtx = ObjectData.enParameterContextType.NOT_AVAILABLE Then Continue For
                Dim strSPV As String = getAttributeForImage(oXmlDoc, "PCONTEXT_" & enCtx.ToString)
                If strSPV IsNot Nothing AndAlso strSPV <> String.Empty Then
                    oDict.Add(enCtx, New ObjectData.SEncodedPValue(strSPV))
                End If
            Next
            Return oDict
        End Function

        Private Shared Function getAttributeForImage(oXmlDoc As XmlDocument, strAttrName As String) As String
            ' Always reads from the parameterImage node at index 0 under psc, so for a document
            ' with several images only the first one's attributes are seen.
            Return clsXmlHelper.getAttribute(oXmlDoc, strAttrName, "parameterImage", "psc", 0)
        End Function

        Public Shared Function getConfigRevisonForImage(oXmlDoc As XmlDocument) As String
            Return getAttributeForImage(oXmlDoc, "ConfigRevision")
        End Function

        Public Shared Function getFWRevisionForImage(oXmlDoc As XmlDocument) As String
            Return getAttributeForImage(oXmlDoc, "Revision")
        End Function

        Public Shared Function getBuildNrForImage(oXmlDoc As XmlDocument) As Integer
            ' The same CInt rules apply to BuildNr and ControlboxType as to Branding: Nothing
            ' gives 0, and non-numeric text throws.
            Return CInt(getAttributeForImage(oXmlDoc, "BuildNr"))
        End Function

        Public Shared Function getCustomStationIDForImage(oXmlDoc As XmlDocument) As String
            Return getAttributeForImage(oXmlDoc, "CustomStationID")
        End Function

        Public Shared Function getControlBoxTypeForImage(oXmlDoc As XmlDocument) As Integer
            Return CInt(getAttributeForImage(oXmlDoc, "ControlboxType"))
        End Function

    End Class

End Namespace
