' Answers the generic select calls declared by clsDBXMLStore from an in-memory XmlDocument. Every
' select overload narrows down to XMLHelper.getObjectsFromXml. The document comes from the caller
' or, when the caller passes Nothing or none, from the overridable getXMLDocument; the base
' version returns DataXmlDocument, and derived stores choose per type. The helper is created in
' the constructor from the session data, so it exists before any select runs. isAlive reports True
' unconditionally.
Option Explicit On

Imports GarroVik.ObjectData
Imports System.Reflection

Namespace SQLDBXMLStore
    Public Class clsXMLStore
        Inherits clsDBXMLStore

        Private oDataXmlDocument As System.Xml.XmlDocument = Nothing
        ''' <summary>
        ''' Created once in the protected constructor; every select delegates to it.
        ''' </summary>
        Private Property XMLHelper() As clsXmlHelper = Nothing

        ''' <summary>
        ''' Sets the session and the helper but no document, so a store built only through this
        ''' constructor, as derived stores are, must supply its documents by overriding
        ''' getXMLDocument.
        ''' </summary>
        Protected Sub New(ByVal oSessionData As ISessionData)
            SessionData = oSessionData
            XMLHelper = New clsXmlHelper(oSessionData)
        End Sub

        ''' <summary>
        ''' MyClass.New runs the protected constructor first, so the helper exists before the
        ''' document is stored; passing Nothing leaves DataXmlDocument unset and the base
        ''' getXMLDocument then returns Nothing.
        ''' </summary>
        Public Sub New(ByVal oSessionData As ISessionData, ByVal oXmlDoc As System.Xml.XmlDocument)
            MyClass.New(oSessionData)
            DataXmlDocument = oXmlDoc

        End Sub

        Public Property DataXmlDocument() As System.Xml.XmlDocument
            Get
                Return oDataXmlDocument
            End Get
            Set(value As System.Xml.XmlDocument)
                oDataXmlDocument = value
            End Set
        End Property
        ''' <summary>
        ''' Derived stores override this to choose a document per requested type; the base version
        ''' ignores T.
        ''' </summary>
        Protected Overridable Function getXMLDocument(Of T)() As Xml.XmlDocument
            Return DataXmlDocument
        End Function

        Public Overrides Function isAlive() As Boolean
            Return True
        End Function

        Public Overrides Function [select](Of T As New)(Optional ByVal strWhereClause As String = "") As System.Collections.Generic.List(Of T)
            ' The where clause string goes to the helper unchanged, with complex-object loading
            ' off.
            Return XMLHelper.getObjectsFromXml(Of T)(getXMLDocument(Of T)(), strWhereClause, False)
        End Function
        Public Overrides Function [select](Of T As New)(ByVal oXmlDoc As System.Xml.XmlDocument) As System.Collections.Generic.List(Of T)
            ' A Nothing document falls back to the store's own document for T.
            If (oXmlDoc Is Nothing) Then
                oXmlDoc = getXMLDocument(Of T)()
            End If
            Return XMLHelper.getObjectsFromXml(Of T)(oXmlDoc, "", False)
        End Function

        Public Overrides Function [select](Of T As New, U As New)(ByVal bComplexObject As Boolean, ByVal oXmlDoc As Xml.XmlDocument) As System.Collections.Generic.List(Of T)
            Dim oT, oU As Type
            Dim sTableName As String
            oT = GetType(T)
            oU = GetType(U)

            sTableName = clsXmlHelper.getTableNameFromObj(Of T)()

            If (oXmlDoc Is Nothing) Then
                oXmlDoc = getXMLDocument(Of T)()
            End If

            Return XMLHelper.getObjectsFromXml(Of T, U)(oXmlDoc, bComplexObject)
        End Function
        ''' <summary>
        ''' get objects from xml with the given where clause
        ''' </summary>
        Public Overrides Function [select](Of T As New)(ByVal bComplexObject As Boolean, Optional ByVal strWhereClause As String = "") As System.Collections.Generic.List(Of T)
            Dim oT As Type
            oT = GetType(T)
            Dim oXmlDoc As Xml.XmlDocument = getXMLDocument(Of T)()
            Return XMLHelper.getObjectsFromXml(Of T)(oXmlDoc, strWhereClause, bComplexObject)
        End Function

        ''' <summary>
        ''' This and the next three overloads only fill in defaults (bComplexParent False, document
        ''' Nothing) and funnel into the five-argument overload below; MyClass makes them call this
        ''' class's version even when a derived class overrides it.
        ''' </summary>
        Public Overrides Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
            Return MyClass.select(Of T, U)(bComplexObject, False, oXmlDoc, oWhereClauseObj, argRelationType)
        End Function

        Public Overrides Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
            Return MyClass.select(Of T, U)(bComplexObject, False, Nothing, oWhereClauseObj, argRelationType)
        End Function
        Public Overrides Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
            Return MyClass.select(Of T, U)(bComplexObject, bComplexParent, Nothing, oWhereClauseObj, argRelationType)
        End Function
        ''' <summary>
        ''' Resolves to the (bComplexObject, whereObj, relation) overload with bComplexObject False,
        ''' which then calls the five-argument one.
        ''' </summary>
        Public Overrides Function [select](Of T As New, U)(ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)
            Return MyClass.select(Of T, U)(False, oWhereClauseObj, argRelationType)
        End Function
        Public Overrides Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As System.Collections.Generic.List(Of T)

            Dim oT, oU As Type
            Dim sTableName As String
            oT = GetType(T)
            oU = GetType(U)

            sTableName = clsXmlHelper.getTableNameFromObj(Of T)()

            If (oXmlDoc Is Nothing) Then
                oXmlDoc = getXMLDocument(Of T)()
            End If

            ' The where-clause object and the relation type go to the helper together with both
            ' complex flags.
            Return XMLHelper.getObjectsFromXml(Of T, U)(oXmlDoc, oWhereClauseObj, bComplexObject, bComplexParent, argRelationType)
        End Function

        ''' <summary>
        ''' The ArrayList overloads call through Me, so unlike the where-object chain they can reach
        ''' overrides in a derived class; all of them end in the six-argument overload below.
        ''' </summary>
        Public Overloads Overrides Function [select](Of T As New)(ByVal alWhereClauseObj As ArrayList, ParamArray argRelationTypes As clsFieldDescriptorFKAttribute.enRelationType()) As System.Collections.Generic.List(Of T)
            Return Me.select(Of T)(False, alWhereClauseObj, False, argRelationTypes)
        End Function
        Public Overloads Overrides Function [select](Of T As New)(ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ParamArray argRelationTypes As clsFieldDescriptorFKAttribute.enRelationType()) As System.Collections.Generic.List(Of T)
            Return Me.select(Of T)(False, alWhereClauseObj, bHierarchicalFKRelations, argRelationTypes)
        End Function
        Public Overloads Overrides Function [select](Of T As New)(ByVal bComplexObject As Boolean, ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ParamArray argRelationTypes As clsFieldDescriptorFKAttribute.enRelationType()) As System.Collections.Generic.List(Of T)
            ' The callee takes bComplexParent first, so False goes there and this overload's
            ' bComplexObject goes second; the document is fetched up front, so the callee's
            ' Nothing check does not trigger on this path.
            Return Me.select(Of T)(False, bComplexObject, alWhereClauseObj, bHierarchicalFKRelations, Me.getXMLDocument(Of T)(), argRelationTypes)
        End Function
        Public Overloads Overrides Function [select](Of T As New)(ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ParamArray argRelationTypes As clsFieldDescriptorFKAttribute.enRelationType()) As System.Collections.Generic.List(Of T)
            Return Me.select(Of T)(False, False, alWhereClauseObj, bHierarchicalFKRelations, oXmlDoc, argRelationTypes)
        End Function
        Public Overloads Overrides Function [select](Of T As New)(ByVal bComplexParent As Boolean, ByVal bComplexObject As Boolean, ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal oXmlDoc As Xml.XmlDocument, ParamArray argRelationTypes As clsFieldDescriptorFKAttribute.enRelationType()) As System.Collections.Generic.List(Of T)

            Dim oT As Type
            Dim sTableName As String
            oT = GetType(T)

            sTableName = clsXmlHelper.getTableNameFromObj(Of T)()

            If (oXmlDoc Is Nothing) Then
                oXmlDoc = getXMLDocument(Of T)()
            End If

            ' The relation types arrive as the array the ParamArray collected, which is empty when
            ' the caller gave none.
            Return XMLHelper.getObjectsFromXml(Of T)(bComplexParent, bComplexObject, oXmlDoc, bHierarchicalFKRelations, alWhereClauseObj, argRelationTypes)
        End Function
        ''' <summary>
        ''' determine the field, which has to be used within the queries for the respective parent table,
        ''' if the column name differs from the PrimaryKey of the object 
        ''' example 
        ''' f_testsetcollection: testsetcollection_id
        ''' f_testset: testset_id
        ''' f_test: test_id
        ''' </summary>
        Public Overloads Shared Function getFkString(Of T As New)() As String
            ' Walks T's static non-public fields and, for the first clsFieldDescriptorFKAttribute
            ' on each, looks up the property named by its Key. When that property's
            ' clsFieldDescriptorAttribute names the same table, the attribute's Foreignkey becomes
            ' the result. The outer loop does not stop on a match, so a later matching field
            ' overwrites retVal; with no match the result is an empty string. A Key naming no
            ' property makes GetProperty return Nothing and the call fails.
            Dim oType As Type = GetType(T)
            Dim oOriginalType As Type = GetType(T)
            Dim retVal As String = ""
            For Each oFieldInfo As FieldInfo In oType.GetFields(BindingFlags.Static Or BindingFlags.NonPublic)
                For Each oAttrib As Object In oFieldInfo.GetCustomAttributes(GetType(clsFieldDescriptorFKAttribute), False)
                    If TypeOf (oAttrib) Is clsFieldDescriptorFKAttribute Then
                        Dim osDBFieldDescriptorAttribute As clsFieldDescriptorFKAttribute = oAttrib
                        For Each oPropertyInfo As Object In oOriginalType.GetProperty(osDBFieldDescriptorAttribute.Key.ToString).GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)
                            Dim posDBFieldDescriptorAttribute As clsFieldDescriptorAttribute = oPropertyInfo
                            If osDBFieldDescriptorAttribute.TableName = posDBFieldDescriptorAttribute.TableName Then
                                retVal = osDBFieldDescriptorAttribute.Foreignkey.ToString
                                Dim strParentField As String = osDBFieldDescriptorAttribute.Key.ToString
                                Exit For
                            End If
                        Next
                        ' Leaves the attribute loop after the first FK attribute of a field,
                        ' whether or not a table matched.
                        Exit For
                    End If
                Next
            Next
            Return retVal

        End Function

    End Class
End Namespace
