' Data classes for two Garrovik database tables that link control boxes to firmware:
' clsCBFWInterlock holds one interlock row with its own ID, a control box and up to three firmware
' references (base, target, LCL), and clsCBFWMapping holds a control box and firmware pair.
' Attributes on the properties describe their columns, and attributes on untyped shared fields
' describe the foreign-key links to the ControlBox and Firmware tables. Both classes produce XML
' by passing themselves to clsXmlHelper. An interlock whose target or LCL ID is zero or negative
' counts as having no such firmware.
Imports Garrovik.SQLDBXMLStore

Namespace ObjectData
''' <summary>
''' Data class to hold the information about the interlock with other firmware.
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.CBFWInterlock)> _
Public Class clsCBFWInterlock
    Implements ISerializationInterface

    ''' <summary>
    ''' BaseFirmware, TargetFirmware and LCLFirmware each tag one of the three foreign keys below
    ''' that all point at the Firmware table, so the three relations can be told apart.
    ''' </summary>
    Public Enum enFK_RelationType
        'Choose this type for default relations
        DefaultRelation
        'Choose this type for multiple relations to the same table field in the same class
        BaseFirmware
        TargetFirmware
        LCLFirmware
    End Enum

    ''' <summary>
    ''' This untyped shared field is never assigned here; it only carries the attribute that links
    ''' the FK_ControlBoxID column to the ControlBox table with the default relation type.
    ''' </summary>
    <clsFieldDescriptorFKAttribute(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlBoxID", enTableNames.ControlBox)> _
    Private Shared oFKControlbox
    ''' <summary>
    ''' The three firmware keys share the Firmware target table, so each attribute passes its own
    ''' enFK_RelationType value as a fourth argument.
    ''' </summary>
    <clsFieldDescriptorFKAttribute(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Base_FirmwareID", enTableNames.Firmware, enFK_RelationType.BaseFirmware)> _
    Private Shared oFK_FP_Base_Firmware
    <clsFieldDescriptorFKAttribute(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_Target_FirmwareID", enTableNames.Firmware, enFK_RelationType.TargetFirmware)> _
    Private Shared oFK_FP_Target_Firmware
    <clsFieldDescriptorFKAttribute(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_LCL_FirmwareID", enTableNames.Firmware, enFK_RelationType.LCLFirmware)> _
    Private Shared oFK_FP_LCL_Firmware

    ''' <summary>
    ''' Backing fields start at 0 until set, and IsEndpoint and AreLCLSupported treat 0 as "no
    ''' firmware".
    ''' </summary>
    Private intID As Integer
    Private intFK_ControlboxID As Integer
    Private intFK_Base_FirmwareID As Integer
    Private intFK_Target_FirmwareID As Integer
    Private intFK_LCL_FirmwareID As Integer

    <clsFieldDescriptorAttribute("ID", GetType(Integer), -1, True, enTableNames.CBFWInterlock, True)> _
Public Property ID() As Integer
        Get
            Return Me.intID
        End Get
        Set(ByVal value As Integer)
            Me.intID = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("FK_ControlBoxID", GetType(Integer), -1, False, enTableNames.CBFWInterlock, True)> _
    Public Property FK_ControlBoxID() As Integer
        Get
            Return Me.intFK_ControlboxID
        End Get
        Set(ByVal value As Integer)
            Me.intFK_ControlboxID = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("FK_Base_FirmwareID", GetType(Integer), -1, False, enTableNames.CBFWInterlock, True)> _
    Public Property FK_Base_FirmwareID() As Integer
        Get
            Return Me.intFK_Base_FirmwareID
        End Get
        Set(ByVal value As Integer)
            Me.intFK_Base_FirmwareID = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("FK_Target_FirmwareID", GetType(Integer), -1, False, enTableNames.CBFWInterlock, True)> _
    Public Property FK_Target_FirmwareID() As Integer
        Get
            Return Me.intFK_Target_FirmwareID
        End Get
        Set(ByVal value As Integer)
            Me.intFK_Target_FirmwareID = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("FK_LCL_FirmwareID", GetType(Integer), -1, False, enTableNames.CBFWInterlock, True)> _
    Public Property FK_LCL_FirmwareID() As Integer
        Get
            Return Me.intFK_LCL_FirmwareID
        End Get
        Set(ByVal value As Integer)
            Me.intFK_LCL_FirmwareID = value
        End Set
    End Property

    ''' <summary>
    ''' True when no target firmware is referenced; for example a target ID of 0 or -1 gives True,
    ''' and 5 gives False.
    ''' </summary>
    Public ReadOnly Property IsEndpoint As Boolean
        Get
            Return FK_Target_FirmwareID <= 0
        End Get
    End Property

    Public ReadOnly Property AreLCLSupported As Boolean
        Get
            ' The threshold matches IsEndpoint: an LCL ID of 0 or any negative ID counts as none.
            Return FK_LCL_FirmwareID > 0
        End Get
    End Property

    ''' <summary>
    ''' The message string is handed to the helper but is not read afterwards, so only the returned
    ''' XML text reaches the caller.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Dim strXmlMsg As String = Nothing
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strXmlMsg)
    End Function

End Class

''' <summary>
''' Data class to holds the information about the Firmware, which is stored in which Controlbox
''' </summary>
''' <remarks></remarks>
<Serializable()> _
<clsClassDescriptorAttribut(enTableNames.CBFWMapping)> _
Public Class clsCBFWMapping
    Implements ISerializationInterface

    ''' <summary>
    ''' Same pattern as in clsCBFWInterlock, but only one firmware key exists here, so no relation
    ''' type is needed to tell links apart.
    ''' </summary>
    <clsFieldDescriptorFKAttribute(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_ControlBoxID", enTableNames.ControlBox)> _
    Private Shared oFKControlbox
    <clsFieldDescriptorFKAttribute(clsFieldDescriptorFKAttribute.enScope.ANY, "FK_FirmwareID", enTableNames.Firmware)> _
    Private Shared oFK_FP_Firmware

    ''' <summary>
    ''' The class has no ID field; each instance carries just these two keys.
    ''' </summary>
    Private intFK_ControlboxID As Integer
    Private intFK_FirmwareID As Integer

    <clsFieldDescriptorAttribute("FK_ControlboxID", GetType(Integer), -1, True, enTableNames.CBFWMapping, True)> _
    Public Property FK_ControlboxID() As Integer
        Get
            Return Me.intFK_ControlboxID
        End Get
        Set(ByVal value As Integer)
            Me.intFK_ControlboxID = value
        End Set
    End Property

    <clsFieldDescriptorAttribute("FK_FirmwareID", GetType(Integer), -1, True, enTableNames.CBFWMapping, True)> _
    Public Property FK_FirmwareID() As Integer
        Get
            Return Me.intFK_FirmwareID
        End Get
        Set(ByVal value As Integer)
            Me.intFK_FirmwareID = value
        End Set
    End Property

    ''' <summary>
    ''' Same XML path as clsCBFWInterlock.toXML.
    ''' </summary>
    Public Function toXML() As String Implements ISerializationInterface.toXML
        Dim strXmlMsg As String = Nothing
        Return clsXmlHelper.getXmlStringFromObject(Me, Nothing, Nothing, strXmlMsg)
    End Function

End Class
End Namespace
