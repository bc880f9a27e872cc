Imports System.ComponentModel

Namespace Garrovik.Communication

    ''' <summary>
    ''' Describes one control box type to the shared base class: the constructor hands the base the
    ''' serial port wrapper together with this type's enum value and identifier string, and the
    ''' class adds no behaviour of its own.
    ''' </summary>
    <EditorBrowsableAttribute(EditorBrowsableState.Always)> _
    Public Class SMARTneoV2 : Inherits UnknownXCPControlbox

        ''' <summary>
        ''' Same string as SMARTneoSgaV2's identifier. The enum value is what separates them. The
        ''' suffix strings are not read here.
        ''' </summary>
        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "SMARTneo2G"
        Friend Shared C_CONTROLBOX_1_IDENTIFIER As String = "SMARTneo2G-1"
        Friend Shared C_CONTROLBOX_2_IDENTIFIER As String = "SMARTneo2G-2"
        Friend Shared C_CONTROLBOX_OV1_IDENTIFIER As String = "CBC-OV-1"
        Friend Shared C_CONTROLBOX_OV2_IDENTIFIER As String = "CBC-OV-2"
        Friend Shared C_CONTROLBOX_OV_SENSORENABLED_SUFFIX As String = "-C2.1"
        Friend Shared C_CONTROLBOX_OV_SENSORNOTENABLED_SUFFIX As String = "-C2.0"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = Communication.EnumDevice.SMARTneoV2

        Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
            ' The Friend Shared fields are read at each construction, so reassigning them changes
            ' what later instances pass to the base.
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

    End Class

End Namespace
