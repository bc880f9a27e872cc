' Defines a control box that is the generic XCP-on-CAN box, fixed to one device enum and
' identifier string.
Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Class LOGICDriveKB : Inherits UnknownXCPOnCANControlbox

        ''' <summary>
        ''' Only this identifier and the enum reach the base constructor; this class never uses the
        ''' alternative spelling.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGICdrive-KB"
        Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "LOGICDriveKB"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LOGICdrive_KB

        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        ''' <summary>
        ''' Also forwards the given slave address bytes to the base class.
        ''' </summary>
        Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper, aSlaveAdress As Byte())
            MyBase.New(oSerialInterfaceInstance, aSlaveAdress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class

End Namespace
