' Declares the Flex Comfort controlbox, an UnknownXCPControlbox subclass defined only by its name
' strings and device enum value.
Namespace Garrovik.Communication
    ''' <summary>
    ''' This Class represents a Flex ControlboX.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class FlexComfort
        Inherits UnknownXCPControlbox
        Friend Shadows Shared C_CONTROLBOX_IDENTIFIER As String = "FlexC"
        ''' <summary>
        ''' The TP and Mercury names repeat FlexC, and the alternative is FLEX Comfort. None of
        ''' these three reaches the base constructor, which gets only the primary name and the enum.
        ''' </summary>
        Friend Shadows Shared C_CONTROLBOX_TP_IDENTIFIER As String = "FlexC"
        Friend Shadows Shared C_CONTROLBOX_MERCURY_IDENTIFIER As String = "FlexC"
        Friend Shadows Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "FLEX Comfort"
        Friend Shadows Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.FLEXComfort
        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class
End Namespace
