' Describes a LOGIClink device's parameter definition and one parameter's named values as objects
' that the SQLDBXMLStore helper turns into XML. Properties marked with clsFieldDescriptor become
' the stored fields. Values with no plain stored form, the config version and the value list, get
' a text property that converts both ways, and that text property is the one marked.
' LOGIClinkLLParameterDefinition passes its parameter and group lists to the helper as child
' collections. LogicLinkEnum has none and keeps all its entries in one text field, which also
' decides its equality.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData

    ''' <summary>
    ''' The parameter description of a LOGIClink device as the LLP file holds it: the device,
    ''' product variant, config version and parameter layer, with the parameters and groups as
    ''' child elements.
    ''' </summary>
    <clsClassDescriptorAttribut(enTableNames.LogicLinkLLParameterDefinition)>
    Public Class LOGIClinkLLParameterDefinition
        Implements ISerializationInterface

        ''' <summary>
        ''' These start as empty lists so callers can add to them at once; the full constructor
        ''' replaces them with the lists it is given, which may be Nothing.
        ''' </summary>
        Public Property Parameters As List(Of LOGIClinkParameter) = New List(Of LOGIClinkParameter)
        Public Property Groups As List(Of LogicLinkGroups) = New List(Of LogicLinkGroups)

        ''' <summary>
        ''' Stored as an integer with 0 as its default, while the property itself starts at UNKNOWN.
        ''' </summary>
        <clsFieldDescriptor("ParameterLayer", GetType(Integer), 0, False, enTableNames.LogicLinkLLParameterDefinition, False)>
        Public Property Parameter_Layer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers = Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers.UNKNOWN

        <clsFieldDescriptor("DeviceType", GetType(Integer), 0, False, enTableNames.LogicLinkLLParameterDefinition, False)>
        Public Property DeviceTypeEn As Global.GarroVik.Communication.Base.DataTypes.EDevice = Global.GarroVik.Communication.Base.DataTypes.EDevice.LOGIClink

        <clsFieldDescriptor("InternalProductVariant", GetType(Integer), 0, False, enTableNames.LogicLinkLLParameterDefinition, False)>
        Public Property InternalProductVariant As Communication.enInternalProductVariant

        ''' <summary>
        ''' This is not stored itself; ConfigVersionText is its stored form.
        ''' </summary>
        Public Property ConfigVersion As Version = New Version(0, 0)

        <clsFieldDescriptor("ConfigVersion", GetType(String), "0.0", False, enTableNames.LogicLinkLLParameterDefinition, False)>
        Public Property ConfigVersionText As String
            Get
                ' Nothing reads as an empty text, which the setter turns back into 0.0.
                Return If(ConfigVersion Is Nothing, "", ConfigVersion.ToString())
            End Get
            Set(value As String)
                Dim oVersion As Version = Nothing
                ' Version.TryParse needs at least major.minor: "1.4.2" gives 1.4.2, while "7", ""
                ' or "abc" give 0.0, so this setter never leaves ConfigVersion as Nothing.
                ConfigVersion = If(System.Version.TryParse(value, oVersion), oVersion, New Version(0, 0))
            End Set
        End Property

        ''' <summary>
        ''' A read-only alias returning the same Version instance as ConfigVersion.
        ''' </summary>
        Public ReadOnly Property Version As Version
            Get
                Return ConfigVersion
            End Get
        End Property

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The lists are kept as given, so the caller's later changes to them show in this object;
        ''' an omitted product variant becomes the enum's zero value.
        ''' </summary>
        Public Sub New(ByVal lstParameters As List(Of LOGIClinkParameter), ByVal lstGroups As List(Of LogicLinkGroups), ByVal oConfigVersion As Version, ByVal enParameterLayer As Global.GarroVik.Communication.Accessory.LOGIClink.EParameterLayers, Optional ByVal oInternalProductVariant As Communication.enInternalProductVariant = Nothing)
            Parameters = lstParameters
            Groups = lstGroups
            ConfigVersion = oConfigVersion
            Parameter_Layer = enParameterLayer
            InternalProductVariant = oInternalProductVariant
        End Sub

        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' Both lists are copied into ArrayLists for the helper, and a list that is Nothing
            ' just gives an empty collection.
            Dim alParameters As New ArrayList
            If Parameters IsNot Nothing Then alParameters.AddRange(Parameters)
            Dim alGroups As New ArrayList
            If Groups IsNot Nothing Then alGroups.AddRange(Groups)
            Return clsXmlHelper.getXmlStringFromObject(Me, alParameters, alGroups, Nothing, False, True)
        End Function

    End Class

    ''' <summary>
    ''' The named values a LOGIClink parameter may take (value, description, name); in XML one
    ''' text "value|description|name" per entry, entries split by ";".
    ''' </summary>
    <clsClassDescriptorAttribut(enTableNames.LogicLinkEnum)>
    Public Class LogicLinkEnum
        Implements ISerializationInterface

        ''' <summary>
        ''' Each entry is (value, description, name), the order in which EnumerationForXML writes
        ''' the three parts.
        ''' </summary>
        Public Property Enumeration As List(Of Tuple(Of Integer, String, String)) = New List(Of Tuple(Of Integer, String, String))

        Public Sub New()
        End Sub

        Public Sub New(ByVal lstEnumeration As List(Of Tuple(Of Integer, String, String)))
            Enumeration = lstEnumeration
        End Sub

        <clsFieldDescriptor("Enumeration", GetType(String), "", False, enTableNames.LogicLinkEnum, False)>
        Public Property EnumerationForXML As String
            Get
                ' For example, entries (0,"Off","OFF") and (1,"On","ON") give "0|Off|OFF;1|On|ON";
                ' the value is formatted with the invariant culture, so the text does not depend
                ' on the current culture.
                Return String.Join(";", Enumeration.Select(Function(e) e.Item1.ToString(Globalization.CultureInfo.InvariantCulture) & "|" & e.Item2 & "|" & e.Item3))
            End Get
            Set(value As String)
                ' A new list is always started, so an empty or Nothing text leaves no entries.
                Enumeration = New List(Of Tuple(Of Integer, String, String))
                If String.IsNullOrEmpty(value) Then Return
                For Each strEntry As String In value.Split(";"c)
                    Dim arParts() As String = strEntry.Split("|"c)
                    ' A piece that does not split into exactly three parts, such as "2|Auto", is
                    ' skipped; a first part that is not a number makes CInt throw.
                    If arParts.Length = 3 Then Enumeration.Add(Tuple.Create(CInt(arParts(0)), arParts(1), arParts(2)))
                Next
            End Set
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim oOther As LogicLinkEnum = TryCast(obj, LogicLinkEnum)
            ' Two objects are equal when they serialize to the same text, meaning the same entries
            ' in the same order; the same entries in another order count as different.
            Return oOther IsNot Nothing AndAlso Me.EnumerationForXML = oOther.EnumerationForXML
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The hash is taken from the same text that Equals compares, so equal objects give
            ' equal hashes.
            Return EnumerationForXML.GetHashCode()
        End Function

        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' No child collections are passed, because the whole value list travels in the
            ' Enumeration field.
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
        End Function

    End Class

End Namespace
