Imports GarroVik.Tools.Utilities
Imports GarroVik.ObjectData

Namespace SQLDBXMLStore


    Public Class clsXmlHelper

        ''' <summary>
        ''' These names are written into the XML files and looked up in them. Lookups through
        ''' getNodeList and getAttribute are case-sensitive, so changing a value stops existing
        ''' files from being read for that name.
        ''' </summary>
        Public Const STR_TAG_PCGROUP_PARAMETER_TREE_NODE As String = "PCGroupParameterTree"
        Public Const STR_TAG_PARAMETER_CONFIG As String = "parameterConfig"
        Public Const STR_TAG_PARAMETER_DATA As String = "parameterData"
        Public Const STR_TAG_PARAMETER_IMAGE As String = "parameterImage"
        Public Const STR_TAG_HELP As String = "parameterHelp"
        Public Const STR_TAG_LDPARAM As String = "ldparam"
        Public Const STR_TAG_LDDIAGNOSIS As String = "lddiag"
        Public Const STR_TAG_LDLDAFPARAM As String = "ldldafparam"
        Public Const STR_TAG_LDLLPARAM As String = "ldllparam"
        Public Const STR_TAG_LMPPARAMSETMODIFICATION As String = "ldpsmod"
        Public Const STR_TAG_LDPDIFF As String = "lddiff"
        Public Const STR_TAG_LDTESTSEQUENCE As String = "ldtestsequence"
        Public Const STR_TAG_PSC As String = "psc"
        Public Const STR_TAG_FIRMWARE As String = "Firmware"
        Public Const STR_TAG_LOCALPARAMETER As String = "localParameter"
        Public Const STR_TAG_EXTENDEDPARAMETER As String = "extendedparameterblock"
        Public Const STR_TAG_FW_PSC As String = "FWParameterSetCollection"
        Public Const STR_ATTR_SINGLESET As String = "singleset"
        Public Const STR_ATTR_FIRMWAREPLATFORM As String = "platform"
        Public Const STR_ATTR_PARAMETERSTRUCTURE As String = "structure"
        Public Const STR_ATTR_CONTROLBOXID As String = "controlboxid"
        Public Const STR_ATTR_FWINTERLOCK_ACTIVE_CONFIGVERSION As String = "active"
        Public Const STR_ATTR_FWINTERLOCK_BASE_CONFIGVERSION As String = "base"
        Public Const STR_ATTR_FWINTERLOCK_ENDPOINT_CONFIGVERSION As String = "endpoint"
        Public Const STR_ATTR_FWINTERLOCK_EXTENDEDPARAMETERBLOCK_ENDPOINT As String = "extendpoint"
        Public Const STR_ATTR_ID As String = "ID"
        Public Const STR_ATTR_BRANDING As String = "Branding"
        Public Const STR_ATTR_OVERRIDEBRANDING As String = "Override_Branding"
        Public Const STR_ATTR_CUSTOMSTATIONID As String = "CustomStationID"
        Public Const STR_ATTR_FW_ID As String = "FK_FirmwareID"
        Public Const STR_ATTR_SHORT_FW_REVISION As String = "Revision"
        Public Const STR_ATTR_CONFIG_REVISION As String = "ConfigRevision"
        Public Const STR_ATTR_BUILDNR As String = "BuildNr"
        Public Const STR_ATTR_CONTROLBOX_TYPE As String = "ControlboxType"
        Public Const STR_ATTR_CONTROLBOX_ID As String = "FK_ControlboxID"
        Public Const STR_ATTR_FIRMWAREPLATTFORM_TYPE As String = "Fimwareplattform_Type"
        Public Const STR_ATTR_FK_CONTROLBOX_TYPE As String = "FK_Controlbox_Type"
        Public Const STR_ATTR_FK_PARAMETER_KIND As String = "FK_F_ParameterKind"
        Public Const STR_ATTR_FILEVERSION As String = "FILEVERSION"

        Public Const C_CONFIGMETADATATAG As String = "ConfigMetaData"

        Public Const C_COMMONPARAMETER_TAG As String = "CommonParameter"
        Public Const C_FWDEPENDENDPARAMETER_TAG As String = "FWDependendParameter"

        Public Const C_DIFFFILE_TAG As String = "DifferentialParameterFile"

        Public Const C_COLLECTIONCOLLECTION_TAG As String = "ComparerCollection"
        Public Const C_HEADERCOLLECTION_TAG As String = "HeaderCollection"
        Public Const C_COLLECTIONELEMENTDATA_TAG As String = "ComparerElementData"
        Public Const C_DATAROW_TAG As String = "EDGVDataRowDataSection"
        Public Const C_DATACONVERSION_TAG As String = "Conversion"
        Public Const C_DATAROWELEMENT_TAG As String = "EDGVDataRowDataElement"
        Public Const C_SOURCE_TAG As String = "Source"
        Public Const C_TARGET_TAG As String = "Target"
        Public Const C_SOURCEPARAMETER_TAG As String = "SourceParameter"
        Public Const C_TARGETPARAMETER_TAG As String = "TargetParameter"
        Public Const C_PARAMETER_TAG As String = "Parameter"

        Public Const C_STR_ATTR_ID As String = "ID"
        Public Const C_STR_ATTR_COUNTER As String = "Counter"
        Public Const C_STR_ATTR_DATAROWVALUE As String = "Value"
        Public Const C_STR_ATTR_ARRAY As String = "ArraySize"
        Public Const C_STR_ATTR_ARRAY_X As String = "ArraySize_X"
        Public Const C_STR_ATTR_ARRAY_Y As String = "ArraySize_Y"

        ''' <summary>
        ''' Only initObject uses this, to hand the session to properties typed ISessionData.
        ''' </summary>
        Private Property SessionData As ISessionData = Nothing

        Public Sub New(ByVal oSessionData As ISessionData)
            SessionData = oSessionData
        End Sub

        Public Shared Function checkAndReplaceXMLEntities(ByVal strInputString As String) As String
            ' "&" has to be replaced first. If it ran after the other replacements, the ampersands
            ' of "&lt;", "&#228;" and the rest would be escaped again, so "<" would end up as
            ' "&amp;lt;". In this order "a<b & ä" becomes "a&lt;b &amp; &#228;".
            strInputString = strInputString.Replace("&", "&amp;")
            strInputString = strInputString.Replace("'", "&apos;")
            strInputString = strInputString.Replace("<", "&lt;")
            strInputString = strInputString.Replace(">", "&gt;")
            strInputString = strInputString.Replace("""", "&quot;")

            ' Each of these characters is written as its decimal character reference, for example
            ' "°" as "&#176;". An XML parser turns the reference back into the same character.
            strInputString = strInputString.Replace("²", "&#178;")
            strInputString = strInputString.Replace("³", "&#179;")
            strInputString = strInputString.Replace("µ", "&#181;")
            strInputString = strInputString.Replace("°", "&#176;")
            strInputString = strInputString.Replace("¶", "&#182;")
            strInputString = strInputString.Replace("©", "&#169;")
            strInputString = strInputString.Replace("®", "&#174;")

            strInputString = strInputString.Replace("Ä", "&#196;")
            strInputString = strInputString.Replace("Ö", "&#214;")
            strInputString = strInputString.Replace("Ü", "&#220;")
            strInputString = strInputString.Replace("ä", "&#228;")
            strInputString = strInputString.Replace("ö", "&#246;")
            strInputString = strInputString.Replace("ü", "&#252;")
            strInputString = strInputString.Replace("ß", "&#223;")

            Return strInputString

        End Function

        Private Shared Function doHtmlEncode(ByVal s As String) As String
            Dim sb As New System.Text.StringBuilder
            Dim c As Char
            For Each c In s.ToCharArray
                ' Every character, plain letters included, becomes a decimal reference, so "Ab"
                ' gives "&#65;&#98;". Convert.ToInt16 throws OverflowException for characters
                ' above U+7FFF.
                sb.Append(String.Format("&#{0};", Convert.ToInt16(c)))
            Next

            Return sb.ToString
        End Function

        Public Shared Function getCDataEncoded(ByVal strValue As String) As String
            Dim strRet As String = String.Empty
            ' The value is inserted unchanged, so it must not contain "]]>", which would end the
            ' section early.
            Return "<![CDATA[" & strValue & "]]>"
        End Function

        Public Shared Function getTableNameFromObj(Of T As New)() As String
            Return getTableNameFromObjType(GetType(T))
        End Function

        Public Shared Function getTableNameFromObjType(ByVal t As Type) As String
            Dim arrObjectAttributes As Object()
            ' Only a clsClassDescriptorAttribute declared on the type itself counts, because
            ' inherit is False. A derived class without its own attribute makes this throw.
            arrObjectAttributes = t.GetCustomAttributes(GetType(clsClassDescriptorAttribute), False)
            Dim strTableName As String = String.Empty
            If arrObjectAttributes.Length > 0 Then
                strTableName = DirectCast(arrObjectAttributes(0), clsClassDescriptorAttribute).TableName.ToString
            Else
                Throw New Exception("There is no tablename defined for object " & t.Name)
            End If
            Return strTableName
        End Function

        Public Shared Function getClosingTag(ByVal strTagName As String) As String
            Return ("</" & strTagName & ">")
        End Function

        Public Shared Function getClosingTagFromObject(ByVal oType As Type) As String
            Return ("</" & getTableNameFromObjType(oType) & ">")
        End Function

        Public Shared Function getOpenXmlTag(ByVal strXmlNode As String) As String
            Dim strRet As String = String.Empty

            Return "<" & strXmlNode & ">"

        End Function

        Public Shared Function getOpenXmlTag(ByVal strXmlNode As String, ByVal strAttributes As String) As String
            Dim strRet As String = String.Empty

            Return "<" & strXmlNode & " " & strAttributes & ">"

        End Function

        Public Shared Function getClosingXmlTag(ByVal strXmlNode As String) As String
            Dim strRet As String = String.Empty

            Return "</" & strXmlNode & ">"

        End Function

        Public Shared Function getXmlStringFromObj(Of T As New)(ByVal oToXml As T, ByRef strTableName As String, Optional ByVal bComplexObject As Boolean = False) As String
            Return getXmlStringFromObjType(GetType(T), oToXml, strTableName, bComplexObject)
        End Function

        Public Shared Function getXmlStringFromObjType(ByVal type As Type, ByVal oToXml As Object, ByVal strTableName As String, Optional ByVal bComplexObject As Boolean = False) As String
            Dim strAttributes As String
            Dim strRet As String
            ' Fields come from the properties of the given type, not from oToXml's runtime type.
            strAttributes = getAttributeString(Of Object)(oToXml, type, bComplexObject)
            ' Neither form closes the element. The simple form looks like <Tbl Name="x">, the
            ' complex one like <Tbl><Name><![CDATA[x]]></Name>. When no attribute is written, the
            ' simple form is "<Tbl >".
            If bComplexObject Then
                strRet = "<" & strTableName & ">" & strAttributes
            Else
                strRet = "<" & strTableName & " " & strAttributes & ">"
            End If
            Return strRet
        End Function

        Public Shared Function getXmlStringFromObjectArray(Of T As New)(ByVal oArray As Object(,,)) As String
            Dim strXml As String = String.Empty
            ' The three-dimensional array is enumerated with the last index changing fastest. Each
            ' element must convert to T, and a Nothing element of a class type adds nothing.
            Dim arrEnum As System.Collections.IEnumerator = oArray.GetEnumerator
            While arrEnum.MoveNext
                strXml &= getXmlStringFromObject(Of T)(CType(arrEnum.Current, T))
            End While
            Return strXml
        End Function

        Public Shared Function getXmlStringFromObjectArrayList(Of T)(ByVal oArray As System.Collections.Generic.List(Of T)) As String
            Dim strXml As String = String.Empty
            Dim objEnum As System.Collections.Generic.List(Of T).Enumerator = Nothing
            ' Nothing or an empty list gives an empty string. Every element must implement
            ' ISerializationInterface.
            If Not oArray Is Nothing AndAlso oArray.Count > 0 Then
                objEnum = oArray.GetEnumerator
                While objEnum.MoveNext
                    Dim oSerialize As ISerializationInterface = DirectCast(objEnum.Current, ISerializationInterface)
                    strXml &= oSerialize.toXML
                End While
            End If
            Return strXml
        End Function

        Public Shared Function getXmlStringFromObjectArrayList(ByVal oArray As ArrayList) As String
            Dim strXml As String = String.Empty
            Dim objEnum As System.Collections.IEnumerator = Nothing
            ' Nothing or an empty list gives an empty string. Every element must implement
            ' ISerializationInterface.
            If Not oArray Is Nothing AndAlso oArray.Count > 0 Then
                objEnum = oArray.GetEnumerator
                While objEnum.MoveNext
                    Dim oSerialize As ISerializationInterface = DirectCast(objEnum.Current, ISerializationInterface)
                    strXml &= oSerialize.toXML
                End While
            End If
            Return strXml
        End Function

        Public Shared Function getXmlStringFromSerializeObject(ByVal iSerializeObj As ISerializationInterface) As String
            Return iSerializeObj.toXML
        End Function

        Public Shared Function getXmlStringFromObjectHashtable(ByVal htElements As System.Collections.Hashtable) As String
            Dim strXml As String = String.Empty
            Dim objEnum As System.Collections.IEnumerator = Nothing
            If Not htElements Is Nothing AndAlso htElements.Count > 0 Then
                ' Values come out in the Hashtable's internal order, not in insertion order.
                objEnum = htElements.Values.GetEnumerator
                While objEnum.MoveNext
                    Dim oSerialize As ISerializationInterface = DirectCast(objEnum.Current, ISerializationInterface)
                    strXml &= oSerialize.toXML
                End While
            End If
            Return strXml
        End Function

        ''' <summary>
        ''' Bilded den XML String zu einem "einfachen" Objekt, das zwar komplex sein kann, aber dessen Felder keine weiteren komplexen Felder enthält. Eine atomare Struktur!
        ''' </summary>
        ''' <typeparam name="T">Objekt-Typ</typeparam>
        ''' <param name="oToXml">Objekt, das gewandelt werden soll</param>
        ''' <param name="alChildren">Alle Kind-Objekte (caldata etc.)</param>
        ''' <param name="alDetails">Andere Kind-Objekte mit Detailinfomationen, z.Bsp. Subelemente. Parameter sets</param>
        ''' <param name="strInnerXml">Ein freier XML Text, der für das Feld innerXml verwendet wird</param>
        ''' <param name="bComplexObject">Prüfkennzeichen, ob die Attribute als Attribute oder aber als TAG auftauchen. Bei True sind sie "complex" und somit als XML-TAG dargestellt</param>
        ''' <param name="bWithClosingTag">Kennzeichen, ob ein schliessender Tag dazugehört</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getXmlStringFromObject(Of T As New)(ByVal oToXml As T, Optional ByVal alChildren As ArrayList = Nothing, Optional ByVal alDetails As ArrayList = Nothing, Optional ByRef strInnerXml As String = Nothing, Optional ByVal bComplexObject As Boolean = False, Optional ByVal bWithClosingTag As Boolean = True) As String
            ' Tag name and fields come from GetType(T), so an object of a derived class passed as
            ' T is written with T's descriptors.
            Return getXmlStringFromObjectType(GetType(T), oToXml, alChildren, alDetails, strInnerXml, bComplexObject, bWithClosingTag)
        End Function

        Public Shared Function getXmlStringFromObject(Of T As New)(ByVal oToXml As T, ByVal strTableName As String, Optional ByVal alChildren As ArrayList = Nothing, Optional ByVal alDetails As ArrayList = Nothing, Optional ByRef strInnerXml As String = Nothing, Optional ByVal bComplexObject As Boolean = False, Optional ByVal bWithClosingTag As Boolean = True) As String
            Return getXmlStringFromObjectType(GetType(T), oToXml, strTableName, alChildren, alDetails, strInnerXml, bComplexObject, bWithClosingTag)
        End Function

        Public Shared Function getXmlStringFromObjectType(ByVal type As Type, ByVal oToXml As Object, Optional ByVal alChildren As ArrayList = Nothing, Optional ByVal alDetails As ArrayList = Nothing, Optional ByVal strInnerXml As String = Nothing, Optional ByVal bComplexObject As Boolean = False, Optional ByVal bWithClosingTag As Boolean = True) As String
            Dim strTableName As String = getTableNameFromObjType(type)
            Return getXmlStringFromObjectType(type, oToXml, strTableName, alChildren, alDetails, strInnerXml, bComplexObject, bWithClosingTag)
        End Function

        Public Shared Function getXmlStringFromObjectType(ByVal type As Type, ByVal oToXml As Object, ByVal strTableName As String, Optional ByVal alChildren As ArrayList = Nothing, Optional ByVal alDetails As ArrayList = Nothing, Optional ByVal strInnerXml As String = Nothing, Optional ByVal bComplexObject As Boolean = False, Optional ByVal bWithClosingTag As Boolean = True) As String

            ' The result starts with a line break, so each object opens on a new line.
            Dim strRet As String = System.Environment.NewLine
            Dim strChild As String = String.Empty
            Dim strChildEnum As System.Collections.IEnumerator = Nothing
            Dim strDetailEnum As System.Collections.IEnumerator = Nothing
            ' A Nothing object produces no tags at all, even when children or inner XML are given.
            If oToXml Is Nothing Then Return ""

            strRet &= getXmlStringFromObjType(type, oToXml, strTableName, bComplexObject)
            ' Output order is: opening tag, strInnerXml, children, details, closing tag.
            If Not strInnerXml Is Nothing Then strRet &= strInnerXml
            If Not alChildren Is Nothing AndAlso alChildren.Count > 0 Then
                Try
                    strChildEnum = alChildren.GetEnumerator
                    While strChildEnum.MoveNext()
                        ' Every child and detail must implement ISerializationInterface; anything
                        ' else raises InvalidCastException.
                        strChild = DirectCast(strChildEnum.Current, ISerializationInterface).toXML
                        strRet &= strChild
                    End While
                Finally
                    If TypeOf strChildEnum Is IDisposable Then
                        TryCast(strChildEnum, IDisposable).Dispose()
                    End If
                End Try

            End If
            If Not alDetails Is Nothing AndAlso alDetails.Count > 0 Then
                Try
                    strDetailEnum = alDetails.GetEnumerator
                    While strDetailEnum.MoveNext()
                        strChild = DirectCast(strDetailEnum.Current, ISerializationInterface).toXML
                        strRet &= strChild
                    End While
                Finally
                    If TypeOf strDetailEnum Is IDisposable Then
                        TryCast(strDetailEnum, IDisposable).Dispose()
                    End If
                End Try

            End If


            ' With bWithClosingTag False the element stays open. The caller must then append
            ' getClosingTag(strTableName) after adding more content.
            If bWithClosingTag Then strRet &= getClosingTag(strTableName)

            getXmlStringFromObjectType = strRet

        End Function

        ''' <summary>
        ''' U supplies the referenced table name through its class descriptor; T is the type whose
        ''' FK fields are searched.
        ''' </summary>
        Private Shared Function getFKFieldDescriptorFKAttribute(Of T, U)(ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType) As clsFieldDescriptorFKAttribute
            Return getFKFieldDescriptorFKAttribute(Of T)(getTableNameFromObjType(GetType(U)), argRelationType)
        End Function

        Private Shared Function getFKFieldDescriptorFKAttribute(Of T)(ByVal strTableName As String, ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType) As clsFieldDescriptorFKAttribute
            Return getFKFieldDescriptorFKAttribute(GetType(T), strTableName, argRelationType)
        End Function

        ''' <summary>
        ''' FK descriptors are read only from Shared non-public fields; instance and public fields
        ''' are ignored. The first descriptor whose scope is ANY or XML, whose relation type equals
        ''' argRelationType and whose table name equals strTableName ignoring case is returned.
        ''' Otherwise the result is Nothing.
        ''' </summary>
        Private Shared Function getFKFieldDescriptorFKAttribute(ByVal oTypeT As Type, ByVal strTableName As String, ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType) As clsFieldDescriptorFKAttribute
            Dim mFieldsT As System.Reflection.FieldInfo() = oTypeT.GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
            Dim bFound As Boolean = False
            Dim oFKFieldDescriptor As clsFieldDescriptorFKAttribute
            Dim oRetFKFieldDescriptor As clsFieldDescriptorFKAttribute = Nothing
            For Each oFieldInfo As System.Reflection.FieldInfo In mFieldsT
                Dim arrFieldAttributes As Object() = oFieldInfo.GetCustomAttributes(GetType(clsFieldDescriptorFKAttribute), False)
                For Each oFieldAttr As Object In arrFieldAttributes
                    If TypeOf oFieldAttr Is clsFieldDescriptorFKAttribute Then
                        oFKFieldDescriptor = DirectCast(oFieldAttr, clsFieldDescriptorFKAttribute)
                        If oFKFieldDescriptor.Scope = clsFieldDescriptorFKAttribute.enScope.ANY Or oFKFieldDescriptor.Scope = clsFieldDescriptorFKAttribute.enScope.XML Then
                            If oFKFieldDescriptor.RelationType = argRelationType Then
                                If strTableName.ToUpper = oFKFieldDescriptor.TableName.ToString.ToUpper Then
                                    oRetFKFieldDescriptor = oFKFieldDescriptor
                                    bFound = True
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next
                If bFound Then
                    Exit For
                End If
            Next
            Return oRetFKFieldDescriptor
        End Function

        ''' <summary>
        ''' Liest alle Objekte ein mit dem Kriterium, dass nur Objekte eingelesen werden, deren Foreign keys einen passenden Eintrag haben
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <param name="bComplexParent">ISt das Elternelement komplex oder hat es Attribute?</param>
        ''' <param name="bComplexObjects">Ist das relevante Element wieder ein Element</param>
        ''' <param name="oXmlDoc">Das XML Dokument</param>
        ''' <param name="bHierarchicalFKRelations"></param>
        ''' <param name="alWhereClauseObj"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getObjectsFromXml(Of T As New)(ByVal bComplexParent As Boolean, ByVal bComplexObjects As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ByVal bHierarchicalFKRelations As Boolean, ByVal alWhereClauseObj As ArrayList, ByVal ParamArray argRelationTypes As clsFieldDescriptorFKAttribute.enRelationType()) As System.Collections.Generic.List(Of T)
            Dim arrRet As New List(Of T)
            Dim tReferencedClassType As Type = Nothing
            Dim tClassType As Type = GetType(T)
            Dim strReferencedTableName As String = String.Empty
            Dim strTableName As String = getTableNameFromObjType(tClassType)
            Dim strValue As String = ""
            Dim oObjectValue As Object
            Dim oXmlNode As Xml.XmlNode = Nothing
            Dim oXmlNodeNew As Xml.XmlNode
            Dim bParentBased As Boolean = True
            Dim oProperty As Reflection.PropertyInfo = Nothing
            Dim oPropVal As Object
            Dim i As Integer = 0
            Dim oFKFieldDescriptor As clsFieldDescriptorFKAttribute
            Dim strKey As String = "ID"
            Dim strForeignKey As String = ""
            Dim bRelationTypeAvailable As Boolean = False
            Dim htParentRelationKey As New Dictionary(Of Object, KeyValuePair(Of clsFieldDescriptorFKAttribute.enRelationType, KeyValuePair(Of String, Object)))


            ' alWhereClauseObj lists the path objects from the root downwards and must not be
            ' Nothing. argRelationTypes is matched to it by index, so entries beyond its length
            ' keep DefaultRelation.
            For i = 0 To alWhereClauseObj.Count - 1
                oObjectValue = alWhereClauseObj(i)
                tReferencedClassType = oObjectValue.GetType
                'Keine Relation ausgegeben, so wird DefaultRelation benutzt
                Dim oRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation
                If Not argRelationTypes Is Nothing AndAlso argRelationTypes.GetLength(0) > i Then
                    oRelationType = argRelationTypes(i)
                    If oRelationType <> clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation Then
                        'Es wurde eine nicht standard relation verwendet
                        'der Index muss dann später noch manipuliert werden
                        bRelationTypeAvailable = True
                    End If

                End If
                strReferencedTableName = getTableNameFromObjType(tReferencedClassType)

                'Der Foreign key muss beim Secondary verglichen werden
                If bHierarchicalFKRelations Then
                    'Bei zwei Objekten die Attributsbeziehung kumulliert bestimmen
                    If i = 0 Then
                        'Der erste ist ein Abschlussobjekt des Baumes, also keine secondary
                        oFKFieldDescriptor = Nothing
                    ElseIf i = alWhereClauseObj.Count - 1 Then
                        'Das ist das letzte Element des Baumes
                        oFKFieldDescriptor = getFKFieldDescriptorFKAttribute(Of T)(strReferencedTableName, oRelationType)
                    Else
                        'Ein Zwischenknoten auf dem Weg nach unten, also soll eine Prüfung der Element zueinander passieren
                        oFKFieldDescriptor = getFKFieldDescriptorFKAttribute(tReferencedClassType, strValue, oRelationType)
                    End If
                    ' strValue carries this table name into the next pass. An intermediate
                    ' object's class must declare an FK descriptor to the table of the object
                    ' before it, and T must declare one to the table of the last object.
                    strValue = strReferencedTableName
                Else
                    'Bei nur statischer Beziehung zum Elternobjekt nur die verglichen, die nicht statische Referenz haben
                    oFKFieldDescriptor = getFKFieldDescriptorFKAttribute(Of T)(strReferencedTableName, oRelationType)
                End If



                ' And binds tighter than OrElse, so this reads (hierarchical And i = 0) OrElse
                ' descriptor found. In hierarchical mode the first where object is always located;
                ' every other object is located only when an FK descriptor links it.
                If bHierarchicalFKRelations And i = 0 OrElse Not oFKFieldDescriptor Is Nothing Then
                    If Not oFKFieldDescriptor Is Nothing Then
                        strKey = oFKFieldDescriptor.Key
                        strForeignKey = oFKFieldDescriptor.Foreignkey.ToString
                    Else
                        ' Without a descriptor, the root is looked up through its "ID" field.
                        strKey = "ID"
                        strForeignKey = "ID"
                    End If

                    'Bei der ersten oder bei zwei Objekten der Beziehung
                    'ansonsten findet ein Fraktal statt
                    oProperty = getPropertyInfo(strKey, tReferencedClassType)
                    ' The where object needs a property whose descriptor FieldName equals strKey,
                    ' and that property must hold a value, because its ToString is taken here.
                    oPropVal = oProperty.GetValue(oObjectValue, Nothing).ToString()

                    If bParentBased Then
                        ' The root is searched in the whole document, always in attribute form
                        ' whatever bComplexParent says; see getParentXmlObject.
                        oXmlNode = getParentXmlObject(oXmlDoc, oObjectValue, strKey)
                    Else
                        ' Later path objects are searched only among the children of the node
                        ' found in the previous step. Each one must therefore sit directly under
                        ' its predecessor in the XML.
                        oXmlNodeNew = getXmlNode(oXmlDoc, strReferencedTableName, bComplexParent, oProperty, oPropVal, oXmlNode.ChildNodes)
                        If Not oXmlNodeNew Is Nothing Then
                            oXmlNode = oXmlNodeNew
                            If oFKFieldDescriptor.ImplicitRelation = False Then
                                If Not htParentRelationKey.ContainsKey(oObjectValue) Then
                                    ' Only explicit relations are recorded for the filter below.
                                    ' ContainsKey stops a where object that appears twice from
                                    ' raising a duplicate key error.
                                    htParentRelationKey.Add(oObjectValue, New KeyValuePair(Of clsFieldDescriptorFKAttribute.enRelationType, KeyValuePair(Of String, Object))(oRelationType, New KeyValuePair(Of String, Object)(strForeignKey, oPropVal)))
                                End If
                            End If
                        Else
                            'Kann nicht fortgefahren werden
                            Return Nothing
                        End If
                    End If

                    ' A path step that cannot be found returns Nothing, not an empty list, and
                    ' callers have to test for Nothing. This also applies to the branch above when
                    ' a child step is missing.
                    If oXmlNode Is Nothing Then
                        'Rein physikalisch muss abgebrochen werden. Wahrscheinlich: XML Dokument stimmt nicht
                        Return Nothing
                    End If
                    'Root Objekt muss das einzige bleiben
                    bParentBased = False
                    'Alle Objekte dazwischen(secondary) sind keine Wurzel mehr, auch wenn sie vorhanden sind. Die Wurzel ist das Parameterset
                    If Not oFKFieldDescriptor Is Nothing Then
                        If oFKFieldDescriptor.ImplicitRelation = False Then
                            If Not htParentRelationKey.ContainsKey(oObjectValue) Then
                                htParentRelationKey.Add(oObjectValue, New KeyValuePair(Of clsFieldDescriptorFKAttribute.enRelationType, KeyValuePair(Of String, Object))(oRelationType, New KeyValuePair(Of String, Object)(strForeignKey, oPropVal)))
                            End If
                        End If
                    End If
                End If
            Next

            ' Only direct children of the last located node that carry T's table name, compared
            ' case-insensitively, become candidates. All other child nodes are skipped.
            If oXmlNode Is Nothing Then Return arrRet
            For Each oRootChildNode As Xml.XmlNode In oXmlNode.ChildNodes
                If oRootChildNode.Name.ToUpper = strTableName.ToUpper Then
                    Dim oNewAbstractImplementationClass As T = initObject(Of T)(oRootChildNode, bComplexObjects)
                    If Not oNewAbstractImplementationClass Is Nothing Then

                        ' When every relation type was DefaultRelation, no FK values are compared
                        ' and every matching child is returned.
                        If Not bRelationTypeAvailable Then
                            'Standard Auswertung ohne zusätzliche Optionen nur AND
                            arrRet.Add(oNewAbstractImplementationClass)
                        Else
                            Dim oEnum As System.Collections.Generic.Dictionary(Of Object, System.Collections.Generic.KeyValuePair(Of clsFieldDescriptorFKAttribute.enRelationType, System.Collections.Generic.KeyValuePair(Of String, Object))).Enumerator

                            Dim tRootClassType As Type = tClassType
                            Dim arrProperties As Reflection.PropertyInfo() = tRootClassType.GetProperties()
                            Dim bValid As Boolean = True

                            'Alle Attribute prüfen
                            oEnum = htParentRelationKey.GetEnumerator
                            ' A candidate is kept only if it matches every recorded relation.
                            ' Example: a recorded entry FK_ParentID = "7" keeps a child whose
                            ' property with FieldName FK_ParentID reads "7" and drops one reading
                            ' "8". A recorded FK name that no property of T carries is not checked
                            ' at all.
                            Do While oEnum.MoveNext
                                Dim knkey As KeyValuePair(Of Object, KeyValuePair(Of clsFieldDescriptorFKAttribute.enRelationType, KeyValuePair(Of String, Object))) = oEnum.Current
                                Dim oRelType As clsFieldDescriptorFKAttribute.enRelationType = knkey.Value.Key
                                Dim strFKAttribute As String = knkey.Value.Value.Key.ToString
                                Dim strFKValue As String = knkey.Value.Value.Value.ToString


                                For Each oRootProperty As Reflection.PropertyInfo In arrProperties
                                    Dim arrAttributes As Object() = oRootProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                                    For Each oAttr As Object In arrAttributes
                                        If TypeOf oAttr Is clsFieldDescriptorAttribute Then
                                            If DirectCast(oAttr, clsFieldDescriptorAttribute).FieldName.ToUpper = strFKAttribute.ToUpper Then
                                                oPropVal = oRootProperty.GetValue(oNewAbstractImplementationClass, Nothing).ToString()
                                                ' Values are compared as their ToString forms,
                                                ' case-sensitively.
                                                If strFKValue <> CStr(oPropVal) Then
                                                    bValid = False
                                                    Exit For
                                                End If
                                            End If
                                        End If
                                    Next
                                    If Not bValid Then
                                        'Kann nicht fortgefahren werden
                                        Exit For
                                    End If


                                Next
                                If Not bValid Then
                                    'Kann nicht fortgefahren werden
                                    Exit Do
                                End If
                            Loop
                            If bValid Then
                                'Standard Auswertung ohne zusätzliche Optionen nur AND
                                arrRet.Add(oNewAbstractImplementationClass)
                            End If

                        End If
                    End If
                End If
            Next

            Return arrRet
        End Function

        ''' <summary>
        ''' Schnittstelle um auch komplexe Phantomobjekte im XML File zu bedienen.
        ''' So kann ein Element eine Liste von Kinddaten aufnehmen bei denen das 
        ''' Kind keinen Eigenwert hat (z. Bsp. Firmwares).
        ''' Die Subelemente sind auch nur dann verfügbar, wenn es als Kind dieses
        ''' Elternkindes referenziert ist.
        ''' Das bedeutet: 
        ''' 
        ''' Parent mit Kind 1
        ''' Andere Parent mit Kind 1 
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <param name="oWhereObj"></param>
        ''' <param name="strKey"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function getParentXmlObject(ByVal oXmlDoc As Xml.XmlDocument, ByVal oWhereObj As Object, ByVal strKey As String) As Xml.XmlNode
            Dim intNodeList As Xml.XmlNode = Nothing
            Dim tType As Type = oWhereObj.GetType()
            Dim oValue As Object = Nothing
            Dim bFound As Boolean = False
            Dim oProperties As System.Reflection.PropertyInfo() = tType.GetProperties()
            Dim strTableName As String = String.Empty
            ' The node is searched by the where object's own table name and by the property whose
            ' descriptor FieldName equals strKey. Nothing comes back when no such property or node
            ' exists.
            strTableName = getTableNameFromObjType(tType)
            For Each oProperty As System.Reflection.PropertyInfo In oProperties
                Dim arrAttributes As Object() = oProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                For Each oAttr As Object In arrAttributes
                    'Muss bereichsmäßig komplett in einer Schleife durchlaufen werden
                    If TypeOf oAttr Is clsFieldDescriptorAttribute Then
                        'Prüfen auf dem passenden Typ und DB-Column Name
                        If DirectCast(oAttr, clsFieldDescriptorAttribute).FieldName.ToUpper = strKey.ToUpper Then
                            oValue = oProperty.GetValue(oWhereObj, Nothing).ToString()
                            intNodeList = getXmlNode(oXmlDoc, strTableName, False, oProperty, oValue)
                            bFound = True
                            Exit For
                        End If
                    End If
                Next
                If bFound Then
                    Exit For
                End If
            Next
            Return intNodeList
        End Function

        Public Function getObjectsFromXml(Of T As New)(ByVal oXmlDoc As Xml.XmlDocument, Optional ByVal strParentNode As String = "", Optional ByVal bComplexObject As Boolean = False) As System.Collections.Generic.List(Of T)
            Dim oTypeT As Type = GetType(T)

            Dim arrRet As System.Collections.Generic.List(Of T)
            Dim strNodeName As String = getTableNameFromObj(Of T)()
            ' Reads all elements named after T's table. With strParentNode they are selected
            ' through the absolute path of the first such parent; see getNodeList.
            Dim oNodeList As Xml.XmlNodeList = getNodeList(oXmlDoc, strNodeName, strParentNode)
            arrRet = New System.Collections.Generic.List(Of T)(oNodeList.Count)
            Dim oXmlNode As Xml.XmlNode
            Dim oEnum As System.Collections.IEnumerator = Nothing
            Try
                oEnum = oNodeList.GetEnumerator
                While oEnum.MoveNext
                    oXmlNode = DirectCast(oEnum.Current, Xml.XmlNode)
                    arrRet.Add(initObject(Of T)(oXmlNode, bComplexObject))
                End While
            Finally

                If TypeOf oEnum Is IDisposable Then
                    TryCast(oEnum, IDisposable).Dispose()
                End If
            End Try
            Return arrRet


        End Function

        ''' <summary>
        ''' Enumerating an XmlNode yields its child nodes, so this reads the same nodes as
        ''' getChildObjectsFromNode. A child whose name is not T's table name, including text or
        ''' comment nodes, adds the default of T (Nothing for a class) to the list.
        ''' </summary>
        Public Function getObjectsFromNodeList(Of T As New)(ByVal oNodeList As Xml.XmlNode, Optional ByVal bComplexObject As Boolean = False) As System.Collections.Generic.List(Of T)
            Dim arrRet As New System.Collections.Generic.List(Of T)
            Dim oEnum As System.Collections.IEnumerator = Nothing
            Dim oXmlNode As Xml.XmlNode

            Try
                oEnum = oNodeList.GetEnumerator
                While oEnum.MoveNext
                    oXmlNode = DirectCast(oEnum.Current, Xml.XmlNode)
                    arrRet.Add(initObject(Of T)(oXmlNode, bComplexObject))
                End While
            Finally

                If TypeOf oEnum Is IDisposable Then
                    TryCast(oEnum, IDisposable).Dispose()
                End If
            End Try
            Return arrRet
        End Function

        ''' <summary>
        ''' Every child node adds one entry. Children whose name is not T's table name add the
        ''' default of T.
        ''' </summary>
        Public Function getChildObjectsFromNode(Of T As New)(ByVal oNodeList As Xml.XmlNode, Optional ByVal bComplexObject As Boolean = False) As System.Collections.Generic.List(Of T)
            Dim arrRet As New System.Collections.Generic.List(Of T)
            Dim oEnum As System.Collections.IEnumerator = Nothing
            Dim oXmlNode As Xml.XmlNode

            Try
                oEnum = oNodeList.ChildNodes.GetEnumerator
                While oEnum.MoveNext
                    oXmlNode = DirectCast(oEnum.Current, Xml.XmlNode)
                    arrRet.Add(initObject(Of T)(oXmlNode, bComplexObject))
                End While
            Finally

                If TypeOf oEnum Is IDisposable Then
                    TryCast(oEnum, IDisposable).Dispose()
                End If
            End Try
            Return arrRet
        End Function


        ''' <summary>
        ''' Liest einfach alle Elemente aus dem XML aus, ohne weitere Kriterien
        ''' alle Elemente werden zurückgegeben;
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <typeparam name="U"></typeparam>
        ''' <param name="oXmlDoc"></param>
        ''' <param name="bComplexObject"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getObjectsFromXml(Of T As New, U As New)(ByVal oXmlDoc As Xml.XmlDocument, Optional ByVal bComplexObject As Boolean = False) As System.Collections.Generic.List(Of T)
            Dim arrRet As System.Collections.Generic.List(Of T)
            Dim strRootNode As String = ""
            Dim tClassType As Type = GetType(T)
            Dim strNodeName As String = getTableNameFromObj(Of T)()
            ' U supplies only the parent element name. All T elements on the path of the first U
            ' element are read.
            strRootNode = getTableNameFromObj(Of U)()

            Dim oNodeList As Xml.XmlNodeList = getNodeList(oXmlDoc, strNodeName, strRootNode)

            arrRet = New System.Collections.Generic.List(Of T)(oNodeList.Count)
            Dim oXmlNode As Xml.XmlNode
            Dim oEnum As System.Collections.IEnumerator = Nothing
            Try
                oEnum = oNodeList.GetEnumerator
                While oEnum.MoveNext
                    oXmlNode = DirectCast(oEnum.Current, Xml.XmlNode)
                    arrRet.Add(initObject(Of T)(oXmlNode, bComplexObject))
                End While
            Finally

                If TypeOf oEnum Is IDisposable Then
                    TryCast(oEnum, IDisposable).Dispose()
                End If
            End Try

            Return arrRet
        End Function

        ''' <summary>
        ''' Schnittstelle zum Auslesen aus dem XML bei dem der Primärschlüssel in seinem gegebenen Wert vorliegt.
        ''' z.Bsp.: X ist immer =Y
        '''         A ist immer = B
        '''Kinder haben das Element eins hexer
        ''' </summary>
        ''' <typeparam name="T"></typeparam>
        ''' <typeparam name="U"></typeparam>
        ''' <param name="oXmlDoc"></param>
        ''' <param name="oWhereIDClauseObj"></param>
        ''' <param name="bComplexObject"></param>
        ''' <param name="bComplexParent"></param>
        ''' <param name="argRelationType"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function getObjectsFromXml(Of T As New, U)(ByVal oXmlDoc As Xml.XmlDocument, ByVal oWhereIDClauseObj As U, ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
            Dim arrRet As New System.Collections.Generic.List(Of T)
            Dim tClassType As Type = GetType(T)
            Dim tRootClassType As Type = GetType(U)

            Dim bWhereClauseIsDBNull As Boolean = IsDBNull(oWhereIDClauseObj)
            Dim strTableName As String = getTableNameFromObj(Of T)()
            Dim strValue As Object
            Dim strRootNodeName As String = getTableNameFromObjType(tRootClassType)
            Dim tProperties As Reflection.PropertyInfo() = tRootClassType.GetProperties
            Dim bParentBased As Boolean = False
            Dim oParentProperty As Reflection.PropertyInfo
            Dim oXmlNode As Xml.XmlNode = Nothing
            Dim arrFields As System.Reflection.FieldInfo() = tClassType.GetFields(Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
            Dim oFieldT As System.Reflection.FieldInfo
            Dim bFound As Boolean = False
            Dim oFKFieldDescriptor As clsFieldDescriptorFKAttribute
            Dim strKey As String = "ID"
            Dim strForeignKey As String = ""
            Dim oPropVal As Object = Nothing


            ' Looks on T's Shared non-public fields for the FK descriptor that points to U's table
            ' with the requested relation type. Its Key names U's key field, and its Foreignkey
            ' names T's field that holds that value.
            For Each oFieldT In arrFields
                Dim arrFieldAttributes As Object() = oFieldT.GetCustomAttributes(GetType(clsFieldDescriptorFKAttribute), False)
                For Each oFieldAttr As Object In arrFieldAttributes
                    If TypeOf oFieldAttr Is clsFieldDescriptorFKAttribute Then
                        oFKFieldDescriptor = DirectCast(oFieldAttr, clsFieldDescriptorFKAttribute)
                        If oFKFieldDescriptor.Scope = clsFieldDescriptorFKAttribute.enScope.ANY Or oFKFieldDescriptor.Scope = clsFieldDescriptorFKAttribute.enScope.XML Then
                            If oFKFieldDescriptor.RelationType = argRelationType Then

                                If getTableNameFromObjType(tRootClassType).ToUpper = oFKFieldDescriptor.TableName.ToString.ToUpper Then
                                    strKey = oFKFieldDescriptor.Key.ToString
                                    strForeignKey = oFKFieldDescriptor.Foreignkey.ToString

                                    'Damit stehen alle Schlüsselinformationen bereit
                                    For Each oRootProperty As Reflection.PropertyInfo In tProperties
                                        Dim arrAttributes As Object() = oRootProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                                        For Each oAttr As Object In arrAttributes


                                            'Muss bereichsmäßig komplett in einer Schleife durchlaufen werden
                                            If TypeOf oAttr Is clsFieldDescriptorAttribute Then
                                                'Prüfen auf dem passenden Typ und DB-Column Name
                                                If DirectCast(oAttr, clsFieldDescriptorAttribute).FieldName.ToUpper = strKey.ToUpper Then
                                                    strValue = oRootProperty.GetValue(oWhereIDClauseObj, Nothing).ToString()
                                                    oPropVal = strValue
                                                    oParentProperty = oRootProperty
                                                    ' U's node is located by the key value through U's
                                                    ' key property; see getXmlNode.
                                                    oXmlNode = getXmlNode(oXmlDoc, strRootNodeName, bComplexParent, oRootProperty, strValue)
                                                    ' An implicit relation switches the filtering below
                                                    ' off, so every T child of that node is returned.
                                                    If oFKFieldDescriptor.ImplicitRelation Then
                                                        argRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation
                                                    End If
                                                    bFound = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                        If bFound Then
                                            Exit For
                                        End If

                                    Next
                                    'Das eine Feld und den Fremdschlüsselname, damit gefunden wurde kann abgebrochen werden
                                    bParentBased = True
                                End If

                            End If
                        End If
                    End If
                Next
                ' Only the first matching descriptor is used.
                If bParentBased Then Exit For
            Next

            ' When no descriptor or no U node was found, oXmlNode is Nothing and the result is
            ' an empty list.
            If oXmlNode Is Nothing Then Return arrRet

            Try
                ' Any NullReferenceException inside the loop ends it, keeping only the
                ' objects collected so far.
                For Each oNode As Xml.XmlNode In oXmlNode.ChildNodes

                    Dim oNewT As T = initObject(Of T)(oNode, bComplexObject)

                    If Not oNewT Is Nothing Then
                        'Hier muss über alle Field attributes gelaufen werden
                        'SUchen ob das Feld Primärschlüssel ist
                        If argRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation Then
                            arrRet.Add(oNewT)
                        Else
                            Dim oClassProperties As Reflection.PropertyInfo() = tClassType.GetProperties()
                            Dim bBreak As Boolean = False
                            For Each oClassproperty As Reflection.PropertyInfo In oClassProperties
                                Dim arrClassFieldAttributes As Object() = oClassproperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                                For Each oClassFieldAttr As Object In arrClassFieldAttributes
                                    If TypeOf oClassFieldAttr Is clsFieldDescriptorAttribute Then
                                        If DirectCast(oClassFieldAttr, clsFieldDescriptorAttribute).FieldName.ToUpper = strForeignKey.ToUpper Then
                                            Dim oChildFKValue As Object = oClassproperty.GetValue(oNewT, Nothing)
                                            If oChildFKValue Is Nothing Then Exit For
                                            strValue = oChildFKValue.ToString
                                            ' A child is kept only if T's Foreignkey field, as a
                                            ' string, equals the U key value exactly. A parent key
                                            ' "7" keeps a child whose foreign key field reads "7".
                                            If Not oPropVal Is Nothing AndAlso CStr(oPropVal) = CStr(strValue) Then
                                                arrRet.Add(oNewT)
                                                bBreak = True
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                                If bBreak Then Exit For
                            Next
                        End If


                    End If
                Next
            Catch ex As System.NullReferenceException
                'Hier fliegt eine Referenzexception wenn das Kind nicht vorhanden ist. Aber dann ist das Ergebnis leer                
            End Try
            Return arrRet
        End Function

        Private Shared Function getValueFromComplexXmlObject(ByVal oNode As Xml.XmlNode, ByVal strAttrName As String, ByVal bComplexObject As Boolean) As Object
            Dim oEnum As System.Collections.IEnumerator = Nothing
            Dim oValue As Object = Nothing
            Try

                oEnum = oNode.ChildNodes.GetEnumerator
                While oEnum.MoveNext
                    Dim oXmlChildNode As Xml.XmlNode = DirectCast(oEnum.Current, Xml.XmlNode)
                    ' Child names compare case-sensitively and the first match wins. Nothing means
                    ' there is no such child, whereas an empty child element gives an empty
                    ' string, which the caller converts instead of falling back to DefaultValue.
                    If oXmlChildNode.Name = strAttrName Then
                        oValue = oXmlChildNode.InnerText
                        Exit While
                    End If
                End While
            Finally

                If TypeOf oEnum Is IDisposable Then
                    TryCast(oEnum, IDisposable).Dispose()
                End If
            End Try
            Return oValue
        End Function

        Private Shared Function getObjectFromType(ByVal oDescriptor As clsFieldDescriptorAttribute, ByVal strValue As String) As Object
            Dim oRet As Object = Nothing

            ' Types not listed here, such as Nullable(Of Date), Single or enums, give Nothing.
            Dim oType As Type = oDescriptor.FieldType
            If oType Is GetType(String) Then
                oRet = New String(CType(clsConvert.convertObjectToLocalCulture(strValue, oType), Char()))
            ElseIf oType Is GetType(Decimal) Or oType Is GetType(Nullable(Of Decimal)) Then
                oRet = CDec(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(Boolean) Or oType Is GetType(Nullable(Of Boolean)) Then
                ' An unreadable Boolean becomes False instead of raising an error.
                Try

                    oRet = CBool(clsConvert.convertObjectToLocalCulture(strValue, oType))


                Catch ex As Exception
                    oRet = False
                End Try
            ElseIf oType Is GetType(Int32) Or oType Is GetType(Nullable(Of Int32)) Then
                ' The numeric branches have no handler. A value that does not convert or does not
                ' fit, for example one above 255 for a Byte, raises its exception to the caller.
                oRet = CInt(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(Byte) Or oType Is GetType(Nullable(Of Byte)) Then
                oRet = CByte(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(Double) Or oType Is GetType(Nullable(Of Double)) Then
                oRet = CDbl(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(System.Int16) Or oType Is GetType(Nullable(Of Int16)) Then
                oRet = CShort(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(System.UInt16) Or oType Is GetType(Nullable(Of UInt16)) Then
                oRet = CUShort(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(System.UInt32) Or oType Is GetType(Nullable(Of UInt32)) Then
                oRet = CUInt(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(Char) Or oType Is GetType(Nullable(Of Char)) Then
                oRet = CChar(clsConvert.convertObjectToLocalCulture(strValue, oType))
            ElseIf oType Is GetType(Int64) Or oType Is GetType(Nullable(Of Int64)) Then
                oRet = CLng(clsConvert.convertObjectToLocalCulture(strValue, oType))

            ElseIf oType Is GetType(System.UInt64) Or oType Is GetType(Nullable(Of UInt64)) Then
                oRet = CULng(clsConvert.convertObjectToLocalCulture(strValue, oType))

            ElseIf oType Is GetType(Date) Then
                ' An unreadable date becomes the current time.
                Try

                    oRet = CDate(clsConvert.convertObjectToLocalCulture(strValue, oType))


                Catch ex As Exception
                    oRet = Now
                End Try

            ElseIf oType Is GetType(Byte()) Then
                ' Byte arrays are stored as Base64 and do not go through clsConvert. Invalid
                ' Base64 gives an empty array.
                Try
                    oRet = System.Convert.FromBase64String(strValue)
                Catch ex As Exception
                    oRet = New Byte() {}
                End Try

            End If
            Return oRet
        End Function

        Private Shared Function getObjectFromType2(ByVal oDescriptor As clsFieldDescriptorAttribute, ByVal strValue As String) As Object
            Dim oRet As Object = Nothing

            ' Unlike getObjectFromType, this uses plain VB conversions in the current culture for
            ' every type except dates, which go through the German date conversion. It has no
            ' Byte() branch.
            Dim oType As Type = oDescriptor.FieldType
            If oType Is GetType(String) Then
                oRet = New String(CType(strValue, Char()))
            ElseIf oType Is GetType(Decimal) Or oType Is GetType(Nullable(Of Decimal)) Then
                oRet = CDec(strValue)
            ElseIf oType Is GetType(Boolean) Or oType Is GetType(Nullable(Of Boolean)) Then
                oRet = CBool(strValue)
            ElseIf oType Is GetType(Int32) Or oType Is GetType(Nullable(Of Int32)) Then
                oRet = CInt(strValue)
            ElseIf oType Is GetType(Byte) Or oType Is GetType(Nullable(Of Byte)) Then
                oRet = CByte(strValue)
            ElseIf oType Is GetType(Double) Or oType Is GetType(Nullable(Of Double)) Then
                oRet = CDbl(strValue)
            ElseIf oType Is GetType(System.Int16) Or oType Is GetType(Nullable(Of Int16)) Then
                oRet = CShort(strValue)
            ElseIf oType Is GetType(System.UInt16) Or oType Is GetType(Nullable(Of UInt16)) Then
                oRet = CUShort(strValue)
            ElseIf oType Is GetType(System.UInt32) Or oType Is GetType(Nullable(Of UInt32)) Then
                oRet = CUInt(strValue)
            ElseIf oType Is GetType(Char) Or oType Is GetType(Nullable(Of Char)) Then
                oRet = CChar(strValue)
            ElseIf oType Is GetType(Int64) Or oType Is GetType(Nullable(Of Int64)) Then
                oRet = CLng(strValue)
            ElseIf oType Is GetType(System.UInt64) Or oType Is GetType(Nullable(Of UInt64)) Then
                oRet = CULng(strValue)
            ElseIf oType Is GetType(Date) Then

                Try

                    oRet = CDate(clsConvert.convertGermanDateTimeToLocalCulture(strValue, False, True))

                Catch ex As Exception
                    oRet = Now
                End Try

            End If
            Return oRet
        End Function

        Public Shared Sub writeXmlToFile(ByRef strXml As String, ByRef strFilePath As String)


            ' File.CreateText creates the file or overwrites an existing one, writing UTF-8
            ' without a byte order mark.
            Dim tw As System.IO.StreamWriter
            '#######################################################################
            '
            ' Daten in Datei Speichern
            '
            '#######################################################################
            tw = System.IO.File.CreateText(strFilePath)
            tw.Write(strXml)
            tw.Flush()
            tw.Close()

        End Sub


        Public Shared Function getEpromImage(ByVal oXmlDoc As Xml.XmlDocument, ByVal strNodeName As String, Optional ByVal strParentNode As String = "") As Byte()
            Dim strValue As String = String.Empty

            Dim oNodeList As Xml.XmlNodeList = getNodeList(oXmlDoc, strNodeName, strParentNode)
            If oNodeList Is Nothing Then Return Nothing

            ' Only the first matching node is read.
            Dim oqNode As Xml.XmlNode = oNodeList.Item(0)
            If oqNode Is Nothing Then Return Nothing

            ' Invalid Base64 raises FormatException here, unlike getObjectFromType, which falls
            ' back to an empty array.
            Return System.Convert.FromBase64String(oqNode.InnerText)

        End Function

        Public Shared Function getNodeList(ByVal oXmlDoc As Xml.XmlDocument, ByVal strNodeName As String, Optional ByVal strParentNode As String = "", Optional ByVal strXpath As String = Nothing) As Xml.XmlNodeList
            Dim docNode As Xml.XmlDocument = oXmlDoc
            Dim tn As Xml.XmlNodeList
            If Not strParentNode Is Nothing AndAlso strParentNode <> "" Then
                ' The parent element must exist. Only the first element named strParentNode is
                ' used, and a missing one leaves Nothing here.
                Dim PCGroupXmlNode As Xml.XmlNode = docNode.GetElementsByTagName(strParentNode).Item(0)
                tn = PCGroupXmlNode.ChildNodes
                If strXpath Is Nothing Then
                    strXpath = getXPathFromXmlNode(PCGroupXmlNode, strNodeName, String.Empty)
                End If

                ' The XPath is absolute, from the document root. SelectNodes therefore returns
                ' every node on that path anywhere in the document, including nodes under later
                ' elements with the same parent name and path, not only the children of this first
                ' parent.
                tn = PCGroupXmlNode.SelectNodes(strXpath)

            Else
                ' Without a parent, all elements with this name at any depth are returned, in
                ' document order. GetElementsByTagName matches the name case-sensitively.
                tn = docNode.GetElementsByTagName(strNodeName)
            End If

            Return tn
        End Function

        ''' <summary>
        ''' Builds an absolute path by walking up to the document. For
        ''' &lt;A&gt;&lt;B&gt;&lt;C/&gt;&lt;/B&gt;&lt;/A&gt;, called with node B, "C" and "", the
        ''' first pass gives "/B/C". The second pass prepends "/A", and A's parent is the document,
        ''' so "/A/B/C" is returned.
        ''' </summary>
        Public Shared Function getXPathFromXmlNode(ByVal oParentNode As Xml.XmlNode, ByVal strNodeName As String, strXPath As String) As String
            Dim tn As Xml.XmlNode
            tn = oParentNode.ParentNode
            ' Only the first call passes a node name. The recursive calls pass String.Empty, so
            ' they prepend ancestor names only.
            If strNodeName <> String.Empty Then
                strXPath &= "/" & oParentNode.Name & "/" & strNodeName
            End If

            ' The node must belong to an XmlDocument, because the walk ends only at the
            ' "#document" node.
            If tn.Name = "#document" Then
                Return strXPath
            Else
                If Not tn Is Nothing Then
                    strXPath = "/" & tn.Name & strXPath
                    strXPath = getXPathFromXmlNode(tn, String.Empty, strXPath)
                End If
                Return strXPath
            End If

        End Function

        ''' <summary>
        ''' Diese Funktion sucht unter den Knoten den ersten Knoten, dessen
        ''' Eigenschaft dem übergebenen Wert entspricht.
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <param name="strNodename"></param>
        ''' <param name="bComplex"></param>
        ''' <param name="oProperty"></param>
        ''' <param name="obj"></param>
        ''' <param name="oNodeList"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Shared Function getXmlNode(ByVal oXmlDoc As Xml.XmlDocument, ByVal strNodename As String, ByVal bComplex As Boolean, ByVal oProperty As System.Reflection.PropertyInfo, ByVal obj As Object, Optional ByVal oNodeList As Xml.XmlNodeList = Nothing) As Xml.XmlNode

            Dim node As Xml.XmlNode


            Dim nodes As Xml.XmlNodeList
            ' A given oNodeList limits the search to that list; the hierarchical reader passes the
            ' children of the previous node. Without it, every element named strNodename in the
            ' document is searched.
            If Not oNodeList Is Nothing Then
                nodes = oNodeList
            Else
                nodes = getNodeList(oXmlDoc, strNodename)
            End If
            Dim oEnum As System.Collections.IEnumerator = Nothing
            Dim strFieldName As String = getFieldName(oProperty)
            Try
                oEnum = nodes.GetEnumerator
                Dim oChildEnum As System.Collections.IEnumerator

                While oEnum.MoveNext
                    node = DirectCast(oEnum.Current, Xml.XmlNode)
                    Dim oAttr As Xml.XmlAttribute
                    ' In complex mode the node's own name is not compared; a node matches as soon
                    ' as one of its child elements carries the value.
                    If bComplex Then
                        Try

                            oChildEnum = node.ChildNodes.GetEnumerator
                            While oChildEnum.MoveNext
                                Dim oChildNode As Xml.XmlNode = DirectCast(oChildEnum.Current, Xml.XmlNode)
                                ' Complex mode looks the child element up by the CLR property
                                ' name, oProperty.Name, so the element has to carry the
                                ' property's name; attribute mode uses the descriptor's FieldName.
                                ' Names and values compare case-insensitively, so "abc" matches "ABC".
                                If oChildNode.Name.ToUpper = oProperty.Name.ToUpper Then
                                    If oChildNode.InnerText IsNot Nothing AndAlso oChildNode.InnerText.ToUpper = obj.ToString.ToUpper Then
                                        Return node
                                    End If
                                End If
                            End While
                        Finally

                            If TypeOf oChildEnum Is IDisposable Then
                                TryCast(oChildEnum, IDisposable).Dispose()
                            End If
                        End Try

                    Else
                        If node.Name.ToUpper = strNodename.ToUpper Then
                            ' The attribute indexer is case-sensitive and gives Nothing for a
                            ' missing attribute, so every node with this name must carry the
                            ' attribute.
                            oAttr = node.Attributes(strFieldName)
                            If oAttr.Name.ToUpper = strFieldName.ToUpper And oAttr.Value.ToUpper = obj.ToString.ToUpper Then
                                Return node
                            End If
                        End If


                    End If


                End While
            Finally

                If TypeOf oEnum Is IDisposable Then
                    TryCast(oEnum, IDisposable).Dispose()
                End If
            End Try
            Return Nothing

        End Function

        ''' <summary>
        ''' Methode kapselt einen Knoten in einen Umschliessenden Knoten
        ''' </summary>
        ''' <param name="strXmlNode">Der XML knoten der umrundet werden soll</param>
        ''' <param name="strEnvelop">Der Name des umrundeten Knotens</param>
        ''' <param name="bBoxIntoCData">Gibt an, ob das Node intern als CDATA abgepackt werden soll.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getBoxedXmlNode(ByVal strXmlNode As String, ByVal strEnvelop As String, Optional ByVal bBoxIntoCData As Boolean = False, Optional ByVal strAttributes As String = "") As String
            Dim strReturn As String = String.Empty

            ' strAttributes is written only in the CDATA form; the plain form ignores it. ("<a/>",
            ' "Env", True) gives <Env ><![CDATA[<a/>]]></Env>.
            If bBoxIntoCData Then
                strReturn = "<" & strEnvelop & " " & strAttributes & ">" & getCDataEncoded(strXmlNode) & "</" & strEnvelop & ">"
            Else
                strReturn = "<" & strEnvelop & ">" & strXmlNode & "</" & strEnvelop & ">"
            End If

            Return strReturn
        End Function

        Private Shared Function getFieldName(ByVal oProperty As System.Reflection.PropertyInfo) As String
            Dim arrAttributes As Object() = oProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
            If arrAttributes.Length > 0 Then Return DirectCast(arrAttributes(0), clsFieldDescriptorAttribute).FieldName
            Return oProperty.Name
        End Function

        ''' <summary>
        ''' Returns the first property whose descriptor FieldName equals strPropertyInfo ignoring
        ''' case, or Nothing.
        ''' </summary>
        Private Shared Function getPropertyInfo(ByVal strPropertyInfo As String, ByVal oType As Type) As System.Reflection.PropertyInfo
            Dim oRetPropertyInfo As System.Reflection.PropertyInfo = Nothing
            Dim tProperties As Reflection.PropertyInfo() = oType.GetProperties()
            Dim bBreak As Boolean = False

            For Each oRootProperty As Reflection.PropertyInfo In tProperties
                Dim arrAttributes As Object() = oRootProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                For Each oAttr As Object In arrAttributes


                    'Muss bereichsmäßig komplett in einer Schleife durchlaufen werden
                    If TypeOf oAttr Is clsFieldDescriptorAttribute Then
                        'Prüfen auf dem passenden Typ und DB-Column Name
                        If DirectCast(oAttr, clsFieldDescriptorAttribute).FieldName.ToUpper = strPropertyInfo.ToUpper Then
                            oRetPropertyInfo = oRootProperty
                            bBreak = True
                            Exit For
                        End If
                    End If
                Next
                If bBreak Then
                    Exit For
                End If
            Next


            Return oRetPropertyInfo
        End Function

        ''' <summary>
        ''' Returns the default of T (Nothing for a class) when the node name differs from T's table
        ''' name, ignoring case.
        ''' </summary>
        Public Function initObject(Of T As New)(ByVal oNode As Xml.XmlNode, Optional ByVal bComplexObject As Boolean = False) As T
            Dim strNodeName As String = getTableNameFromObj(Of T)()
            If oNode.Name.ToUpper <> strNodeName.ToUpper Then
                Return Nothing
            Else
                Return initObject(Of T)(oNode, strNodeName, bComplexObject)
            End If
        End Function

        Public Function initObject(Of T As New)(ByVal oNode As Xml.XmlNode, ByVal strObjectName As String, Optional ByVal bComplexObject As Boolean = False) As T
            'Hole den Type des Generischen Objektes
            Dim tGeneric As Type = GetType(T)
            Dim oRet As New T

            If oNode.Name.ToUpper <> strObjectName.ToUpper Then
                Return Nothing
            End If

            ' Only writable properties are filled. A descriptor on a read-only property is still
            ' written by getAttributeStringFromType but is never read back.
            Dim arrProperties As Reflection.PropertyInfo() = tGeneric.GetProperties().Where(Function(x) x.CanWrite()).ToArray

            For Each oProperty As Reflection.PropertyInfo In arrProperties
                Dim arrAttributes As Object() = oProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                If arrAttributes IsNot Nothing AndAlso arrAttributes.Count > 0 Then
                    ' When one property carries several descriptors, each one sets the value and
                    ' the last one wins.
                    For Each oAttr As Object In arrAttributes
                        'Muss bereichsmäßig komplett in einer Schleife durchlaufen werden
                        If TypeOf oAttr Is clsFieldDescriptorAttribute Then
                            'Prüfen auf dem passenden Typ und DB-Column Name
                            Dim oFieldAttr As clsFieldDescriptorAttribute = DirectCast(oAttr, clsFieldDescriptorAttribute)
                            ' The attribute, or in complex mode the child element, is looked up by
                            ' the descriptor's FieldName with exact case. When it is missing,
                            ' oFieldAttr.DefaultValue is set instead.
                            Dim oAttribute As System.Xml.XmlAttribute = oNode.Attributes(oFieldAttr.FieldName)
                            Dim strValue As Object
                            If bComplexObject Then
                                'Jetzt holen wir der Wert aus einem möglicherweise komplexen Objekt. Daher hier wieder cde´ingeschränkte Wertrückgabe
                                strValue = getValueFromComplexXmlObject(oNode, oFieldAttr.FieldName, True)

                                If strValue Is Nothing Then
                                    'Es ist kein Feld für qDBColumn vorhanden. Dann ist der Defaultwert in oFieldAttr.DefaultValue ein guter Wert. Hier müsste also was
                                    'nicht deklariertes passieren
                                    oProperty.SetValue(oRet, oFieldAttr.DefaultValue, Nothing)
                                Else
                                    'Erst den Typ feststellen und aus dem übergebenen Wert ein typisiertes Objekt machen
                                    strValue = getObjectFromType(oFieldAttr, CStr(strValue))
                                    oProperty.SetValue(oRet, strValue, Nothing)
                                End If
                            Else
                                If oAttribute Is Nothing Then
                                    'Es ist kein Feld für qDBColumn vorhanden. Dann ist der Defaultwert in oFieldAttr.DefaultValue ein guter Wert. Hier müsste also was
                                    'nicht deklariertes passieren
                                    oProperty.SetValue(oRet, oFieldAttr.DefaultValue, Nothing)
                                Else
                                    'Erst den Typ feststellen und aus dem übergebenen Wert ein typisiertes Objekt machen
                                    strValue = getObjectFromType(oFieldAttr, oAttribute.Value)
                                    oProperty.SetValue(oRet, strValue, Nothing)
                                End If
                            End If


                        End If
                    Next
                Else
                    ''##################################################################
                    '
                    ' Prüfung auf Sessiondata
                    '
                    ''##################################################################
                    If GetType(ISessionData).IsAssignableFrom(oProperty.PropertyType) Then
                        ' Properties without a field descriptor whose type accepts ISessionData
                        ' receive this helper's SessionData. For that reason initObject and the
                        ' readers that call it need an instance created with the session.
                        oProperty.SetValue(oRet, SessionData, Nothing)
                    End If


                End If
            Next

            Return DirectCast(oRet, T)
        End Function

        ''##########################################################################################
        '
        ' Rückgabe des Atributstrings
        ' Es werden die DB-Parameterattribute in komprimierter Form dargestellt
        ' Ein String, UInt, Double etc. Werden direkt gewandelt und fest verdrahtet
        ' Andere Typen werden als Strings gesehen.
        '
        '
        ''##########################################################################################
        Private Shared Function getAttributeString(Of T As New)(ByVal oToXml As T, ByRef type As Type, Optional ByVal bComplexObject As Boolean = False) As String
            Return getAttributeStringFromType(type, oToXml, bComplexObject)
        End Function

        Private Shared Function getAttributeStringFromType(ByRef type As Type, ByVal oToXml As Object, Optional ByVal bComplexObject As Boolean = False) As String
            Dim arrProperties As Reflection.PropertyInfo() = type.GetProperties()
            Dim strAttributes As String = ""
            Dim bAppendAttr As Boolean = True
            If oToXml Is Nothing Then Return strAttributes

            Dim oValue As Object
            For Each oProperty As Reflection.PropertyInfo In arrProperties
                Dim arrAttributes As Object() = oProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                For Each oAttr As Object In arrAttributes
                    If TypeOf oAttr Is clsFieldDescriptorAttribute Then
                        Dim oFieldAttr As clsFieldDescriptorAttribute = DirectCast(oAttr, clsFieldDescriptorAttribute)
                        Try

                            ' GetValue wraps any exception thrown by a getter in
                            ' TargetInvocationException, so a throwing getter of any kind leaves
                            ' the field out instead of failing the whole object.
                            oValue = oProperty.GetValue(oToXml, Nothing)

                        Catch ex As System.InvalidOperationException 'bei Abwandlung in XML
                            oValue = String.Empty
                        Catch ex As System.Reflection.TargetInvocationException
                            oValue = String.Empty
                        End Try
                        If oValue Is Nothing Then
                            oValue = String.Empty
                        End If
                        bAppendAttr = True
                        ' A Char that is neither a letter nor a digit, such as a space or Chr(0),
                        ' is not written.
                        If oValue.GetType() Is GetType(Char) Then
                            If Not (Char.IsLetter(CChar(oValue)) Or Char.IsNumber(CChar(oValue))) Then
                                bAppendAttr = False
                            End If
                        End If
                        Dim strValue As String = ""
                        If oValue.GetType() Is GetType(Byte()) Then
                            strValue = System.Convert.ToBase64String(CType(oValue, Byte()))
                        Else
                            ' Non-binary values are written through convertObjectToGermanCulture,
                            ' while getObjectFromType reads them with convertObjectToLocalCulture.
                            ' The two must agree for a value to come back unchanged.
                            strValue = clsConvert.convertObjectToGermanCulture(oValue, oValue.GetType())
                        End If
                        strValue = checkAndReplaceXMLEntities(strValue)
                        Dim intSize As Int32 = strValue.Length
                        Dim strAtribName As String = oFieldAttr.FieldName

                        ' Empty values are left out altogether. On reading, the missing attribute
                        ' gives the descriptor's DefaultValue, so an empty string comes back as
                        ' DefaultValue.
                        If intSize > 0 Then
                            If bAppendAttr Then
                                ' In complex mode each field becomes a child element holding
                                ' oValue.ToString, or the Base64 text for a byte array, inside
                                ' CDATA, without the conversion and escaping applied to strValue.
                                ' For other types strValue only decides whether the field is written.
                                If bComplexObject Then
                                    strAttributes &= "<" & oFieldAttr.FieldName & ">"
                                    strAttributes &= "<![CDATA["
                                    If TypeOf oValue Is Byte() Then
                                        strAttributes &= strValue
                                    Else
                                        strAttributes &= oValue.ToString
                                    End If
                                    strAttributes &= "]]>"
                                    strAttributes &= "</" & oFieldAttr.FieldName & ">"
                                Else
                                    ' The first attribute has no leading space, because
                                    ' getXmlStringFromObjType adds the space after the tag name. A
                                    ' Name of "A&B" gives Name="A&amp;B", and escaping the double
                                    ' quote keeps the attribute delimiters intact. Attributes
                                    ' appear in the order reflection returns the properties.
                                    If String.IsNullOrEmpty(strAttributes) Then
                                        strAttributes = oFieldAttr.FieldName & "=" & """" & strValue & """"
                                    Else
                                        strAttributes &= " " & oFieldAttr.FieldName & "=" & """" & strValue & """"
                                    End If

                                End If

                            End If
                        End If
                    End If
                Next
            Next
            getAttributeStringFromType = strAttributes
        End Function

        ''' <summary>
        ''' übergibt ein Dictionary mit den Werten der Attribute aus dem angegebenen Knoten
        ''' </summary>
        ''' <param name="oXmlDoc"></param>
        ''' <param name="lstAttrNames"></param>
        ''' <param name="strNodeName"></param>
        ''' <param name="strParentNode"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getAttributes(ByVal oXmlDoc As Xml.XmlDocument, ByVal lstAttrNames As System.Collections.Generic.List(Of String), ByVal strNodeName As String, Optional ByVal strParentNode As String = "") As System.Collections.Generic.Dictionary(Of String, String)
            Dim dicReturn As New System.Collections.Generic.Dictionary(Of String, String)
            Dim oNodeList As Xml.XmlNodeList = getNodeList(oXmlDoc, strNodeName, strParentNode)
            ' lstAttrNames must not hold the same name twice, because Dictionary.Add throws on a
            ' duplicate key. Every attribute is read from the first matching node.
            For Each attrName As String In lstAttrNames
                Dim strValue As String = getAttribute(oNodeList, attrName)
                If Not strValue Is Nothing OrElse strValue = "" Then
                    dicReturn.Add(attrName, strValue)
                End If

            Next
            Return dicReturn
        End Function

        Public Shared Function getAttribute(ByVal oXmlDoc As Xml.XmlDocument, ByVal strAttrName As String, ByVal strNodeName As String, Optional ByVal strParentNode As String = "", Optional ByVal intNodeElement As Int32 = 0) As String
            Dim strValue As String = String.Empty

            Dim oNodeList As Xml.XmlNodeList = getNodeList(oXmlDoc, strNodeName, strParentNode)
            If oNodeList Is Nothing Then Return Nothing

            ' intNodeElement picks the n-th matching node, counting from zero. An index past the
            ' end gives Nothing.
            Return getAttribute(oNodeList, strAttrName, intNodeElement)

        End Function

        Public Shared Function getAttributeComplex(ByVal oXmlDoc As Xml.XmlDocument, ByVal strAttrName As String, ByVal strNodeName As String, Optional ByVal strParentNode As String = "", Optional ByVal intParentNodeElement As Int32 = 0, Optional ByVal intNodeElement As Int32 = 0) As String
            Dim strValue As String = String.Empty

            ' Reads from the intParentNodeElement-th element named strParentNode. That element
            ' must exist, since a missing one reaches getAttribute as Nothing.
            Dim oParentXmlNode As Xml.XmlNode = getNodeList(oXmlDoc, strParentNode, "").Item(intParentNodeElement)

            Return getAttribute(oParentXmlNode, strAttrName, intNodeElement)

        End Function

        Public Shared Function getAttribute(ByVal oXmlNode As Xml.XmlNode, ByVal strAttrName As String, Optional ByVal intNodeElement As Int32 = 0) As String

            ' ChildNodes counts every node kind, so comments or preserved whitespace shift the
            ' index.
            Dim oXmlChildNode As Xml.XmlNode = oXmlNode.ChildNodes.Item(intNodeElement)
            If oXmlChildNode Is Nothing Then Return Nothing

            ' Unlike the node list overload, a missing attribute is not mapped to Nothing here, so
            ' the attribute must exist.
            Return oXmlChildNode.Attributes(strAttrName).Value
        End Function

        Public Shared Function getAttribute(ByVal oXmlNodeList As Xml.XmlNodeList, ByVal strAttrName As String, Optional ByVal intNodeElement As Int32 = 0) As String
            Dim strValue As String = String.Empty

            If oXmlNodeList Is Nothing Then Return Nothing

            Dim oqNode As Xml.XmlNode = oXmlNodeList.Item(intNodeElement)
            If oqNode Is Nothing Then Return Nothing

            ' Each missing step, whether list, node or attribute, returns Nothing.
            Dim oqAttribut As Xml.XmlAttribute = oqNode.Attributes(strAttrName)
            If oqAttribut Is Nothing Then Return Nothing

            Return oqAttribut.Value
        End Function


    End Class

End Namespace
