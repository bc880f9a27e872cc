Imports GarroVik.Communication.Communication
Namespace GarroVik.Communication
    ''' <summary>
    ''' This is our new controlbox class for instanation
    ''' </summary>
    ''' <remarks> IMPORTANT NOTES 
    ''' Version history:
    ''' 1.0.0.0: Reference Version
    ''' </remarks> 
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class LogicK
        Inherits UnknownLogicXControlbox

#Region "Variable Declarations"
        Private Const CLASS_VERSION As String = "1.0.0.0" 'Class library version
        ''' <summary>
        ''' Private and fixed at &amp;HE9. It is not visible to the base class or to other
        ''' control-box types.
        ''' </summary>
        Private Const CONTROLBOX_CONFIRMBYTE As Byte = &HE9 'Is the handshake code of a FCBI

        'These variables have to be originated from interface IControlBox.
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LogicK"          'Controlbox identifier
        ''' <summary>
        ''' Shared and writable. A new value applies to every LogicK constructed later.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LogicK 'Controlbox enum identifier


#End Region
#Region "Property getters and setters"

#End Region
#Region "Constructor"

        ''' <summary>
        ''' The base class receives the enum and identifier at construction, so they must be set
        ''' before any instance is created.
        ''' </summary>
        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

#End Region
#Region "Reading or Writing data to EEPROM"


#End Region
    End Class
End Namespace
