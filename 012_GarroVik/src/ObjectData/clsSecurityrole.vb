' Holds one security role row, its description, flags, level and login strings, and mapped to the
' SecurityRole table through field descriptor attributes. The LD flag and LDLevel are read by
' clsPCParameterGroup.isParameterGroupVisible, where an LD role at level 2 or above sees every
' group. IsLD and IsDTEnabled are read-only views of the same fields as LD and DT, while
' IsEditable and IsVisible carry no descriptor and exist only on the object.
#Region "Imports"


Imports Garrovik.SQLDBXMLStore

#End Region ' Imports

Namespace ObjectData
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.SecurityRole)> _
Public Class clsSecurityrole
    Implements ISerializationInterface

#Region "Fields"

    Private intID As Integer

    Private strDescription As String

    ''' <summary>
    ''' Backs both LD and IsLD, so setting LD changes what IsLD returns.
    ''' </summary>
    Private bLD As Boolean = False

    Private bDT As Boolean = False

    ''' <summary>
    ''' Starts at 0, matching the descriptor's default, so a new role does not get the level 2
    ''' bypass.
    ''' </summary>
    Private intLDLevel As Integer = 0


    Private bEditable As Boolean
    Private bVisible As Boolean

    Private strUser As String
    Private strPwd As String

#End Region ' Fields

#Region "Properties"

    <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.SecurityRole, True)> _
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptor("S_Role_Description", GetType(String), "", False, enTableNames.SecurityRole, False)> _
    Public Property Description() As String
        Get
            Return strDescription
        End Get
        Set(ByVal value As String)
            strDescription = value
        End Set
    End Property

    <clsFieldDescriptor("S_LD", GetType(Boolean), False, False, enTableNames.SecurityRole, False)> _
    Public Property LD() As Boolean
        Get
            Return bLD
        End Get
        Set(ByVal value As Boolean)
            bLD = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only alias of LD without a field descriptor, so only LD describes the S_LD column.
    ''' </summary>
    Public ReadOnly Property IsLD() As Boolean
        Get
            Return bLD
        End Get
    End Property

    <clsFieldDescriptor("S_DT", GetType(Boolean), False, False, enTableNames.SecurityRole, False)> _
    Public Property DT() As Boolean
        Get
            Return bDT
        End Get
        Set(ByVal value As Boolean)
            bDT = value
        End Set
    End Property

    Public ReadOnly Property IsDTEnabled() As Boolean
        Get
            Return bDT
        End Get
    End Property

    ''' <summary>
    ''' Compared against 2 in the group visibility check, and only when LD is also set.
    ''' </summary>
    <clsFieldDescriptor("S_LDLevel", GetType(Integer), 0, False, enTableNames.SecurityRole, False)> _
    Public Property LDLevel() As Integer
        Get
            Return intLDLevel
        End Get
        Set(ByVal value As Integer)
            intLDLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Carries no field descriptor, unlike the column-backed properties.
    ''' </summary>
    Public Property IsEditable() As Boolean
        Get
            Return bEditable
        End Get
        Set(ByVal value As Boolean)
            bEditable = value
        End Set
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return bVisible
        End Get
        Set(ByVal value As Boolean)
            bVisible = value
        End Set
    End Property

    <clsFieldDescriptor("S_User", GetType(String), "", False, enTableNames.SecurityRole, False)> _
    Public Property SecurityRoleName() As String
        Get
            Return strUser
        End Get
        Set(ByVal value As String)
            strUser = value
        End Set
    End Property

    <clsFieldDescriptor("S_Pwd", GetType(String), "", False, enTableNames.SecurityRole, False)> _
    Public Property UserPwd() As String
        Get
            Return strPwd
        End Get
        Set(ByVal value As String)
            strPwd = value
        End Set
    End Property

#End Region ' Properties

#Region "Methods"

    ''' <summary>
    ''' Returns the ID rather than the description, so lists that display the object show the
    ''' number.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ID.ToString
    End Function

    ''' <summary>
    ''' Serialises every described property; the two True flags differ from those
    ''' clsPCParameterGroup passes.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Return clsXmlHelper.getXmlStringFromObject(Of clsSecurityrole)(Me, Nothing, Nothing, Nothing, True, True)
    End Function

#End Region ' Methods

End Class ' clsSecurityrole
End Namespace
