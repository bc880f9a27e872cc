' Declares the SMARTneo sga control box as an UnknownXCPControlbox, which forwards its port
' wrapper, device enum and base identifier string to the base constructor.
Imports System.ComponentModel

Namespace Garrovik.Communication

    <EditorBrowsableAttribute(EditorBrowsableState.Always)> _
    Public Class SMARTneoSga : Inherits UnknownXCPControlbox

        ''' <summary>
        ''' This base identifier, not the -1/-2 variants, is the string handed to the base
        ''' constructor.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo-sga"
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo-sga-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo-sga-2"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = Communication.EnumDevice.SMARTneoSga

        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

End Namespace
