' Defines the CBC-KB controlbox type by fixing its name strings and device enum value. It hands
' the primary name and the enum to the UnknownXCPControlbox constructor, and all other behaviour
' comes from that base class.
Namespace Garrovik.Communication
    ''' <summary>
    ''' This Class represents a CBC-KB ControlboX. The CBC-KB ControlboX will not use the Multi-Fault-Entry-Feature.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CBCKB
        Inherits UnknownXCPControlbox
        Friend Shadows Shared C_CONTROLBOX_IDENTIFIER As String = "CBC-KB"
        ''' <summary>
        ''' The alternative name repeats the primary value. Neither it nor the two eco names below
        ''' is passed to the base constructor here.
        ''' </summary>
        Friend Shadows Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "CBC-KB"
        Friend Shadows Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "CBC-KB-e"
        Friend Shadows Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "CBC-KB-e+"
        Friend Shadows Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.CBCKB
        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class
End Namespace
