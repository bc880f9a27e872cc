' Declares one concrete XCP control box class per device family. Each is a thin subclass of
' UnknownXCPControlbox that passes the caller's port wrapper, its own enum value and its primary
' identifier string to the base constructor, and adds no protocol behaviour of its own. LIBERTY
' and SimplicityFrame also override the two reconnect-after-firmware-flash timeout properties with
' their own equal constants, while the other classes keep whatever the base supplies. Variant
' identifier strings sit beside the primary one as Friend Shared fields, but none of them is
' passed to the base.
Imports Garrovik.Communication

Namespace Garrovik.Communication
''' <summary>Generisches XCP-Steuergerät</summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class LIBERTY
    Inherits UnknownXCPControlbox

    ''' <summary>
    ''' Min and max are equal, so the reconnect window after a flash narrows to the single value
    ''' 1000, in whatever unit the base class applies to these properties.
    ''' </summary>
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 1000
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 1000

    ''' <summary>
    ''' This primary identifier is the only string handed to the base constructor; the alternative
    ''' spelling below is not passed on.
    ''' </summary>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LIBERTY"
    Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "Liberty"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.LIBERTY

    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        ' Shared field initialisers run before the first instance constructor, so the enum and
        ' identifier read here already hold their values.
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub

    ''' <summary>
    ''' Replaces the base value with this class's constant; the Max override below does the same.
    ''' </summary>
    Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin As Integer
        Get
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
        End Get
    End Property

    Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax As Integer
        Get
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
        End Get
    End Property

End Class

''' <summary>Generisches XCP-Steuergerät</summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class SimplicityFrame
    Inherits UnknownXCPControlbox

    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN As Integer = 1000
    Public Const C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX As Integer = 1000

    ''' <summary>
    ''' The primary identifier differs from the class name, and the SIMPLICITYframe spelling is kept
    ''' only as the alternative field.
    ''' </summary>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "FRAMEcontrol-SFS"
    Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "SIMPLICITYframe"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SIMPLICITYframe

    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub

    Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMin As Integer
        Get
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN
        End Get
    End Property

    Public Overrides ReadOnly Property ReconnectAfterFirmwareFlashTimeoutMax As Integer
        Get
            Return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX
        End Get
    End Property

End Class

''' <summary>
''' Declares no timeout overrides, so both reconnect timeouts come from UnknownXCPControlbox.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class SMART2
    Inherits UnknownXCPControlbox

    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMART-2"
    ''' <summary>
    ''' The variant identifiers are stored next to the primary one, but only C_CONTROLBOX_IDENTIFIER
    ''' reaches the base constructor.
    ''' </summary>
    Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "SMART-e+-2"
    Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "SMART-e-2"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMART_2

    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub
End Class

''' <summary>
''' Same shape as SMART2, with its own enum value and identifiers and the inherited reconnect
''' timeouts.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class SMART2KB
    Inherits UnknownXCPControlbox

    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMART-2-KB"
    Friend Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "SMART-e-2-KB"
    Friend Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "SMART-e+-2-KB"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMART_2_KB

    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub
End Class

<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class SMARTneo
    Inherits UnknownXCPControlbox

    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo"
    Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo-1"
    Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo-2"

    ''' <summary>
    ''' These identifiers and suffix strings belong to another naming scheme and are only stored
    ''' here; nothing in this class combines them with the identifiers above.
    ''' </summary>
    Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-OV-1"
    Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-OV-2"
    Friend Shared C_CONTROLBOX_OV_SENSORENABLED_SUFFIX As String = "-C2.1"
    Friend Shared C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX As String = "-C2.0"

    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneo

    Public Sub New(oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub


End Class

<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class SMARTneoKB
    Inherits UnknownXCPControlbox

    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-KB"
    Friend Shared C_CONTROLBOX_KB1_IDENTIFIER As String = "SMARTneo-KB-1"
    Friend Shared C_CONTROLBOX_KB2_IDENTIFIER As String = "SMARTneo-KB-2"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoKB

    Public Sub New(oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub


End Class

''' <summary>
''' Same shape as SMARTneoKB, with its own identifiers and enum value.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class SMARTneoKBPro
    Inherits UnknownXCPControlbox

    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-pro-KB"
    Friend Shared C_CONTROLBOX_KB1_IDENTIFIER As String = "SMARTneo-pro-KB-1"
    Friend Shared C_CONTROLBOX_KB2_IDENTIFIER As String = "SMARTneo-pro-KB-2"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.SMARTneoKBPro

    Public Sub New(oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub


End Class

End Namespace
