Imports Garrovik.SQLDBXMLStore

Namespace ObjectData

    ''' <summary>
    ''' One parameter of a LOGICdrive adaptive or factory parameter file (LDA, LFP): its ID, name,
    ''' value text, unit, limits, verify mode and write protection. LOGICdriveParameter adds the
    ''' controls that edit it.
    ''' </summary>
    <clsClassDescriptorAttribut(enTableNames.LogicDriveAFParameter)>
    Public Class clsLOGICdriveAFParameter
        Implements IAFParameter
        Implements ISerializationInterface

        ''' <summary>
        ''' Holds no value. It only carries the descriptor that ties FK_DefinitionID to the ID
        ''' column of the LogicDriveAFParameterDefinition table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DefinitionID", enTableNames.LogicDriveAFParameterDefinition, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, True, "ID")>
        Private Shared oFKDefinition As Object

        Private strName As String = ""
        Private strValue As String = ""
        Private oVerify As EnumVerify
        Private oWriteProtection As EnumWriteProtection

        Public Sub New()
        End Sub

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.LogicDriveAFParameter, True)>
        Public Property ID() As Integer = -1 Implements IAFParameter.ID

        <clsFieldDescriptor("FK_DefinitionID", GetType(Integer), -1, False, enTableNames.LogicDriveAFParameter, False)>
        Public Property FK_DefinitionID() As Integer = -1

        <clsFieldDescriptor("Name", GetType(String), "", False, enTableNames.LogicDriveAFParameter, False)>
        Public Overridable Property Name() As String Implements IAFParameter.Name
            Get
                Return strName
            End Get
            Set(value As String)
                strName = value
            End Set
        End Property

        <clsFieldDescriptor("Value", GetType(String), "", False, enTableNames.LogicDriveAFParameter, False)>
        Public Overridable Property Value() As String
            Get
                Return strValue
            End Get
            Set(value As String)
                strValue = value
            End Set
        End Property

        ''' <summary>
        ''' The enum is described as an Integer column with default 0.
        ''' </summary>
        <clsFieldDescriptor("Verify", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameter, False)>
        Public Overridable Property Verify() As EnumVerify Implements IAFParameter.Verify
            Get
                Return oVerify
            End Get
            Set(value As EnumVerify)
                oVerify = value
            End Set
        End Property

        <clsFieldDescriptor("WriteProtection", GetType(Integer), 0, False, enTableNames.LogicDriveAFParameter, False)>
        Public Overridable Property WriteProtectionEnum() As EnumWriteProtection Implements IAFParameter.WriteProtectionEnum
            Get
                Return oWriteProtection
            End Get
            Set(value As EnumWriteProtection)
                oWriteProtection = value
            End Set
        End Property

        <clsFieldDescriptor("Unit", GetType(String), "", False, enTableNames.LogicDriveAFParameter, False)>
        Public Property Unit() As String = ""

        <clsFieldDescriptor("Min", GetType(Long), 0, False, enTableNames.LogicDriveAFParameter, False)>
        Public Property Min() As Long

        <clsFieldDescriptor("Max", GetType(Long), 0, False, enTableNames.LogicDriveAFParameter, False)>
        Public Property Max() As Long

        ''' <summary>
        ''' Short form "ID: Name = Value", e.g. "5: Speed = 12".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return ID & ": " & Name & " = " & Value
        End Function

        Public Function toXML() As String Implements ISerializationInterface.toXML
            ' Passes clsLOGICdriveAFParameter as the type argument. The LFP 2 subclass passes its
            ' own type from its shadowing toXML.
            Return clsXmlHelper.getXmlStringFromObject(Of clsLOGICdriveAFParameter)(Me, Nothing, Nothing, Nothing, False, True)
        End Function

    End Class

    ''' <summary>
    ''' One parameter of a LOGICdrive 2 factory parameter file (LFP 2).
    ''' </summary>
    <clsClassDescriptorAttribut(enTableNames.LogicDrive2FactoryParameter)>
    Public Class clsLOGICdrive2FactoryParameter
        Inherits clsLOGICdriveAFParameter

        ''' <summary>
        ''' Like oFKDefinition, it only carries a descriptor; here FK_DefinitionID points to the ID
        ''' of the LogicDrive2FactoryParameterSetDefinition table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_DefinitionID", enTableNames.LogicDrive2FactoryParameterSetDefinition, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, True, "ID")>
        Private Shared oFKDefinition2 As Object

        ''' <summary>
        ''' This is Shadows, not Overrides. A call through a variable of this type runs this
        ''' version, while a call through the base type or through ISerializationInterface runs the
        ''' base toXML. The set definition's loop uses this type, so it gets this version.
        ''' </summary>
        Public Shadows Function toXML() As String
            Return clsXmlHelper.getXmlStringFromObject(Of clsLOGICdrive2FactoryParameter)(Me, Nothing, Nothing, Nothing, False, True)
        End Function

    End Class

    ''' <summary>
    ''' A LOGICdrive 2 factory parameter set as the LFP 2 file holds it: the config revision, the
    ''' parameters and the factory EEPROM image (Base64 in "parameterImage").
    ''' </summary>
    <clsClassDescriptorAttribut(enTableNames.LogicDrive2FactoryParameterSetDefinition)>
    Public Class clsLOGICdrive2FactoryParameterSetDefinition
        Implements ISerializationInterface

        ''' <summary>
        ''' ParameterList, EpromImage and FilePath carry no field descriptor. toXML writes the
        ''' parameters and the image itself.
        ''' </summary>
        Public Property ParameterList As List(Of clsLOGICdrive2FactoryParameter) = New List(Of clsLOGICdrive2FactoryParameter)
        Public Property EpromImage As Byte() = New Byte() {}
        Public Property FilePath As String = ""

        Public Sub New()
        End Sub

        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.LogicDrive2FactoryParameterSetDefinition, True)>
        Public Property ID() As Integer = -1

        <clsFieldDescriptor("ConfigRevision", GetType(String), "0.0.0", False, enTableNames.LogicDrive2FactoryParameterSetDefinition, False)>
        Public Property ConfigRevision() As String = "0.0.0"

        ''' <summary>
        ''' Text that Version.TryParse rejects, such as "1" (one component) or "abc", becomes 0.0.0.
        ''' "1.2" gives version 1.2.
        ''' </summary>
        Public ReadOnly Property ConfigRevisionVersion() As Version
            Get
                Dim oVersion As Version = Nothing
                If Not Version.TryParse(ConfigRevision, oVersion) Then oVersion = New Version(0, 0, 0)
                Return oVersion
            End Get
        End Property

        ''' <summary>
        ''' A second name for EpromImage; both read and write the same array.
        ''' </summary>
        Public Property ParameterImage() As Byte()
            Get
                Return EpromImage
            End Get
            Set(value As Byte())
                EpromImage = value
            End Set
        End Property

        ''' <summary>
        ''' Writes the set's own fields, then each parameter's XML, then the image as Base64 in
        ''' CDATA inside parameterImage. The set's closing tag comes last, so parameters and image
        ''' sit inside it. A Nothing image is written as an empty array.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Dim sb As New Text.StringBuilder
            sb.Append(clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, False))
            For Each oPar As clsLOGICdrive2FactoryParameter In ParameterList
                sb.Append(oPar.toXML())
            Next
            sb.Append("<parameterImage>")
            sb.Append(clsXmlHelper.getCDataEncoded(Convert.ToBase64String(If(EpromImage, New Byte() {}))))
            sb.Append("</parameterImage>")
            sb.Append(clsXmlHelper.getClosingTagFromObject(GetType(clsLOGICdrive2FactoryParameterSetDefinition)))
            Return sb.ToString()
        End Function

    End Class

End Namespace
