Imports GarroVik.Communication.Communication
Namespace GarroVik.Communication
    ''' <summary>
    ''' This is our base class for LogicSx v1 family
    ''' </summary>
    ''' <remarks> IMPORTANT NOTES 
    ''' Version history:
    ''' 1.0.0.0: Reference Version
    ''' </remarks> 
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class LogicS
        Inherits UnknownLogicXControlbox

#Region "Variable Declarations"
        'These variables have to be originated from interface IControlBox.
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LogicS"         'Controlbox identifier
        ''' <summary>
        ''' Shared and writable. A new value changes what later LogicS instances pass to the base.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LogicS   'Controlbox enum identifier


#End Region
#Region "Property getters and setters"


#End Region
#Region "Constructor"

        ''' <summary>
        ''' Only the LogicS enum and identifier differ from UnknownLogicXControlbox; the base
        ''' handles everything else.
        ''' </summary>
        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
#End Region
#Region "Reading or Writing data to EEPROM"


#End Region
    End Class
End Namespace
