' Defines a device type whose behavior comes entirely from UnknownXCPControlbox. Its constructor
' only passes on the port, this type's EnumDevice value and its base identifier string.
Option Explicit On 
Option Strict On

Imports System.ComponentModel

Namespace GarroVik.Communication

    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class SMARTneoV2
        Inherits UnknownXCPControlbox
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G"
        ''' <summary>
        ''' Variant identifiers are the base identifier with "-1" or "-2" appended.
        ''' </summary>
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = C_CONTROLBOX_IDENTIFIER & "-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = C_CONTROLBOX_IDENTIFIER & "-2"
        Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-OV-1"
        Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-OV-2"
        Friend Shared C_CONTROLBOX_OV_SENSORENABLED_SUFFIX As String = "-C2.1"
        Friend Shared C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX As String = "-C2.0"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.SMARTneoV2

        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class

End Namespace
