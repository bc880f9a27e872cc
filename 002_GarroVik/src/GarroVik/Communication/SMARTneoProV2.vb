' Declares the SMARTneo 2G pro control box as an UnknownXCPControlbox, which forwards its port
' wrapper, device enum and base identifier to the base constructor. It also keeps a set of variant
' identifiers as shared strings.
Imports System.ComponentModel

Namespace Garrovik.Communication

    <EditorBrowsableAttribute(EditorBrowsableState.Always)> _
    Public Class SMARTneoProV2 : Inherits UnknownXCPControlbox

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G-pro"
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo2G-pro-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo2G-pro-2"
        ''' <summary>
        ''' These OV strings are identical to those in SMARTneoPro, while the other identifiers here
        ''' use the 2G prefix.
        ''' </summary>
        Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-pro-OV-1"
        Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-pro-OV-2"
        Friend Shared C_CONTROLBOX_1_SGA_IDENTIFIER As String = "SMARTneo2G-pro-sga-1"
        Friend Shared C_CONTROLBOX_2_SGA_IDENTIFIER As String = "SMARTneo2G-pro-sga-2"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = Communication.EnumDevice.SMARTneoProV2

        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            ' Only the plain base identifier is passed on; the numbered and sga variants are not
            ' used in this constructor.
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

End Namespace
