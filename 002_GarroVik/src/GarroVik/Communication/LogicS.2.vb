' Declares the LogicS controlbox, a subclass of UnknownLogicXControlbox that adds no members
' beyond its enum value and identifier, both handed to the base constructor.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class LogicS : Inherits UnknownLogicXControlbox

    ''' <summary>
    ''' Identifer shall by unique accross all app-related controlbox-types
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LogicS"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.LogicS
    ''' <summary>
    ''' The identifier passed here must differ from those of the other controlbox types, as the
    ''' shared field's own summary requires.
    ''' </summary>
    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub

End Class
End Namespace
