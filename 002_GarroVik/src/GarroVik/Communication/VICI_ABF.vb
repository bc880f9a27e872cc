' Registers another device kind on top of UnknownXCPControlbox with no added behavior: the
' constructor only hands the port, its EnumDevice value and its identifier string to the base
' class.
Option Explicit On
Option Strict On

Imports System.ComponentModel

Namespace GarroVik.Communication

    <EditorBrowsable(EditorBrowsableState.Always)>
    Public Class VICI_ABF
        Inherits UnknownXCPControlbox

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "VICI-ABF"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.VICI_ABF

        Public Sub New(oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub
    End Class

End Namespace
