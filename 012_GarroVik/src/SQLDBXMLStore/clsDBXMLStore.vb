' Models a relational schema in memory, marks classes and members with table and field mapping
' attributes, and defines an abstract base for data stores. A database holds tables and a table
' holds columns; each lookup walks its list in insertion order and returns the first match or
' Nothing. The field attribute's createT builds a new object and fills each attributed property
' with the attribute's default value. The store base leaves every operation overridable: with no
' override, writes report True and reads return an empty list. Several select overloads instead
' forward to the where-string overload.
Option Explicit On
Option Infer On

Imports System.Windows.Forms
Imports System.Reflection
Imports System.Xml
Imports GarroVik.Constants

Namespace SQLDBXMLStore

''' <summary>
''' Container for a set of table descriptions; every lookup and removal works on the single list
''' exposed by Tables.
''' </summary>
Public Class clsSQLDatabase
    ''' <summary>
    ''' Starts empty rather than Nothing, so addTable and the lookups work on a fresh instance
    ''' without setup.
    ''' </summary>
    Private lstTables As List(Of clsSQLTable) = New List(Of clsSQLTable)
    Private oTable As clsSQLTable

    ''' <summary>
    ''' The setter stores the caller's list reference, so later changes to that list show through
    ''' here. Assigning Nothing makes addTable and the lookups fail when they dereference the list.
    ''' </summary>
    Public Property Tables() As List(Of clsSQLTable)
        Get
            Return lstTables
        End Get
        Set(value As List(Of clsSQLTable))
            lstTables = value
        End Set
    End Property

    ''' <summary>
    ''' No duplicate check is made, so two tables can share a name and getTable then returns the one
    ''' added first.
    ''' </summary>
    Public Sub addTable(ByVal oTable As clsSQLTable)
        lstTables.Add(oTable)
    End Sub

    ''' <summary>
    ''' List.Remove removes only the first entry equal to the argument and does nothing if it is
    ''' absent.
    ''' </summary>
    Public Sub removeTable(oTable As clsSQLTable)
        lstTables.Remove(oTable)
    End Sub

    ''' <summary>
    ''' Loops over a ToArray snapshot so removing from lstTables mid-loop does not invalidate the
    ''' enumerator. Every table with a matching name is removed, not just the first.
    ''' </summary>
    Public Sub removeTable(strTableName As String)
        For Each oTable As clsSQLTable In lstTables.ToArray()
            If oTable.TableName = strTableName Then
                lstTables.Remove(oTable)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Linear search using VB string equality on TableName; returns Nothing when no table matches,
    ''' so callers must check before use.
    ''' </summary>
    Public Function getTable(strTableName As String) As clsSQLTable
        For Each oTable As clsSQLTable In lstTables
            If oTable.TableName = strTableName Then
                Return oTable
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' A table whose TableNameEnum was never set holds the enum's zero value, so a lookup by that
    ''' zero value can match it.
    ''' </summary>
    Public Function getTable(oTableNameEnum As enTableNames) As clsSQLTable
        For Each oTable As clsSQLTable In lstTables
            If oTable.TableNameEnum = oTableNameEnum Then
                Return oTable
            End If
        Next

        Return Nothing
    End Function

End Class

''' <summary>
''' One table description: a name given both as text and as an enum, plus an ordered column list.
''' The two names are independent and nothing keeps them consistent.
''' </summary>
Public Class clsSQLTable
    Private oSQLTableColumn As clsSQLTableColumn
    Private oSQLTableName As enTableNames
    ''' <summary>
    ''' Column order is the order of addColumn calls, not ColumnOrdinal; getColumn and getPrimaryKey
    ''' search in this order.
    ''' </summary>
    Private lstSQLTableColumns As List(Of clsSQLTableColumn) = New List(Of clsSQLTableColumn)
    ''' <summary>
    ''' Initialised to an empty string, so TableName reads as "" instead of Nothing until it is
    ''' assigned.
    ''' </summary>
    Private strTableName As String = ""

    Public Property Columns() As List(Of clsSQLTableColumn)
        Get
            Return lstSQLTableColumns
        End Get
        Set(value As List(Of clsSQLTableColumn))
            lstSQLTableColumns = value
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return strTableName
        End Get
        Set(value As String)
            strTableName = value
        End Set
    End Property

    Public Property TableNameEnum() As enTableNames
        Get
            Return oSQLTableName
        End Get
        Set(value As enTableNames)
            oSQLTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Appends without checking for an existing column of the same name.
    ''' </summary>
    Public Sub addColumn(ByVal oSQLTableColumn As clsSQLTableColumn)
        lstSQLTableColumns.Add(oSQLTableColumn)
    End Sub

    ''' <summary>
    ''' Removes every column with this name; iterating a snapshot array allows removal during the
    ''' loop.
    ''' </summary>
    Public Sub removeColumn(strColumnName As String)
        For Each oSQLColumn As clsSQLTableColumn In lstSQLTableColumns.ToArray()
            If oSQLColumn.ColumnName = strColumnName Then
                lstSQLTableColumns.Remove(oSQLColumn)
            End If
        Next
    End Sub

    Public Sub removeColumn(oSQLTableColumn As clsSQLTableColumn)
        lstSQLTableColumns.Remove(oSQLTableColumn)
    End Sub

    ''' <summary>
    ''' Returns the first column in list order whose name matches by VB string equality, or Nothing.
    ''' </summary>
    Public Function getColumn(strColumnName As String) As clsSQLTableColumn
        For Each oSQLColumn As clsSQLTableColumn In lstSQLTableColumns
            If oSQLColumn.ColumnName = strColumnName Then
                Return oSQLColumn
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns only the first column flagged IsKey. With a multi-column key, the other key columns
    ''' are not reported, and a table without one yields Nothing.
    ''' </summary>
    Public Function getPrimaryKey() As clsSQLTableColumn
        For Each oSQLColumn As clsSQLTableColumn In lstSQLTableColumns
            If oSQLColumn.IsKey Then
                Return oSQLColumn
            End If
        Next

        Return Nothing
    End Function

End Class

''' <summary>
''' Plain property bag describing one column. No setter validates its value, so for example
''' ColumnSize and NumericScale accept any Integer, including negatives.
''' </summary>
Public Class clsSQLTableColumn
    Private strBaseSchemaName As String
    Private strColumnName As String
    Private intColumnSize As Integer
    Private intColumnOrdinal As Integer
    Private oDatatype As Type
    Private bIsUnique As Boolean
    Private bIsKey As Boolean
    Private bIsAutoIncrement As Boolean
    Private bAllowDBNull As Boolean
    Private intNumericPrecision As Integer
    Private intNumericScale As Integer

    Public Property ColumnName() As String
        Get
            Return strColumnName
        End Get
        Set(value As String)
            strColumnName = value
        End Set
    End Property

    Public Property ColumnSize() As Integer
        Get
            Return intColumnSize
        End Get
        Set(value As Integer)
            intColumnSize = value
        End Set
    End Property

    Public Property ColumnOrdinal() As Integer
        Get
            Return intColumnOrdinal
        End Get
        Set(value As Integer)
            intColumnOrdinal = value
        End Set
    End Property

    Public Property DataType() As Type
        Get
            Return oDatatype
        End Get
        Set(value As Type)
            oDatatype = value
        End Set
    End Property

    Public Property IsUnique() As Boolean
        Get
            Return bIsUnique
        End Get
        Set(value As Boolean)
            bIsUnique = value
        End Set
    End Property

    Public Property IsKey() As Boolean
        Get
            Return bIsKey
        End Get
        Set(value As Boolean)
            bIsKey = value
        End Set
    End Property

    Public Property IsAutoIncrement() As Boolean
        Get
            Return bIsAutoIncrement
        End Get
        Set(value As Boolean)
            bIsAutoIncrement = value
        End Set
    End Property

    Public Property AllowDBNull() As Boolean
        Get
            Return bAllowDBNull
        End Get
        Set(value As Boolean)
            bAllowDBNull = value
        End Set
    End Property

    Public Property NumericPrecision() As Integer
        Get
            Return intNumericPrecision
        End Get
        Set(value As Integer)
            intNumericPrecision = value
        End Set
    End Property

    Public Property NumericScale() As Integer
        Get
            Return intNumericScale
        End Get
        Set(value As Integer)
            intNumericScale = value
        End Set
    End Property

    Public Property BaseSchemaName() As String
        Get
            Return strBaseSchemaName
        End Get
        Set(ByVal value As String)
            strBaseSchemaName = value
        End Set
    End Property
End Class

''' <summary>
''' Adds no behaviour of its own; it passes the enum to the base constructor, so it reports
''' TableName exactly as clsClassDescriptorAttribute does.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class clsClassDescriptorAttribut
    Inherits clsClassDescriptorAttribute

    Public Sub New(ByVal tableNameEnum As enTableNames)
        MyBase.New(tableNameEnum)
    End Sub
End Class

''' <summary>
''' Class-level attribute tying a class to a table by the same enTableNames type that
''' clsSQLDatabase.getTable accepts.
''' </summary>
<AttributeUsage(AttributeTargets.Class)>
Public Class clsClassDescriptorAttribute
    Inherits Attribute

    Private oTableNameEnum As enTableNames

    Public Sub New(ByVal tableNameEnum As enTableNames)
        oTableNameEnum = tableNameEnum
    End Sub

    Public Property TableName() As enTableNames
        Get
            Return oTableNameEnum
        End Get
        Set(ByVal value As enTableNames)
            oTableNameEnum = value
        End Set
    End Property

End Class

''' <summary>
''' Property-level attribute giving a field name, its type, a default value, and primary key and ID
''' flags. createT reads it through reflection.
''' </summary>
<AttributeUsage(AttributeTargets.Property)>
Public Class clsFieldDescriptorAttribute
    Inherits Attribute

    Private strFieldName As String
    Private oFieldType As Type
    Private oDefaultValue As Object
    Private bPrimaryKey As Boolean
    Private oTableNameEnum As enTableNames
    Private bIsID As Boolean

    ''' <summary>
    ''' If tableNameEnum is omitted, Nothing becomes the enum's zero value.
    ''' </summary>
    Public Sub New(ByVal fieldName As String, ByVal fieldType As Type, ByVal defaultValue As Object, Optional ByVal primaryKey As Boolean = False, Optional ByVal tableNameEnum As enTableNames = Nothing, Optional ByVal isID As Boolean = False)
        strFieldName = fieldName
        oFieldType = fieldType
        oTableNameEnum = tableNameEnum
        bPrimaryKey = primaryKey
        ' For a Date field the passed default is discarded and Date.MinValue is stored. A Date
        ' property filled by createT therefore starts at Date.MinValue whatever default was
        ' written in the attribute.
        If oFieldType Is GetType(Date) Then
            oDefaultValue = Date.MinValue
        Else
            oDefaultValue = defaultValue
        End If
        bIsID = isID
    End Sub

    Public Property FieldName() As String
        Get
            Return strFieldName
        End Get
        Set(ByVal value As String)
            strFieldName = value
        End Set
    End Property

    Public Property TableName() As enTableNames
        Get
            Return oTableNameEnum
        End Get
        Set(ByVal value As enTableNames)
            oTableNameEnum = value
        End Set
    End Property

    Public Property FieldType() As Type
        Get
            Return oFieldType
        End Get
        Set(ByVal value As Type)
            oFieldType = value
        End Set
    End Property

    Public Property DefaultValue() As Object
        Get
            Return oDefaultValue
        End Get
        Set(ByVal value As Object)
            oDefaultValue = value
        End Set
    End Property

    Public Property PrimaryKey() As Boolean
        Get
            Return bPrimaryKey
        End Get
        Set(ByVal value As Boolean)
            bPrimaryKey = value
        End Set
    End Property

    Public Property IsID() As Boolean
        Get
            Return bIsID
        End Get
        Set(ByVal value As Boolean)
            bIsID = value
        End Set
    End Property

    ''' <summary>
    ''' Creates T through its parameterless constructor, then overwrites each attributed property
    ''' with that attribute's DefaultValue. Properties without the attribute keep whatever the
    ''' constructor set.
    ''' </summary>
    Public Shared Function createT(Of T As New)() As T
        Dim instance As T = New T
        ' GetProperties with no arguments returns only public properties, so non-public properties
        ' are never initialised here.
        For Each oPropInfo As PropertyInfo In GetType(T).GetProperties
            ' Passing False limits the search to attributes declared on this property itself, not
            ' on overridden base properties.
            Dim attributes() = oPropInfo.GetCustomAttributes(GetType(clsFieldDescriptorAttribute), False)

            For Each attribute In attributes
                If TypeOf attribute Is clsFieldDescriptorAttribute Then
                    Dim colAttr As clsFieldDescriptorAttribute = DirectCast(attribute, clsFieldDescriptorAttribute)
                    ' SetValue assigns the stored object as is. A DefaultValue whose runtime type
                    ' cannot be assigned to the property makes reflection throw, which aborts the
                    ' whole createT call.
                    oPropInfo.SetValue(instance, colAttr.DefaultValue, Nothing)
                    Exit For
                End If
            Next
        Next
        Return instance
    End Function

End Class

''' <summary>
''' Unlike the other field attributes, this one targets fields rather than properties. It records a
''' foreign key: the key name, the related table, a scope (any, database or XML), a relation type
''' and an optional key name.
''' </summary>
<AttributeUsage(AttributeTargets.Field)>
Public Class clsFieldDescriptorFKAttribute
    Inherits Attribute

#Region "Enums"
    Public Enum enScope
        ANY
        DB
        XML
    End Enum

    Public Enum enRelationType
        DefaultRelation
    End Enum
#End Region

    Private _oScope As enScope
    Private _bImplicitRelation As Boolean
    Private _strFK As String
    Private _enTable As enTableNames
    Private _enRelationType As enRelationType
    Private _strKey As String

    ''' <summary>
    ''' Shortest form: relation type defaults to DefaultRelation, the only member enRelationType
    ''' defines.
    ''' </summary>
    Public Sub New(ByVal oSope As enScope, ByVal strFK As String, ByVal enTable As enTableNames)
        Me.New(oSope, strFK, enTable, enRelationType.DefaultRelation)
    End Sub

    Public Sub New(ByVal oSope As enScope, ByVal strFK As String, ByVal enTable As enTableNames, ByVal enRelationType As enRelationType)
        ' Delegates to the full constructor with ImplicitRelation False and Key set to an empty
        ' string.
        Me.New(oSope, strFK, enTable, enRelationType, False, "")
    End Sub

    ''' <summary>
    ''' All shorter constructors end here, so this is the only place the fields are assigned.
    ''' </summary>
    Public Sub New(ByVal oSope As enScope, ByVal strFK As String, ByVal enTable As enTableNames, ByVal enRelationType As enRelationType, ByVal bImplicitRelation As Boolean, ByVal strKey As String)

        _oScope = oSope

        _strFK = strFK

        _enTable = enTable
        _enRelationType = enRelationType
        _bImplicitRelation = bImplicitRelation
        _strKey = strKey

    End Sub

    Public Property Scope() As enScope
        Get
            Return _oScope
        End Get
        Set(ByVal value As enScope)
            _oScope = value
        End Set
    End Property

    Public Property Foreignkey() As String
        Get
            Return _strFK
        End Get
        Set(ByVal value As String)
            _strFK = value
        End Set
    End Property

    Public Property TableName() As enTableNames
        Get
            Return _enTable
        End Get
        Set(ByVal value As enTableNames)
            _enTable = value
        End Set
    End Property

    Public Property RelationType() As enRelationType
        Get
            Return _enRelationType
        End Get
        Set(ByVal value As enRelationType)
            _enRelationType = value
        End Set
    End Property

    Public Property ImplicitRelation() As Boolean
        Get
            Return _bImplicitRelation
        End Get
        Set(ByVal value As Boolean)
            _bImplicitRelation = value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return _strKey
        End Get
        Set(ByVal value As String)
            _strKey = value
        End Set
    End Property

End Class

''' <summary>
''' Abstract base for stores. Derived classes override the operations they support; any they leave
''' alone keep the defaults below, which do no work.
''' </summary>
Public MustInherit Class clsDBXMLStore
    Private _SessionData As GarroVik.ObjectData.ISessionData

    ''' <summary>
    ''' Protected so only derived stores can construct it. SessionData starts as Nothing and is left
    ''' for a derived class to assign.
    ''' </summary>
    Protected Sub New()
        SessionData = Nothing
    End Sub

#Region "Properties"

    Protected Property SessionData() As GarroVik.ObjectData.ISessionData
        Get
            Return _SessionData
        End Get
        Set(value As GarroVik.ObjectData.ISessionData)
            _SessionData = value
        End Set
    End Property

#End Region

#Region "Virtual Methods"

    ''' <summary>
    ''' isAlive and connect report True unless overridden; disconnect and close do nothing.
    ''' </summary>
    Public Overridable Function isAlive() As Boolean
        Return True
    End Function

    Public Overridable Function connect() As Boolean
        Return True
    End Function

    Public Overridable Sub disconnect()

    End Sub

    Public Overridable Sub close()

    End Sub

    ''' <summary>
    ''' The base insert, delete and update report success without touching any data.
    ''' </summary>
    Public Overridable Function insert(Of T)(ByVal oDataObject As T) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The base leaves intNewID unchanged, so the caller keeps whatever value it passed in.
    ''' </summary>
    Public Overridable Function insert(Of T)(ByVal oDataObject As Object, ByRef intNewID As Integer) As Boolean
        Return True
    End Function

    Public Overridable Function delete(Of T)(ByVal oDataObject As T) As Boolean
        Return True
    End Function

    Public Overridable Function update(Of T)(ByVal oDataObject As T) As Boolean
        Return True
    End Function

    Public Overridable Function [select](Of T As New)(Optional ByVal strWhereClause As String = "") As List(Of T)
        ' The base store returns a new empty list here. A derived store that overrides this
        ' overload also serves the overloads that forward to it through virtual dispatch.
        Return New List(Of T)
    End Function

    Public Overridable Function [select](Of T As New)(ByVal oXmlDoc As XmlDocument) As List(Of T)
        Return New List(Of T)
    End Function

    Public Overridable Function [select](Of T As New, U As New)(ByVal bComplexObject As Boolean, ByVal oXmlDoc As XmlDocument) As List(Of T)
        Return New List(Of T)
    End Function

    Public Overridable Function [select](Of T As New)(ByVal bComplexObject As Boolean, Optional ByVal strWhereClause As String = "") As List(Of T)
        Return New List(Of T)
    End Function

    Public Overridable Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal oXmlDoc As XmlDocument, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As List(Of T)
        Return New List(Of T)
    End Function

    ''' <summary>
    ''' The base ignores the complex flag, the where object and the relation type, and answers as an
    ''' unfiltered select with an empty where string.
    ''' </summary>
    Public Overridable Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal oWhereIDClauseObj As U, Optional argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As List(Of T)
        Return [select](Of T)("")
    End Function

    Public Overridable Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, ByVal oXmlDoc As XmlDocument, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As List(Of T)
        Return New List(Of T)
    End Function

    Public Overridable Function [select](Of T As New, U)(ByVal bComplexObject As Boolean, ByVal bComplexParent As Boolean, ByVal oWhereClauseObj As U, Optional ByVal argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As List(Of T)
        Return New List(Of T)
    End Function

    ''' <summary>
    ''' Like the overload above, this forwards with an empty where string, so the where object and
    ''' relation type have no effect unless it is overridden.
    ''' </summary>
    Public Overridable Function [select](Of T As New, U)(ByVal oWhereIDClauseObj As U, Optional argRelationType As clsFieldDescriptorFKAttribute.enRelationType = clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation) As List(Of T)
        Return [select](Of T)("")
    End Function

    ''' <summary>
    ''' argRelationTypes may be empty because it is a ParamArray. The base ignores both the
    ''' ArrayList and the relation types and forwards to the where-string overload.
    ''' </summary>
    Public Overridable Function [select](Of T As New)(ByVal alWhereClauseObj As ArrayList, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As List(Of T)
        Return [select](Of T)("")
    End Function

    ''' <summary>
    ''' Same forwarding as above; bHierarchicalFKRelations is also ignored by the base.
    ''' </summary>
    Public Overridable Function [select](Of T As New)(ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As List(Of T)
        Return [select](Of T)("")
    End Function

    ''' <summary>
    ''' Unlike the two overloads above, this one and the remaining overloads return an empty list
    ''' directly rather than forwarding, so they stay empty unless overridden themselves.
    ''' </summary>
    Public Overridable Function [select](Of T As New)(ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal oXmlDoc As XmlDocument, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As List(Of T)
        Return New List(Of T)
    End Function

    Public Overridable Function [select](Of T As New)(ByVal bComplexObject As Boolean, ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As List(Of T)
        Return New List(Of T)
    End Function

    ''' <summary>
    ''' The complex parent flag comes before the complex object flag here, the reverse of the
    ''' overload at 553, so callers must match this order.
    ''' </summary>
    Public Overridable Function [select](Of T As New)(ByVal bComplexParent As Boolean, ByVal bComplexObject As Boolean, ByVal alWhereClauseObj As ArrayList, ByVal bHierarchicalFKRelations As Boolean, ByVal oXmlDoc As XmlDocument, ByVal ParamArray argRelationTypes() As clsFieldDescriptorFKAttribute.enRelationType) As List(Of T)
        Return New List(Of T)
    End Function

#End Region

End Class

End Namespace
