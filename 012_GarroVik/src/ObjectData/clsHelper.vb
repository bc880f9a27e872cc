' Holds one help text entry (short and long text, text area, tooltip, bitmap path, language, GUI
' element), with its properties mapped by attributes to Help table columns. It serializes itself
' to XML through the store's helper. Three shared fields exist only to carry foreign-key
' descriptors to the parameter definition, parameter group and language tables. Language is stored
' as an integer and exposed again as enLanguage. The loaded Bitmap sits beside its persisted path
' without a column of its own.
Imports Garrovik.SQLDBXMLStore
Imports Garrovik.SRG.clsCultureSettings

Namespace ObjectData
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.Help)> _
Public Class clsHelper
    Implements SQLDBXMLStore.ISerializationInterface

    <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Parameter_defID", enTableNames.PCParameterDefinition, SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_ParamDef As Object

    <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_P_Group_MappingID", enTableNames.PCParameterGroup, SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_GroupMapping As Object

    ''' <summary>
    ''' Links FK_LanguageID, the column behind Language, to the Language table's ID.
    ''' </summary>
    <SQLDBXMLStore.clsFieldDescriptorFK(SQLDBXMLStore.clsFieldDescriptorFKAttribute.enScope.ANY, "FK_LanguageID", enTableNames.Language, SQLDBXMLStore.clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")> _
    Private Shared oFK_Language As Object

    Private intID As Integer
    ''' <summary>
    ''' Starts at 1, the same value the FK_LanguageID descriptor gives as its default.
    ''' </summary>
    Private intLanguage As Integer = 1
    Private strShorttext As String = ""
    Private strLongtext As String = ""
    Private strTextarea As String = ""
    Private strToottip As String = ""
    Private oBitmap As System.Drawing.Bitmap
    Private strBitmapPath As String = ""
    Private intFKGUIElementTypeID As Integer


    <SQLDBXMLStore.clsFieldDescriptor("ID", GetType(Integer), CInt(-1), True, enTableNames.Help, True)> _
    Public Property ID() As Integer
        Get
            Return intID
        End Get
        Set(value As Integer)
            intID = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("FK_LanguageID", GetType(Integer), CInt(1), True, enTableNames.Help, True)> _
    Public Property Language() As Integer
        Get
            Return intLanguage
        End Get
        Set(value As Integer)
            intLanguage = value
        End Set
    End Property

    Public Property LanguageEn() As enLanguage
        Get
            ' CType does not check the value, so an integer with no matching enLanguage member
            ' comes back as that raw number cast to the enum.
            Return CType(intLanguage, enLanguage)
        End Get
        Set(value As enLanguage)
            ' Stores the enum's underlying integer, so Language and LanguageEn always show the
            ' same value.
            intLanguage = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("Short_Text", GetType(String), "", False, enTableNames.Help, False)> _
    Public Property Shorttext() As String
        Get
            Return strShorttext
        End Get
        Set(value As String)
            strShorttext = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("Long_Text", GetType(String), "", False, enTableNames.Help, False)> _
    Public Property Longtext() As String
        Get
            Return strLongtext
        End Get
        Set(value As String)
            strLongtext = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("Textarea", GetType(String), "", False, enTableNames.Help, False)> _
    Public Property Textarea() As String
        Get
            Return strTextarea
        End Get
        Set(value As String)
            strTextarea = value
        End Set
    End Property

    ''' <summary>
    ''' Persisted under the column name Tooltip.
    ''' </summary>
    <SQLDBXMLStore.clsFieldDescriptor("Tooltip", GetType(String), "", False, enTableNames.Help, False)> _
    Public Property Toottip() As String
        Get
            Return strToottip
        End Get
        Set(value As String)
            strToottip = value
        End Set
    End Property

    <SQLDBXMLStore.clsFieldDescriptor("Bitmap", GetType(String), Nothing, False, enTableNames.Help, False)> _
    Public Property BitmapPath() As String
        Get
            Return strBitmapPath
        End Get
        Set(value As String)
            strBitmapPath = value
            Me.loadBitmap()
        End Set
    End Property
    ''' <summary>
    ''' Has no field descriptor, so the image itself is not mapped to the Help table; only
    ''' BitmapPath is.
    ''' </summary>
    Public Property Bitmap() As System.Drawing.Bitmap
        Get
            Return oBitmap
        End Get
        Set(value As System.Drawing.Bitmap)
            oBitmap = value
        End Set
    End Property

    ''' <summary>
    ''' The descriptor default is -1, while the field itself starts at 0 until it is set.
    ''' </summary>
    <SQLDBXMLStore.clsFieldDescriptor("FK_GUI_ElementID", GetType(Integer), CInt(-1), False, enTableNames.Help, True)> _
    Public Property GUI_ElementID() As Integer
        Get
            Return intFKGUIElementTypeID
        End Get
        Set(value As Integer)
            intFKGUIElementTypeID = value
        End Set
    End Property

    Public Overrides Function toString() As String
        ' The ID is printed without a label, ahead of the short text.
        Return String.Format("Helper: {0} {1} Long: {2} Area: {3} Tooltip: {4}", Me.intID, Me.Shorttext, Me.Longtext, Me.Textarea, Me.Toottip)
    End Function

    Private Sub loadBitmap()
    End Sub
    Public Function toXML() As String Implements SQLDBXMLStore.ISerializationInterface.toXML
        ' Serializes this object alone, unlike clsFWStruct, which writes one fragment per build.
        Return SQLDBXMLStore.clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, True, True)
    End Function

End Class
End Namespace
