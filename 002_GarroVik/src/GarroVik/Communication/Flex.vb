Imports GarroVik.Communication.Communication
Namespace GarroVik.Communication
    ''' <summary>
    ''' This is the class for FLEX control box
    ''' </summary>
    ''' <remarks> IMPORTANT NOTES 
    ''' Version history:
    ''' 1.0.0.0: Reference Version
    ''' </remarks> 
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class Flex
        Inherits UnknownLogicXControlbox

#Region "Variable Declarations"
        ''' <summary>
        ''' The serial address lies 2 bytes after EEPROM_WERKAUFTRAG_FLEX (&amp;H3BA - &amp;H3B8),
        ''' so that field must fit in 2 bytes to avoid overlapping the serial.
        ''' </summary>
        Friend Const CONTROLBOX_CONFIRMBYTE_FLEX As Byte = &HC5
        Friend Const EEPROM_WERKAUFTRAG_FLEX As Integer = &H3B8
        Friend Const EEPROM_SERIAL_FLEX As Integer = &H3BA

        'These variables have to be originated from interface IControlBox.
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "FLEX"        'Controlbox identifier
        ''' <summary>
        ''' These Shared fields are not ReadOnly. Changing one affects every Flex created
        ''' afterwards, because the constructor passes the current values to the base.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.FLEX 'Controlbox enum identifier


#End Region
#Region "Property getters and setters"
#End Region
#Region "Constructor"
        ''' <summary>
        ''' All behaviour comes from UnknownLogicXControlbox. This class only supplies the FLEX enum
        ''' and identifier.
        ''' </summary>
        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
#End Region
#Region "Reading or Writing data to EEPROM"
#End Region
    End Class
End Namespace
