Imports Garrovik.SQLDBXMLStore

Namespace ObjectData

    ''' <summary>
    ''' One value a drive test measures for a firmware (names for the curve and axis, its unit and
    ''' the actuator it belongs to; a negative actuator means none).
    ''' </summary>
    <Serializable()>
    <clsClassDescriptorAttribut(enTableNames.DriveTestParameter)>
    Public Class clsDriveTestParameter : Implements ISerializationInterface

        ''' <summary>
        ''' The descriptor default and the initializer are both -1, so a new instance matches the
        ''' column default.
        ''' </summary>
        <clsFieldDescriptor("ID", GetType(Integer), -1, True, enTableNames.DriveTestParameter, True)>
        Public Property ID() As Integer = -1

        <clsFieldDescriptor("FK_FirmwareID", GetType(Integer), -1, False, enTableNames.DriveTestParameter, True)>
        Public Property FK_FirmwareID() As Integer = -1

        ''' <summary>
        ''' The field holds no data. Its attribute declares that FK_FirmwareID refers to the ID of
        ''' the Firmware table.
        ''' </summary>
        <clsFieldDescriptorFK(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware, clsFieldDescriptorFKAttribute.enRelationType.DefaultRelation, False, "ID")>
        Private Shared oFKFirmware As Object

        ''' <summary>
        ''' Text properties start as "" to match their descriptor default, so a new instance never
        ''' serializes Nothing.
        ''' </summary>
        <clsFieldDescriptor("ParameterName", GetType(String), "", False, enTableNames.DriveTestParameter, False)>
        Public Property ParameterName() As String = ""

        <clsFieldDescriptor("ShortName", GetType(String), "", False, enTableNames.DriveTestParameter, False)>
        Public Property ShortName() As String = ""

        <clsFieldDescriptor("Unit", GetType(String), "", False, enTableNames.DriveTestParameter, False)>
        Public Property Unit() As String = ""

        <clsFieldDescriptor("AxisName", GetType(String), "", False, enTableNames.DriveTestParameter, False)>
        Public Property AxisName() As String = ""

        <clsFieldDescriptor("Actuator", GetType(Integer), -1, False, enTableNames.DriveTestParameter, False)>
        Public Property Actuator() As Integer = -1

        ''' <summary>
        ''' The helper's type argument is inferred from Me. The same flags are passed as in the
        ''' other ObjectData classes.
        ''' </summary>
        Public Function toXML() As String Implements ISerializationInterface.toXML
            Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, Nothing, False, True)
        End Function

    End Class

End Namespace
