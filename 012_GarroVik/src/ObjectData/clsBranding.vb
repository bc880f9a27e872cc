' A data class for one row of the Branding table, holding an ID, an integer branding code, a
' display name and an order value. BrandingEn reads and writes the same integer as the enBranding
' enum, toXML passes the object to clsXmlHelper, and ToString returns the name for display.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
''' <summary>
''' Datenklasse für ein Brand
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.Branding)> _
Public Class clsBranding
    Implements ISerializationInterface

    Private intID As Integer
    Private intBranding As Integer
    Private strName As String
    Private intOrder As Integer

    <clsFieldDescriptorAttribute("ID", GetType(Integer), -1, True, enTableNames.Branding, True)> _
Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(ByVal value As Integer)
            intID = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("Branding", GetType(Integer), 0, False, enTableNames.Branding)> _
    Public Property Branding As Integer
        Get
            Return intBranding
        End Get
        Set(value As Integer)
            intBranding = value
        End Set
    End Property

    ''' <summary>
    ''' This property has no field descriptor and shares intBranding with Branding, so both
    ''' properties always show the same value. Casting an integer that matches no enBranding member
    ''' does not throw; the number is returned as an enum value.
    ''' </summary>
    Public Property BrandingEn As enBranding
        Get
            Return CType(intBranding, enBranding)
        End Get
        Set(value As enBranding)
            intBranding = value
        End Set
    End Property


    <clsFieldDescriptorAttribute("B_Name", GetType(String), "", False, enTableNames.Branding)> _
Public Property Name() As String
        Get
            Return strName
        End Get
        Set(ByVal value As String)
            strName = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("B_Order", GetType(Integer), -1, False, enTableNames.Branding)> _
    Public Property Order As Integer
        Get
            Return intOrder
        End Get
        Set(value As Integer)
            intOrder = value
        End Set
    End Property


    Public Function toXML() As String Implements ISerializationInterface.toXML
        Dim strXmlMsg As String = Nothing
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strXmlMsg)
    End Function

    ''' <summary>
    ''' Gives the name as the display text, which is Nothing while Name has never been set.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Name
    End Function

End Class
End Namespace
