' Holds one firmware parameter group: its stored ID, name, order and local flag, an alignment
' value and its list of member parameters. toXML serializes the group through clsXmlHelper with
' that parameter list as its children, and the FK attribute on the shared field links the group to
' its firmware for the cascaded serialization.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData

<Serializable()> _
<clsClassDescriptorAttribut(Garrovik.SQLDBXMLStore.enTableNames.FWParameterGroup)> _
Public Class clsFWParametergroup
    Implements SQLDBXMLStore.ISerializationInterface
    Implements IComparable

    'Descriptors for cascading XML-Serializing
    <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.Any, "FK_FirmwareID", SQLDBXMLStore.enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFKFirmware As Object 'empty intentionally for reflection cascaded XML-serialization
    'used only to describe the FK, no properties

    Private oFWParameter As clsFWParamCommon
    ''' <summary>
    ''' Member parameters of the group. It may be Nothing, in which case toXML writes the group
    ''' without children.
    ''' </summary>
    Private lstFWParameter As List(Of clsFWParamCommon)
    Private intID As Integer
    Private strGroupname As String
    Private intOrder As Integer
    Private bLocalGroup As Boolean = False
    ''' <summary>
    ''' Starts at 1. It has no field descriptor, unlike the stored columns above, and nothing in
    ''' this class changes it.
    ''' </summary>
    Private iMaxAlignment As Integer = 1

    Public Sub New()
    End Sub

    Public Property FWParameterList() As List(Of clsFWParamCommon)
        Get
            Return Me.lstFWParameter
        End Get
        Set(ByVal value As List(Of clsFWParamCommon))
            Me.lstFWParameter = value
        End Set
    End Property
    <clsFieldDescriptor("ID", GetType(Integer), -1, True, SQLDBXMLStore.enTableNames.FWParameterGroup, True)> _
    Public Property ID() As Integer
        Get
            Return Me.intID
        End Get
        Set(ByVal value As Integer)
            Me.intID = value
        End Set
    End Property
    <clsFieldDescriptor("Groupname", GetType(String), -1, False, SQLDBXMLStore.enTableNames.FWParameterGroup, False)> _
    Public Property Groupname() As String
        Get
            Return Me.strGroupname
        End Get
        Set(ByVal value As String)
            Me.strGroupname = value
        End Set
    End Property
    <clsFieldDescriptor("PG_Order", GetType(Integer), -1, False, SQLDBXMLStore.enTableNames.FWParameterGroup, False)> _
    Public Property Order() As Integer
        Get
            Return Me.intOrder
        End Get
        Set(ByVal value As Integer)
            Me.intOrder = value
        End Set
    End Property
    <clsFieldDescriptor("PG_LocalGroup", GetType(Boolean), False, False, SQLDBXMLStore.enTableNames.FWParameterGroup, False)> _
    Public Property IsLocalGroup() As Boolean
        Get
            Return Me.bLocalGroup
        End Get
        Set(ByVal value As Boolean)
            Me.bLocalGroup = value
        End Set
    End Property
    Public Property MaxAlignment() As Integer
        Get
            Return Me.iMaxAlignment
        End Get
        Set(value As Integer)
            Me.iMaxAlignment = value
        End Set
    End Property

    Public Overrides Function ToString() As String
        ' The display text is only the group name. A group whose name is Nothing shows as an empty
        ' string.
        Return String.Format("{0}", Me.strGroupname)
    End Function

    Public Overloads Function CompareTo(ByVal o1 As Object) As Integer Implements IComparable.CompareTo
        ' Every comparison returns 0, so any two groups, whatever their Order, compare as equal.
        Return 0
    End Function
    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
        Dim children As New ArrayList
        ' The parameters are copied into an ArrayList, because clsXmlHelper takes its children in
        ' that form.
        If Not Me.lstFWParameter Is Nothing Then children.AddRange(Me.lstFWParameter)
        Return SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Of clsFWParametergroup)(Me, children, Nothing, Nothing, False, True)
    End Function

End Class

End Namespace
