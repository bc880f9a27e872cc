Namespace Garrovik.Communication
    ''' <summary>
    ''' This Class represents a CBC-ElreRix. This ControlboX is the Mercury Semi (Flex with Master Bus)
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CBCLAZBOY
        Inherits UnknownXCPControlbox
        ''' <summary>
        ''' The primary name Flex-LAZ matches neither the class name nor the CBC-ELRERIX
        ''' alternative, and only this primary name goes to the base constructor.
        ''' </summary>
        Friend Shadows Shared C_CONTROLBOX_IDENTIFIER As String = "Flex-LAZ"
        Friend Shadows Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "CBC-ELRERIX"
        Friend Shadows Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.CBCLAZBOY
        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class
End Namespace
