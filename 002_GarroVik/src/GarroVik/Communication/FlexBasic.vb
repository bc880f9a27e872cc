' Declares the Flex Basic controlbox, which passes its FlexB name and device enum value to
' UnknownXCPControlbox.
Namespace Garrovik.Communication
    ''' <summary>
    ''' This Class represents a Flex Basic ControlboX.
    ''' </summary>
    ''' <remarks></remarks>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
    Public Class FlexBasic
        Inherits UnknownXCPControlbox
        Friend Shadows Shared C_CONTROLBOX_IDENTIFIER As String = "FlexB"
        ''' <summary>
        ''' Shared initializers run in textual order, so this copies FlexB only while it stays below
        ''' the identifier. If it were moved above, it would read Nothing.
        ''' </summary>
        Friend Shadows Shared C_CONTROLBOX_DISPLAYNAME As String = C_CONTROLBOX_IDENTIFIER
        Friend Shadows Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.FLEXBasic
        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class
End Namespace
