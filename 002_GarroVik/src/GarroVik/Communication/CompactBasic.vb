' Declares the COMPACT-2 controlbox as an UnknownXCPControlbox subclass that differs only by its
' name strings and device enum value.
Namespace Garrovik.Communication
    ''' <summary>
    ''' This Class represents a Compact-2 ControlboX.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class CompactBasic
        Inherits UnknownXCPControlbox
        Friend Shadows Shared C_CONTROLBOX_IDENTIFIER As String = "COMPACT-2"
        ''' <summary>
        ''' The eco and eco-plus names follow the COMPACT-e-2 and COMPACT-e+-2 pattern. Only the
        ''' primary name reaches the base constructor.
        ''' </summary>
        Friend Shadows Shared C_CONTROLBOX_ECO_IDENTIFIER As String = "COMPACT-e-2"
        Friend Shadows Shared C_CONTROLBOX_ECO_PLUS_IDENTIFIER As String = "COMPACT-e+-2"
        Friend Shadows Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.COMPACT_2
        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class
End Namespace
