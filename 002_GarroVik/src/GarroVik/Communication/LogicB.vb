Imports GarroVik.Communication.Communication
Namespace GarroVik.Communication
    ''' <summary>
    ''' This is the class for LogicB control box
    ''' </summary>
    ''' <remarks> IMPORTANT NOTES 
    ''' Version history:
    ''' 1.0.0.0: Reference Version
    ''' </remarks> 
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class LogicB
        Inherits UnknownLogicXControlbox

#Region "Variable Declarations"
        'These variables have to be originated from interface IControlBox.
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LogicB"              'Controlbox identifier
        ''' <summary>
        ''' Shared and writable. A new value applies to all LogicB instances constructed afterwards.
        ''' </summary>
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LogicB   'Controlbox enum identifier


#End Region
#Region "Property getters and setters"
#End Region
#Region "Constructor"
        ''' <summary>
        ''' Passes the LogicB enum and identifier to UnknownLogicXControlbox, which provides all the
        ''' communication.
        ''' </summary>
        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
#End Region
#Region "Reading or Writing data to EEPROM"

#End Region
    End Class
End Namespace
