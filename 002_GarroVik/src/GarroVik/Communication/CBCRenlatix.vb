' Declares the CBC-RENLATIX controlbox, which only supplies its name and device enum value to
' UnknownXCPControlbox.
Namespace Garrovik.Communication
    ''' <summary>
    ''' This Class represents a CBC-RENLATIX ControlboX.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CBCRenlatix
        Inherits UnknownXCPControlbox
        Friend Shadows Shared C_CONTROLBOX_IDENTIFIER As String = "CBC-RENLATIX"
        Friend Shadows Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.CBCRenlatix
        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            ' Shared fields are initialized before any instance is built, so both values are
            ' already set when the base constructor receives them.
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class
End Namespace
