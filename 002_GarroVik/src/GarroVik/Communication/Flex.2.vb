' Declares the FLEX controlbox as a subclass of UnknownLogicXControlbox that adds no behaviour of
' its own; its constructor only hands the port, its enum value and its identifier to the base
' class.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class Flex : Inherits UnknownLogicXControlbox

    Friend Const CONTROLBOX_CONFIRMBYTE_FLEX As Byte = &HC5
    Friend Const EEPROM_WERKAUFTRAG_FLEX As Integer = &H3B8
    ''' <summary>
    ''' The serial offset lies two bytes above EEPROM_WERKAUFTRAG_FLEX (&amp;H3BA - &amp;H3B8 = 2),
    ''' so that field has at most two bytes before the serial begins.
    ''' </summary>
    Friend Const EEPROM_SERIAL_FLEX As Integer = &H3BA

    ''' <summary>
    ''' Identifer shall by unique accross all app-related controlbox-types
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "FLEX"
    Friend Shared C_CONTROLBOX_ENUM As Communication.EnumDevice = Communication.EnumDevice.FLEX
    Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub

End Class
End Namespace
