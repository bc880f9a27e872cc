' Declares the LogicK controlbox as an UnknownLogicXControlbox subclass whose constructor passes
' the port, the LogicK enum value and the "LogicK" identifier to the base class; the private
' constants are visible only inside this class.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class LogicK : Inherits UnknownLogicXControlbox

    Private Const CLASS_VERSION As String = "1.0.0.0"

    Private Const CONTROLBOX_CONFIRMBYTE As Byte = &HE9

    ''' <summary>
    ''' Identifer shall by unique accross all app-related controlbox-types
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LogicK"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.LogicK
    ''' <summary>
    ''' ByRef on the port parameter is forwarded unchanged to the base constructor, which receives
    ''' the caller's wrapper reference.
    ''' </summary>
    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub

End Class
End Namespace
