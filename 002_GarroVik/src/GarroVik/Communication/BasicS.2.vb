' Defines a controlbox that takes all its behaviour from UnknownXCPControlbox and adds only a
' fixed device enum and identifier, handed over when it is built on a port wrapper.
Imports Garrovik.Communication.Controlbox

Namespace Garrovik.Communication

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class BasicS
        Inherits UnknownXCPControlbox

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "BasicS"
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.BasicS
#Region "Constructor"

        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            ' The shared fields are mutable, so a change to them affects every instance built
            ' afterwards.
            MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

#End Region

    End Class

End Namespace
