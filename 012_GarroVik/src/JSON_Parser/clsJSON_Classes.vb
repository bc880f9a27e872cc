' Plain data classes that JavaScriptSerializer fills from a JSON parameter description and writes
' back to it. A RootObject holds named groups of Parameter entries, and each Parameter holds a
' tree of Subgroups. Subgroups hold Fields or further Subgroups, and each Field carries a
' FieldDescription with its type, bit layout, units and allowed values. Members marked
' ScriptIgnore are skipped by the serializer and give code read-only views of the same backing
' fields. FieldDescription keeps a single enum list and a mode flag, so the list appears under
' AllowedValues or under AllowedFlags, never under both.
Imports System.Web.Script.Serialization

Namespace JSON_Parser
''' <summary>
''' One named, described value of an enumeration. Flag, Value and Value_Flag all read and write the
''' same m_Value_Flag, so when a JSON entry carries both Flag and Value, whichever is assigned last
''' wins.
''' </summary>
Public Class AllowedEnum
    Public Sub New()

    End Sub

    Private m_Value_Flag As Integer
    Private m_Name As String
    Private m_Description As String

    ' Eigentlich Flag
    Public Property Flag() As Integer
        Get
            Return m_Value_Flag
        End Get
        Set(value As Integer)
            m_Value_Flag = value
        End Set
    End Property

    ' Kann nicht deserialisiert werden.
    Public Property Value() As Integer
        Get
            Return m_Value_Flag
        End Get
        Set(value As Integer)
            m_Value_Flag = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(value As String)
            m_Description = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the serializer so the shared number is not written a third time; code can read
    ''' it here whether the JSON used Flag or Value.
    ''' </summary>
    <ScriptIgnore()>
    Public ReadOnly Property Value_Flag() As Integer
        Get
            Return m_Value_Flag
        End Get
    End Property
End Class

''' <summary>
''' One allowed numeric interval. Max is a Long while Min is an Integer, so an upper bound above
''' Integer.MaxValue, such as 4294967295, still fits.
''' </summary>
Public Class AllowedNumericRange
    Public Property Min() As Integer
        Get
            Return m_Min
        End Get
        Set(value As Integer)
            m_Min = value
        End Set
    End Property
    Private m_Min As Integer
    Public Property Max() As Long
        Get
            Return m_Max
        End Get
        Set(value As Long)
            m_Max = value
        End Set
    End Property
    Private m_Max As Long
End Class

''' <summary>
''' Describes how one field is stored and which values it accepts. AllowedValues and AllowedFlags
''' expose one shared enum list, and bEnumsUsedAsFlag decides which of the two returns it;
''' AllowedRanges and AllowedASCIIRanges likewise share m_AllowedRanges.
''' </summary>
Public Class FieldDescription
    Private m_Type As String
    Private m_ActualSizeInBits As Integer
    Private m_BitOffset As Integer
    Private m_Hint As String

    ' Allowed enum is binary flagged.
    ' If so all defined entries are initially deactivated.
    ' If enum is used as a flag, the IsFlag variable should be set.
    Private m_AllowedEnum As List(Of AllowedEnum)

    ' If an Field is parsed the flag information is preserved
    Private bEnumsUsedAsFlag As Boolean

    Private m_Units As String

    ' Allowed signed or unsigned ranges.
    Private m_AllowedRanges As List(Of AllowedNumericRange)

    Private m_MaxLength As Integer?
    Private m_MinLength As Integer?

    Private m_NumberOfElements As Integer?

    ''' <summary>
    ''' Returns the enum list only in plain-enum mode; in flag mode it returns Nothing and the list
    ''' is read through AllowedFlags instead.
    ''' </summary>
    Public Property AllowedValues() As List(Of AllowedEnum)
        Get

            If bEnumsUsedAsFlag Then
                Return Nothing
            End If

            Return m_AllowedEnum
        End Get
        Set(value As List(Of AllowedEnum))
            ' Any assignment, even Nothing, switches back to plain-enum mode.
            m_AllowedEnum = value
            ' Flag muss deaktiviert werden, bevor die property AllowedValues bearbeitet wird!
            bEnumsUsedAsFlag = False
        End Set
    End Property

    Public Property Type() As String
        Get
            Return m_Type
        End Get
        Set(value As String)
            m_Type = value
        End Set
    End Property

    Public Property ActualSizeInBits() As Integer
        Get
            Return m_ActualSizeInBits
        End Get
        Set(value As Integer)
            m_ActualSizeInBits = value
        End Set
    End Property

    Public Property BitOffset() As Integer
        Get
            Return m_BitOffset
        End Get
        Set(value As Integer)
            m_BitOffset = value
        End Set
    End Property

    Public Property Hint() As String
        Get
            Return m_Hint
        End Get
        Set(value As String)
            m_Hint = value
        End Set
    End Property

    ''' <summary>
    ''' Counterpart of AllowedValues for flag mode: returns the shared list only while
    ''' bEnumsUsedAsFlag is True.
    ''' </summary>
    Public Property AllowedFlags() As List(Of AllowedEnum)
        Get
            If bEnumsUsedAsFlag = False Then
                Return Nothing
            End If

            Return m_AllowedEnum
        End Get
        Set(value As List(Of AllowedEnum))
            ' A Nothing assignment is ignored in plain-enum mode, so a null AllowedFlags arriving
            ' after AllowedValues does not erase the list. Trace: AllowedValues = list of 3 sets
            ' the mode to False; AllowedFlags = Nothing then exits here, and AllowedValues still
            ' returns 3 entries. In flag mode a Nothing does clear the list, and the mode stays
            ' True.
            If value Is Nothing AndAlso Not bEnumsUsedAsFlag Then
                Exit Property
            End If
            m_AllowedEnum = value
            ' Flag Signalisieren damit Enum abgelehnt wird.
            bEnumsUsedAsFlag = True
        End Set
    End Property

    Public Property Units() As String
        Get
            Return m_Units
        End Get
        Set(value As String)
            m_Units = value
        End Set
    End Property

    Public Property AllowedRanges() As List(Of AllowedNumericRange)
        Get
            Return m_AllowedRanges
        End Get
        Set(value As List(Of AllowedNumericRange))
            m_AllowedRanges = value
        End Set
    End Property

    Public Property MaxLength() As Integer?
        Get
            Return m_MaxLength
        End Get
        Set(value As Integer?)
            m_MaxLength = value
        End Set
    End Property

    Public Property MinLength() As Integer?
        Get
            Return m_MinLength
        End Get
        Set(value As Integer?)
            m_MinLength = value
        End Set
    End Property

    ''' <summary>
    ''' Second name for m_AllowedRanges: assigning either this or AllowedRanges replaces what both
    ''' return, so JSON carrying both keys keeps only the one assigned last.
    ''' </summary>
    Public Property AllowedASCIIRanges() As List(Of AllowedNumericRange)
        Get
            Return m_AllowedRanges
        End Get
        Set(value As List(Of AllowedNumericRange))
            m_AllowedRanges = value
        End Set
    End Property

    Public Property NumberOfElements() As Integer?
        Get
            Return m_NumberOfElements
        End Get
        Set(value As Integer?)
            m_NumberOfElements = value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the serializer; tells code which of AllowedValues or AllowedFlags currently
    ''' carries the enum list.
    ''' </summary>
    <ScriptIgnore()>
    Public ReadOnly Property UseEnumFlags() As Boolean
        Get
            Return bEnumsUsedAsFlag
        End Get
    End Property

    ''' <summary>
    ''' Returns the enum list whatever the mode, for code that reads entries without caring whether
    ''' they are flags.
    ''' </summary>
    <ScriptIgnore()>
    Public ReadOnly Property UsedEnum() As List(Of AllowedEnum)
        Get
            Return m_AllowedEnum
        End Get
    End Property

    <ScriptIgnore()>
    Public ReadOnly Property UsedRanges() As List(Of AllowedNumericRange)
        Get
            Return m_AllowedRanges
        End Get
    End Property

End Class

''' <summary>
''' One field of a parameter structure, with its byte size and byte offset inside that structure
''' plus its FieldDescription.
''' </summary>
Public Class Field

    Private m_Name As String
    Private m_UUID As Integer
    Private m_SizeInStructureInBytes As Integer
    Private m_OffsetInStructureInBytes As Integer

    Private m_FieldDescription As FieldDescription

    Public Property Name() As String
        Get
            Return m_Name
        End Get
        Set(value As String)
            m_Name = value
        End Set
    End Property

    Public Property UUID() As Integer
        Get
            Return m_UUID
        End Get
        Set(value As Integer)
            m_UUID = value
        End Set
    End Property

    Public Property SizeInStructureInBytes() As Integer
        Get
            Return m_SizeInStructureInBytes
        End Get
        Set(value As Integer)
            m_SizeInStructureInBytes = value
        End Set
    End Property

    Public Property OffsetInStructureInBytes() As Integer
        Get
            Return m_OffsetInStructureInBytes
        End Get
        Set(value As Integer)
            m_OffsetInStructureInBytes = value
        End Set
    End Property

    Public Property FieldDescription() As FieldDescription
        Get
            Return m_FieldDescription
        End Get
        Set(value As FieldDescription)
            m_FieldDescription = value
        End Set
    End Property
End Class

''' <summary>
''' Node of the recursive parameter tree. Fields and Subgroups stay Nothing unless assigned, so code
''' walking the tree must allow for either being Nothing.
''' </summary>
Public Class Subgroup

    Private m_SubgroupDescription As String
    Private m_Fields As List(Of Field)

    ' Dev Subgroup can hold other subgroups => recoursive
    ' Prod group is filled with fields directly
    Private m_Subgroups As List(Of Subgroup)

    Public Property SubgroupDescription() As String
        Get
            Return m_SubgroupDescription
        End Get
        Set(value As String)
            m_SubgroupDescription = value
        End Set
    End Property

    Public Property Fields() As List(Of Field)
        Get
            Return m_Fields
        End Get
        Set(value As List(Of Field))
            m_Fields = value
        End Set
    End Property

    Public Property Subgroups() As List(Of Subgroup)
        Get
            Return m_Subgroups
        End Get
        Set(value As List(Of Subgroup))
            m_Subgroups = value
        End Set
    End Property
End Class

''' <summary>
''' One parameter entry with its numeric identifiers and total size in bytes; its fields are laid
''' out in the Subgroups tree.
''' </summary>
Public Class Parameter

    Private m_ParameterDescription As String
    Private m_SizeInBytes As Integer
    Private m_API_ID As Integer
    Private m_RuntimeParameterID As Integer
    Private m_SystemParameterID As Integer
    Private m_prodParameterID As Integer
    Private m_ACLfieldUUID As Integer

    Private m_Subgroups As List(Of Subgroup)

    Public Property ParameterDescription() As String
        Get
            Return m_ParameterDescription
        End Get
        Set(value As String)
            m_ParameterDescription = value
        End Set
    End Property

    Public Property SizeInBytes() As Integer
        Get
            Return m_SizeInBytes
        End Get
        Set(value As Integer)
            m_SizeInBytes = value
        End Set
    End Property

    Public Property API_ID() As Integer
        Get
            Return m_API_ID
        End Get
        Set(value As Integer)
            m_API_ID = value
        End Set
    End Property

    Public Property RuntimeParameterID() As Integer
        Get
            Return m_RuntimeParameterID
        End Get
        Set(value As Integer)
            m_RuntimeParameterID = value
        End Set
    End Property

    Public Property SystemParameterID() As Integer
        Get
            Return m_SystemParameterID
        End Get
        Set(value As Integer)
            m_SystemParameterID = value
        End Set
    End Property

    Public Property prodParameterID() As Integer
        Get
            Return m_prodParameterID
        End Get
        Set(value As Integer)
            m_prodParameterID = value
        End Set
    End Property

    Public Property ACLfieldUUID() As Integer
        Get
            Return m_ACLfieldUUID
        End Get
        Set(value As Integer)
            m_ACLfieldUUID = value
        End Set
    End Property

    Public Property Subgroups() As List(Of Subgroup)
        Get
            Return m_Subgroups
        End Get
        Set(value As List(Of Subgroup))
            m_Subgroups = value
        End Set
    End Property
End Class

Public Class RootObject
    Private m_Product As String
    Private m_JSONStructureVersion As String
    Private m_ParameterVersion As String

    ''' <summary>
    ''' Nothing until Groups is set. Reading Groups before that returns an empty list; iterating
    ''' DictionaryGroups before that fails on the Nothing dictionary.
    ''' </summary>
    Private dicGroups As Dictionary(Of String, List(Of Parameter))

    Public Property Product() As String
        Get
            Return m_Product
        End Get
        Set(value As String)
            m_Product = value
        End Set
    End Property

    Public Property JSONStructureVersion() As String
        Get
            Return m_JSONStructureVersion
        End Get
        Set(value As String)
            m_JSONStructureVersion = value
        End Set
    End Property

    Public Property ParameterVersion() As String
        Get
            Return m_ParameterVersion
        End Get
        Set(value As String)
            m_ParameterVersion = value
        End Set
    End Property

    ''' <summary>
    ''' Each read builds a new list, so renaming a returned Group or adding a Group does not reach
    ''' dicGroups. The Parameter lists inside are the stored instances, though, so changes to them
    ''' do reach it. The setter discards earlier groups; two groups with the same GroupName make
    ''' Dictionary.Add throw ArgumentException, and value must not be Nothing.
    ''' </summary>
    Public Property Groups() As List(Of Group)
        Get
            Return ConcertDicGroupToClass()
        End Get
        Set(value As List(Of Group))
            dicGroups = New Dictionary(Of String, List(Of Parameter))
            For Each oGroup As Group In value
                dicGroups.Add(oGroup.GroupName, oGroup.Parameters)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Hidden from the serializer. Gives code lookup of a group's parameter list by name and
    ''' returns the same dictionary instance the Groups setter built.
    ''' </summary>
    <ScriptIgnore()>
    Public ReadOnly Property DictionaryGroups() As Dictionary(Of String, List(Of Parameter))
        Get
            Return dicGroups
        End Get
    End Property

    ''' <summary>
    ''' Wraps each dictionary entry in a Group through the two-argument constructor. With groups A
    ''' (2 parameters) and B (empty list) set earlier, it yields two Groups whose Parameters are
    ''' those very lists.
    ''' </summary>
    Private Function ConcertDicGroupToClass() As List(Of Group)
        Dim lstGroups As New List(Of Group)
        If dicGroups Is Nothing Then
            Return lstGroups
        End If
        For Each g As KeyValuePair(Of String, List(Of Parameter)) In dicGroups
            lstGroups.Add(New Group(g.Key, g.Value))
        Next
        Return lstGroups
    End Function
End Class

''' <summary>
''' Name and parameter-list pair used as the JSON shape of one group; RootObject converts it to and
''' from its dictionary entries.
''' </summary>
Public Class Group
    Private m_GroupName As String
    Public Property GroupName() As String
        Get
            Return m_GroupName
        End Get
        Set(value As String)
            m_GroupName = value
        End Set
    End Property

    Private m_Parameters As List(Of Parameter)
    Public Property Parameters() As List(Of Parameter)
        Get
            Return m_Parameters
        End Get
        Set(value As List(Of Parameter))
            m_Parameters = value
        End Set
    End Property

    ''' <summary>
    ''' The serializer needs this parameterless constructor to create instances before it assigns
    ''' properties.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Stores the given list itself, so this Group and RootObject's dictionary share it.
    ''' </summary>
    Public Sub New(m_GroupName As String, m_Parameters As List(Of Parameter))
        Me.m_GroupName = m_GroupName
        Me.m_Parameters = m_Parameters
    End Sub

End Class

End Namespace
