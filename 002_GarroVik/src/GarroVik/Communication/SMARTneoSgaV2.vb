' Declares the SMARTneo 2G sga control box as an UnknownXCPControlbox, which forwards its port
' wrapper, device enum and base identifier string to the base constructor.
Imports System.ComponentModel

Namespace Garrovik.Communication

    <EditorBrowsableAttribute(EditorBrowsableState.Always)> _
    Public Class SMARTneoSgaV2 : Inherits UnknownXCPControlbox

        ''' <summary>
        ''' The base identifier lacks the "-sga" part that the -1 and -2 variants carry.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G"
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo2G-sga-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo2G-sga-2"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = Communication.EnumDevice.SMARTneoSgaV2

        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

End Namespace
