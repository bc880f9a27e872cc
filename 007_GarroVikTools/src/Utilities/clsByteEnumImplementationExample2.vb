' Implements class-based enumerations in which each member is a named instance carrying a key, in
' two designs. In the instance-based design (clsEnumBaseType and clsComparableEnumBaseType), each
' member holds references to a name-to-key dictionary and a member list. clsEnumBaseTypeHelper
' hands one such pair to every member it registers, so those members all see the same collections.
' clsByteEnumImplementationExample2 keeps one helper in a shared field, creates it when its first
' member is built, and sends every named constructor through it. In the shared design
' (clsEnumBaseTypeShared and clsByteEnumShared), the registry sits in shared fields, one per
' closed generic type, and constructors fill it. Both designs reject a repeated name with
' ArgumentException but accept repeated keys, and lookups walk the member list in insertion order.
Imports System.Collections.ObjectModel

Namespace Utilities
Public Class clsByteEnumImplementationExample2
    Inherits clsComparableEnumBaseType(Of Byte)
    Implements IEnumTypeImplementation

    ''' <summary>
    ''' These members are built in declaration order while the type initializes. The first one
    ''' creates the shared helper, and all five land in its dictionary and list, so GetValues on any
    ''' of them lists Awful2 through Awesome2 with keys 1 to 5. A repeated name here would throw
    ''' during type initialization.
    ''' </summary>
    Public Shared ReadOnly Awful As New clsByteEnumImplementationExample2("Awful2", 1)
    Public Shared ReadOnly Bad As New clsByteEnumImplementationExample2("Bad2", 2)
    Public Shared ReadOnly Medium As New clsByteEnumImplementationExample2("Medium2", 3)
    Public Shared ReadOnly Good As New clsByteEnumImplementationExample2("Good2", 4)
    Public Shared ReadOnly Awesome As New clsByteEnumImplementationExample2("Awesome2", 5)

    ''' <summary>
    ''' This is the single helper for the class, and its dictionary and list are the ones every
    ''' member registered through it points to.
    ''' </summary>
    Private Shared EBTH As clsEnumBaseTypeHelper(Of Byte, clsComparableEnumBaseType(Of Byte))


    Public Sub New()
        ' The implementing method is private and has another name, so it is reached through the
        ' interface cast. It runs first in every constructor, which guarantees EBTH exists before
        ' AddEnumBaseTypeHelper uses it.
        CType(Me, IEnumTypeImplementation).InitEnumBaseTypeHelper()
    End Sub

    Public Sub New(strName As String, btValue As Byte)
        ' Chaining to Me.New() leaves the parameterless base constructors in charge, so Name and
        ' Key are set, and the name is registered, only by the helper's Add below.
        Me.New()
        AddEnumBaseTypeHelper(strName, btValue)
    End Sub

    Private Shadows Sub IEnumTypeImplementation_InitEnumBaseTypeHelper() Implements IEnumTypeImplementation.InitEnumBaseTypeHelper 'Init EnumBaseTypeHelper for this Class
        ' The helper is built from the first instance that reaches this point and reused after
        ' that. Its constructor wires that instance's EnumsDict and EnumValues to the helper's
        ' collections.
        If EBTH Is Nothing Then EBTH = New clsEnumBaseTypeHelper(Of Byte, clsComparableEnumBaseType(Of Byte))(Me) 'If instance not already created, create new instance -> at this point This.EnumsDict = Nothing and This.Values = Nothing
    End Sub

    Private Shadows Sub AddEnumBaseTypeHelper(strName As String, btValue As Byte)
        EBTH.Add(Me, strName, btValue)
    End Sub
End Class

''' <summary>
''' Hands one dictionary and one list to each member passed to it, so members registered through the
''' same helper share them.
''' </summary>
Public Class clsEnumBaseTypeHelper(Of T, U As {clsEnumBaseType(Of T, U), IComparable(Of T)})
    Public dicEnums As Dictionary(Of String, T)
    Public lstEnumValues As List(Of clsEnumBaseType(Of T, U))

    Public Sub New(o As clsEnumBaseType(Of T, U))
        ' dicEnums and lstEnumValues are instance fields, so inside the constructor they are
        ' always Nothing and fresh collections are always created.
        If dicEnums Is Nothing OrElse lstEnumValues Is Nothing Then
            dicEnums = New Dictionary(Of String, T)
            lstEnumValues = New List(Of clsEnumBaseType(Of T, U))
        End If
        ' Only a member lacking a collection is attached here; a member that already has both
        ' keeps its own.
        If o.EnumsDict Is Nothing OrElse o.EnumValues Is Nothing Then
            o.EnumsDict = dicEnums
            o.EnumValues = lstEnumValues
        End If
    End Sub

    Public Sub New(o As clsEnumBaseType(Of T, U), strName As String, btValue As T)
        Me.New(o)
        Add(o, strName, btValue)
    End Sub

    Public Sub Add(o As clsEnumBaseType(Of T, U), strName As String, btValue As T)
        If dicEnums Is Nothing OrElse lstEnumValues Is Nothing Then
            dicEnums = New Dictionary(Of String, T)
            lstEnumValues = New List(Of clsEnumBaseType(Of T, U))
        End If
        If o.EnumsDict Is Nothing OrElse o.EnumValues Is Nothing Then
            o.EnumsDict = dicEnums
            o.EnumValues = lstEnumValues
        End If
        ' o.Add runs on o itself. It sets o's Name and Key, records the name in the shared
        ' dictionary and appends o to the shared list. A name already present throws
        ' ArgumentException.
        o.Add(CType(o, U), strName, btValue)
    End Sub
End Class

Public Class clsComparableEnumBaseType(Of V As IComparable(Of V))
    Inherits clsEnumBaseType(Of V, clsComparableEnumBaseType(Of V))
    Implements IComparable(Of V)

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The base constructor records the name in this instance's EnumsDict, creating it when
    ''' Nothing, and AddMe then appends the instance to EnumValues.
    ''' </summary>
    Public Sub New(strName As String, btValue As V)
        MyBase.New(strName, btValue)
        AddMe(Me)
    End Sub

    ''' <summary>
    ''' Orders by key first and falls back to name only on equal keys. Both parts compare the other
    ''' value against this one, so a positive result means the other is larger. For example, this
    ''' key 2 against other key 5 gives 5.CompareTo(2), which is positive.
    ''' </summary>
    Public Overloads Function CompareTo(oOther As clsComparableEnumBaseType(Of V)) As Integer
        CompareTo = CompareToKey(oOther.Key)
        If CompareTo = 0 Then
            CompareTo = CompareToName(oOther.Name)
        End If
    End Function

    Public Overloads Function CompareToKey(oOther As V) As Integer
        CompareToKey = oOther.CompareTo(Key)
    End Function

    ''' <summary>
    ''' The interface view compares keys only, so the base GetByKey matches on key regardless of
    ''' name.
    ''' </summary>
    Private Overloads Function IsComparable_of_V_CompareTo(oOther As V) As Integer Implements IComparable(Of V).CompareTo
        Return CompareToKey(oOther)
    End Function

    ''' <summary>
    ''' String.CompareTo uses the current culture's comparison rules.
    ''' </summary>
    Public Overloads Function CompareToName(sOther As String) As Integer
        CompareToName = sOther.CompareTo(Name)
    End Function

    ''' <summary>
    ''' Returns True at the first member equal in both key and name, and False when the list is
    ''' empty.
    ''' </summary>
    Public Overloads Function IsDefined(oOther As clsComparableEnumBaseType(Of V)) As Boolean
        Dim bolReturn As Boolean = False
        For Each enuMyEnum As clsEnumBaseType(Of V, clsComparableEnumBaseType(Of V)) In GetValues()
            bolReturn = CType(enuMyEnum, clsComparableEnumBaseType(Of V)).CompareTo(oOther) = 0
            If bolReturn Then Exit For
        Next
        Return bolReturn
    End Function

    Public Overloads Function IsNameDefined(sOther As String) As Boolean
        Dim bolReturn As Boolean = False
        For Each enuMyEnum As clsEnumBaseType(Of V, clsComparableEnumBaseType(Of V)) In GetValues()
            bolReturn = CType(enuMyEnum, clsComparableEnumBaseType(Of V)).CompareToName(sOther) = 0
            If bolReturn Then Exit For
        Next
        Return bolReturn
    End Function

    ''' <summary>
    ''' Matches on key alone, so a member with the same key but a different name counts as defined.
    ''' </summary>
    Public Overloads Function IsKeyDefined(oOther As V) As Boolean
        Dim bolReturn As Boolean = False
        For Each enuMyEnum As clsEnumBaseType(Of V, clsComparableEnumBaseType(Of V)) In GetValues()
            bolReturn = CType(enuMyEnum, clsComparableEnumBaseType(Of V)).CompareToKey(oOther) = 0
            If bolReturn Then Exit For
        Next
        Return bolReturn
    End Function

    ''' <summary>
    ''' Narrows the base result to this class; Nothing comes back when no member matches.
    ''' </summary>
    Public Shadows Function GetByKey(oValue As V) As clsComparableEnumBaseType(Of V)
        Return MyBase.GetByKey(oValue)
    End Function

    Public Shadows Function GetByName(sValue As String) As clsComparableEnumBaseType(Of V)
        Return MyBase.GetByName(sValue)
    End Function
End Class

Public MustInherit Class clsEnumBaseType(Of T, U As {clsEnumBaseType(Of T, U), IComparable(Of T)})
#Region "Properties"
    Private oKey As T
    Public Property Key As T
        Get
            Return oKey
        End Get
        Private Set(value As T)
            oKey = value
        End Set
    End Property
    ''' <summary>
    ''' Stays "UNDEFINED" for members made by the parameterless constructor until Add assigns a
    ''' name.
    ''' </summary>
    Private oName As String = "UNDEFINED"
    Public Property Name As String
        Get
            Return oName
        End Get
        Private Set(value As String)
            oName = value
        End Set
    End Property
#End Region

#Region "Creation"
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' EnumsDict and EnumValues are created here when still Nothing, unless a derived override
    ''' supplies them.
    ''' </summary>
    Public Sub New(strNewName As String, oNewValue As T)
        ' Name and Key are assigned before the duplicate check, so they keep the new values even
        ' when the constructor throws.
        Name = strNewName
        Key = oNewValue
        If EnumsDict Is Nothing Then EnumsDict = New Dictionary(Of String, T)
        If EnumValues Is Nothing Then EnumValues = New List(Of clsEnumBaseType(Of T, U))
        If EnumsDict.ContainsKey(strNewName) = False Then
            EnumsDict.Add(strNewName, oNewValue)
        Else
            Throw New ArgumentException($"EnumBase {GetType(U).Name} already contains an element with name ""{Name}"".")
        End If
    End Sub

    Protected Sub AddMe(o As U)
        If EnumsDict Is Nothing OrElse EnumValues Is Nothing Then
            EnumsDict = New Dictionary(Of String, T)
            EnumValues = New List(Of clsEnumBaseType(Of T, U))
        End If
        EnumValues.Add(o)
    End Sub

    Friend Sub SetEnum(o As U, strNewName As String, oNewValue As T)
        Name = strNewName
        Key = oNewValue
    End Sub

    Friend Overloads Sub Add(o As U)
        Add(o, o.Name, o.Key)
    End Sub
    ''' <summary>
    ''' Sets Name and Key on this instance, not on o; through the helper both are the same object.
    ''' As in the constructor, these assignments happen before the duplicate check.
    ''' </summary>
    Friend Overloads Sub Add(o As U, strNewName As String, oNewValue As T)
        Name = strNewName
        Key = oNewValue
        If EnumsDict Is Nothing OrElse EnumValues Is Nothing Then
            EnumsDict = New Dictionary(Of String, T)
            EnumValues = New List(Of clsEnumBaseType(Of T, U))
        End If
        If EnumsDict.ContainsKey(strNewName) = False Then
            EnumsDict.Add(strNewName, oNewValue)
            EnumValues.Add(o)
        Else
            Throw New ArgumentException($"EnumBase {GetType(U).Name} already contains an element with name ""{Name}"".")
        End If
    End Sub

    Friend Overridable Property EnumsDict As Dictionary(Of String, T)
    Friend Property EnumValues As List(Of clsEnumBaseType(Of T, U))
#End Region

#Region "Helper"
    ''' <summary>
    ''' Wraps the live list, so members added later still appear in the returned collection.
    ''' </summary>
    Public Function GetValues() As ReadOnlyCollection(Of clsEnumBaseType(Of T, U))
        Return EnumValues.AsReadOnly
    End Function

    ''' <summary>
    ''' Linear search through IComparable(Of T). With repeated keys, the earliest-added member wins:
    ''' two members with key 3 yield whichever was added first.
    ''' </summary>
    Protected Function GetByKey(oValue As T) As U
        For Each value As U In EnumValues
            If value.CompareTo(oValue) = 0 Then
                Return value
            End If
        Next
        Return Nothing
    End Function
    Protected Function GetByName(sValue As String) As U
        For Each value As U In EnumValues
            If value.Name?.CompareTo(sValue) = 0 Then
                Return value
            End If
        Next
        Return Nothing
    End Function
#End Region

    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class

''' <summary>
''' Closes the generic with V = Byte, so its members share the registry of clsEnumBaseTypeShared(Of
''' Byte, clsByteEnumShared(Of Byte)).
''' </summary>
Public Class clsByteEnumShared
    Inherits clsByteEnumShared(Of Byte)

    Public Sub New(strName As String, btValue As Byte)
        MyBase.New(strName, btValue)
    End Sub
End Class
''' <summary>
''' Each distinct V produces its own registry, because shared fields exist separately for every
''' closed generic type.
''' </summary>
Public MustInherit Class clsByteEnumShared(Of V As IComparable(Of Byte))
    Inherits clsEnumBaseTypeShared(Of Byte, clsByteEnumShared(Of V))
    Implements IComparable(Of clsEnumBaseTypeShared(Of Byte, clsByteEnumShared(Of V))), IComparable(Of Byte)

    Public Sub New(strName As String, btValue As Byte)
        MyBase.New(strName, btValue)
        ' AddMe runs only after the base constructor returns, so a rejected duplicate name never
        ' reaches the member list.
        AddMe(Me)
    End Sub

    Public Overloads Shared Function GetValues() As ReadOnlyCollection(Of clsByteEnumShared(Of V))
        Return clsEnumBaseTypeShared(Of Byte, clsByteEnumShared(Of V)).GetBaseValues
    End Function

    Public Overloads Shared Function GetByKey(btKey As Byte) As clsByteEnumShared(Of V)
        Return clsEnumBaseTypeShared(Of Byte, clsByteEnumShared(Of V)).GetBaseByValue(btKey)
    End Function

    Public Overloads Function IsDefined(oOther As clsByteEnumShared(Of V)) As Boolean
        Dim bolReturn As Boolean = False
        For Each enuMyEnum As clsByteEnumShared(Of V) In GetValues()
            bolReturn = enuMyEnum.CompareTo(oOther) = 0
            If bolReturn Then Exit For
        Next
        Return bolReturn
    End Function

    Public Overloads Function IsNameDefined(sOther As String) As Boolean
        Dim bolReturn As Boolean = False
        For Each enuMyEnum As clsByteEnumShared(Of V) In GetValues()
            bolReturn = enuMyEnum.CompareToName(sOther) = 0
            If bolReturn Then Exit For
        Next
        Return bolReturn
    End Function

    Public Overloads Function IsKeyDefined(oOther As Byte) As Boolean
        Dim bolReturn As Boolean = False
        For Each enuMyEnum As clsByteEnumShared(Of V) In GetValues()
            bolReturn = enuMyEnum.CompareToKey(oOther) = 0
            If bolReturn Then Exit For
        Next
        Return bolReturn
    End Function

    ''' <summary>
    ''' Same key-then-name order and the same other-versus-this sign as the instance-based class.
    ''' </summary>
    Public Overloads Function CompareTo(oOther As clsEnumBaseTypeShared(Of Byte, clsByteEnumShared(Of V))) As Integer Implements IComparable(Of clsEnumBaseTypeShared(Of Byte, clsByteEnumShared(Of V))).CompareTo
        CompareTo = CompareToKey(oOther.Key)
        If CompareTo = 0 Then
            CompareTo = CompareToName(oOther.Name)
        End If
    End Function

    Public Overloads Function CompareToKey(btOther As Byte) As Integer
        CompareToKey = btOther.CompareTo(Key)
    End Function

    Private Overloads Function IsComparable_of_Byte_CompareTo(btOther As Byte) As Integer Implements IComparable(Of Byte).CompareTo
        Return CompareToKey(btOther)
    End Function

    Public Overloads Function CompareToName(sOther As String) As Integer
        CompareToName = sOther.CompareTo(Name)
    End Function
End Class
Public MustInherit Class clsEnumBaseTypeShared(Of T, U As {clsEnumBaseTypeShared(Of T, U), IComparable(Of T)})
#Region "Properties"
    Public ReadOnly Key As T
    Public ReadOnly Name As String
#End Region

#Region "Creation"
    ''' <summary>
    ''' One dictionary per closed type, filled by every constructor and never emptied.
    ''' </summary>
    Private Shared dicEnums As New Dictionary(Of String, T)

    Public Sub New(strNewName As String, oNewValue As T)
        Name = strNewName
        Key = oNewValue
        If dicEnums.ContainsKey(strNewName) = False Then
            dicEnums.Add(strNewName, oNewValue)
        Else
            Throw New ArgumentException($"EnumBase {GetType(U).Name} already contains an element with name ""{Name}"".")
        End If
    End Sub
#End Region

#Region "Helper"
    ''' <summary>
    ''' Holds the members of the closed type in construction order; GetBaseValues and GetBaseByValue
    ''' both read it.
    ''' </summary>
    Private Shared lstEnumValues As New List(Of U)

    Protected Shared Sub AddMe(o As U)
        lstEnumValues.Add(o)
    End Sub

    Protected Shared Function GetBaseValues() As ReadOnlyCollection(Of U)
        Return lstEnumValues.AsReadOnly
    End Function

    ''' <summary>
    ''' Compares through IComparable(Of T), so only keys are checked; the first match wins and
    ''' Nothing is returned when none matches.
    ''' </summary>
    Protected Shared Function GetBaseByValue(oValue As T) As U
        For Each value As U In lstEnumValues
            If value.CompareTo(oValue) = 0 Then
                Return value
            End If
        Next
        Return Nothing
    End Function
#End Region

    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
End Namespace
