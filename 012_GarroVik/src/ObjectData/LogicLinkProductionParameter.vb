' Data record of an integer ID, a byte-array value and an ACL layout, whose attributes tag each
' property with a field name and the LogicLinkProductionParameter table, and whose toXML
' serializes it through the shared XML helper.
Imports Garrovik.SQLDBXMLStore
Namespace ObjectData
<clsClassDescriptorAttribut(enTableNames.LogicLinkProductionParameter)>
Public Class LogicLinkProductionParameter
    Implements Garrovik.SQLDBXMLStore.ISerializationInterface
    Private iID As Integer
    Private aValue() As Byte
    Private enACL As enACL_Layout

    <clsFieldDescriptor("ID", GetType(Integer), -1, False, enTableNames.LogicLinkProductionParameter, False)>
    Public Property ID() As Integer
        Get
            Return Me.iID
        End Get
        Set(ByVal value As Integer)
            Me.iID = value
        End Set
    End Property

    ''' <summary>
    ''' Get and Set pass the array reference itself, so outside changes to that array alter this
    ''' record.
    ''' </summary>
    <clsFieldDescriptor("Value", GetType(Byte()), 0, False, enTableNames.LogicLinkProductionParameter, False)>
    Public Property Value() As Byte()
        Get
            Return Me.aValue
        End Get
        Set(ByVal value As Byte())
            Me.aValue = value
        End Set
    End Property

    ''' <summary>
    ''' The descriptor types this field as Integer, while the property exposes enACL_Layout.
    ''' </summary>
    <clsFieldDescriptor("ACL", GetType(Integer), 0, False, enTableNames.LogicLinkProductionParameter, False)>
    Public Property ACL() As enACL_Layout
        Get
            Return Me.enACL
        End Get
        Set(ByVal value As enACL_Layout)
            Me.enACL = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves ID at 0 and Value at Nothing.
    ''' </summary>
    Public Sub New()
    End Sub
    Public Sub New(ByVal iID As Integer, ByVal aValue() As Byte, ByVal enACL As enACL_Layout)
        Me.iID = iID
        Me.aValue = aValue
        Me.enACL = enACL
    End Sub

    Function toXML() As String Implements ISerializationInterface.toXML
        ' Only the helper's return value becomes the result; sRet starts as Nothing.
        Dim sRet As String = Nothing
        toXML = clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, sRet, False, True)
    End Function
End Class
End Namespace
