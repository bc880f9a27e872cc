' Reads business objects from in-memory XML documents instead of a database, behind the same
' select overloads as the database store it inherits from. clsXMLStore holds a clsXmlHelper built
' from the session data and a settable DataXmlDocument. Every select overload first picks a
' document: the one passed in, or the one getXMLDocument(Of T) returns. It then hands that
' document, with the filter and complexity flags, to one of the helper's getObjectsFromXml
' overloads. clsXMLConfigToolStore overrides only getXMLDocument, so the element type alone
' decides whether the session's help, data or config document is queried.
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports Garrovik.ObjectData
Imports System.Reflection

Namespace SQLDBXMLStore
Public Class clsXMLConfigToolStore
    Inherits clsXMLStore
    ''' <summary>
    ''' Uses the protected base constructor, so DataXmlDocument stays Nothing; the overridden
    ''' getXMLDocument never reads it.
    ''' </summary>
    Public Sub New(ByVal oSessionData As Garrovik.ObjectData.ISessionData)
        MyBase.New(oSessionData)
    End Sub

    ''' <summary>
    ''' Picks the document from the requested type. clsHelper reads the help document, and the three
    ''' parameter set types read the data document. Every other type falls through to the config
    ''' document, so a new type meant for the data document must be added to the middle test. The
    ''' document is taken from SessionData.XMLZipFileHandler on each call and is not cached here.
    ''' </summary>
    Protected Overrides Function getXMLDocument(Of T)() As System.Xml.XmlDocument
        Dim xmlDoc As Xml.XmlDocument = Nothing

        Dim type As Type = GetType(T)
        If type Is GetType(clsHelper) Then
            xmlDoc = SessionData.XMLZipFileHandler.HelpXmlDocument
        ElseIf type Is GetType(clsParameterSetCollection) Or type Is GetType(clsParameterSet) Or type Is GetType(clsParameterSetDetail) Then
            xmlDoc = SessionData.XMLZipFileHandler.DataXmlDocument
        Else
            xmlDoc = SessionData.XMLZipFileHandler.ConfigXmlDocument
        End If
        Return xmlDoc
    End Function

End Class

Public Class clsXMLStore
    Inherits clsDBXMLStore

    ''' <summary>
    ''' Backing field for DataXmlDocument, which the base getXMLDocument returns for every type; a
    ''' store built through the protected constructor has no document until the property is set.
    ''' </summary>
    Dim oDataXmlDocument As System.Xml.XmlDocument = Nothing
    Dim _XMLHelper As clsXmlHelper = Nothing

    ''' <summary>
    ''' Protected because a store built this way has no document of its own: a subclass overrides
    ''' getXMLDocument or the caller assigns DataXmlDocument.
    ''' </summary>
    Protected Sub New(ByVal oSessionData As Garrovik.ObjectData.ISessionData)
        MyBase.New()
        SessionData = oSessionData
        XMLHelper = New clsXmlHelper(oSessionData)
    End Sub

    ''' <summary>
    ''' Builds a store over one fixed document; every select that is given no document reads
    ''' oXmlDoc.
    ''' </summary>
    Public Sub New(ByVal oSessionData As Garrovik.ObjectData.ISessionData, ByVal oXmlDoc As Xml.XmlDocument)
        Me.New(oSessionData)
        DataXmlDocument = oXmlDoc
    End Sub

    Private Property XMLHelper() As clsXmlHelper
        Get
            Return _XMLHelper
        End Get
        Set(ByVal value As clsXmlHelper)
            _XMLHelper = value
        End Set
    End Property

    Public Property DataXmlDocument() As System.Xml.XmlDocument
        Get
            Return oDataXmlDocument
        End Get
        Set(ByVal value As System.Xml.XmlDocument)
            oDataXmlDocument = value
        End Set
    End Property

    ''' <summary>
    ''' Decides which document a query reads when the caller passes none; this base version ignores
    ''' T.
    ''' </summary>
    Protected Overridable Function getXMLDocument(Of T)() As System.Xml.XmlDocument
        Return DataXmlDocument
    End Function

    ''' <summary>
    ''' Returns True unconditionally, since no connection can drop; whether a document is present is
    ''' not checked.
    ''' </summary>
    Public Overrides Function isAlive() As Boolean
        Return True
    End Function

    Public Overrides Function [select](Of T)(Optional ByVal strWhereClause As String = "") As List(Of T)
        Return XMLHelper.getObjectsFromXml(Of T)(getXMLDocument(Of T)(), strWhereClause, False)
    End Function

    ''' <summary>
    ''' A Nothing document falls back to getXMLDocument(Of T), so callers can pass Nothing to get
    ''' the store's default; no filter and no complex loading are applied.
    ''' </summary>
    Public Overrides Function [select](Of T)(ByVal oXmlDoc As System.Xml.XmlDocument) As System.Collections.Generic.List(Of T)
        If (oXmlDoc Is Nothing) Then
            oXmlDoc = getXMLDocument(Of T)()
        End If
        Return XMLHelper.getObjectsFromXml(Of T)(oXmlDoc, "", False)
    End Function

    Public Overrides Function [select](Of T, U)(ByVal bComplexObject As Boolean, ByVal oXmlDoc As System.Xml.XmlDocument) As System.Collections.Generic.List(Of T)
        Dim cT As Type = GetType(T)
        Dim cU As Type = GetType(U)
        Dim strTableName As String = clsXmlHelper.getTableNameFromObj(Of T)()
        If (oXmlDoc Is Nothing) Then
            oXmlDoc = getXMLDocument(Of T)()
        End If
        Return XMLHelper.getObjectsFromXml(Of T, U)(oXmlDoc, bComplexObject)

    End Function

    Public Overrides Function [select](Of T)(ByVal bComplexObject As Boolean, Optional ByVal strWhereClause As String = "") As System.Collections.Generic.List(Of T)
        Dim cT As Type = GetType(T)
        Dim oXMLDoc As System.Xml.XmlDocument = getXMLDocument(Of T)()
        Return XMLHelper.getObjectsFromXml(Of T)(oXMLDoc, strWhereClause, bComplexObject)
    End Function

    ''' <summary>
    ''' The relation-object overloads below all funnel into the five-argument version. This one
    ''' fixes bComplexParent to False. The next two pass Nothing as the document so the default is
    ''' used. The overload taking only oWhereClauseObj also turns off bComplexObject.
    ''' </summary>
    Public Overrides Function [select](Of T, U)(ByVal bComplexObject As Boolean, ByVal oXmlDoc As System.Xml.XmlDocument, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
        Return [select](Of T, U)(bComplexObject, False, oXmlDoc, oWhereClauseObj, argRelationType)
    End Function


    Public Overrides Function [select](Of T, U)(ByVal bComplexObject As Boolean, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
        Return [select](Of T, U)(bComplexObject, False, Nothing, oWhereClauseObj, argRelationType)
    End Function

    Public Overrides Function [select](Of T, U)(ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
        Return [select](Of T, U)(bComplexObject, bComplexParent, Nothing, oWhereClauseObj, argRelationType)
    End Function

    Public Overrides Function [select](Of T, U)(ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
        Return [select](Of T, U)(False, oWhereClauseObj, argRelationType)
    End Function

    ''' <summary>
    ''' Common target of the relation-object overloads; its Nothing check is what lets the shorter
    ''' overloads pass Nothing for the document.
    ''' </summary>
    Public Overrides Function [select](Of T, U)(ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, ByVal oXmlDoc As System.Xml.XmlDocument, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
        Dim cT As Type = GetType(T)
        Dim strTableName As String = clsXmlHelper.getTableNameFromObj(Of T)()
        If (oXmlDoc Is Nothing) Then
            oXmlDoc = getXMLDocument(Of T)()
        End If
        Return XMLHelper.getObjectsFromXml(Of T, U)(oXmlDoc, oWhereClauseObj, bComplexObject, bComplexParent, argRelationType)
    End Function

    ''' <summary>
    ''' The ArrayList overloads chain down to the six-argument version; this one and the next pass
    ''' bComplexObject False and leave bComplexParent False.
    ''' </summary>
    Public Overrides Function [select](Of T)(ByVal alWhereClauseObj As System.Collections.ArrayList, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As System.Collections.Generic.List(Of T)
        Return [select](Of T)(False, alWhereClauseObj, False, argRelationTypes)
    End Function

    Public Overrides Function [select](Of T)(ByVal alWhereClauseObj As System.Collections.ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As System.Collections.Generic.List(Of T)
        Return [select](Of T)(False, alWhereClauseObj, bHierarchicalFKRelations, argRelationTypes)
    End Function

    ''' <summary>
    ''' The document is resolved before delegating, so the target's Nothing check only comes into
    ''' play if getXMLDocument itself returns Nothing.
    ''' </summary>
    Public Overrides Function [select](Of T)(ByVal bComplexObject As Boolean, ByVal alWhereClauseObj As System.Collections.ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As System.Collections.Generic.List(Of T)
        Return [select](Of T)(False, bComplexObject, alWhereClauseObj, bHierarchicalFKRelations, getXMLDocument(Of T)(), argRelationTypes)
    End Function

    ''' <summary>
    ''' The target takes bComplexParent before bComplexObject; both are False here.
    ''' </summary>
    Public Overrides Function [select](Of T)(ByVal alWhereClauseObj As System.Collections.ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As System.Collections.Generic.List(Of T)

        Return [select](Of T)(False, False, alWhereClauseObj, bHierarchicalFKRelations, oXmlDoc, argRelationTypes)
    End Function

    Public Overrides Function [select](Of T)(ByVal bComplexParent As Boolean, ByVal bComplexObject As Boolean, ByVal alWhereClauseObj As System.Collections.ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As System.Collections.Generic.List(Of T)

        Dim cT As Type = GetType(T)
        Dim strTableName As String = clsXmlHelper.getTableNameFromObj(Of T)()
        If (oXmlDoc Is Nothing) Then
            oXmlDoc = getXMLDocument(Of T)()
        End If
        Return XMLHelper.getObjectsFromXml(Of T)(bComplexParent, bComplexObject, oXmlDoc, bHierarchicalFKRelations, alWhereClauseObj, argRelationTypes)

    End Function

    ''' <summary>
    ''' Scans T's non-public static fields for clsFieldDescriptorFKAttribute. For each one it looks
    ''' up the property named by the attribute's Key. If that property carries a
    ''' clsFieldDescriptorAttribute with the same TableName, the attribute's Foreignkey is recorded.
    ''' The field loop never exits early, so the last matching field wins, and no match returns an
    ''' empty string. Each Key must name an existing property of T, because the property lookup is
    ''' used without a Nothing check.
    ''' </summary>
    Public Shared Function getFkString(Of T As New)() As String
        Dim cT As Type = GetType(T)
        Dim cClassType As Type = GetType(T)
        Dim strReturnValue As String = ""
        For Each oMemberInfo As FieldInfo In cT.GetFields(BindingFlags.NonPublic Or BindingFlags.Static)
            For Each oAttribute As Object In oMemberInfo.GetCustomAttributes(GetType(clsFieldDescriptorFKAttribute), False)
                If TypeOf oAttribute Is clsFieldDescriptorFKAttribute Then
                    Dim oFieldAttribute As clsFieldDescriptorFKAttribute = CType(oAttribute, clsFieldDescriptorFKAttribute)
                    Dim oProperty As PropertyInfo = cClassType.GetProperty(oFieldAttribute.Key.ToString)
                    For Each oPropertyAttribute As Object In oProperty.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                        Dim oEditedPropertyAttribute As clsFieldDescriptorAttribute = CType(oPropertyAttribute, clsFieldDescriptorAttribute)
                        If oFieldAttribute.TableName = oEditedPropertyAttribute.TableName Then
                            strReturnValue = oFieldAttribute.Foreignkey.ToString
                            Dim myPk As String = oFieldAttribute.Key.ToString
                            Exit For
                        End If

                    Next
                    ' Leaves the attribute loop after the first FK attribute on a field, whether
                    ' or not its table matched.
                    Exit For
                End If
            Next
        Next
        getFkString = strReturnValue
    End Function

End Class
End Namespace
