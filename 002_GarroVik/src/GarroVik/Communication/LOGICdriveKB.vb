Imports System.Threading

Namespace GarroVik.Communication
''' <summary>
''' <para>LOGICdrive-KB</para>
''' <para xml:lang="de">LOGICdrive-KB</para>
''' </summary>
''' <threadsafety static="true" instance="false">
''' <para>This class is thread safe and can be called from any thread.</para>
''' <para xml:lang="de">Diese Klasse ist Thread-sicher und kann von jedem Thread aus aufgerufen werden.</para>
''' </threadsafety>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
Public Class LOGICdriveKB
    Inherits UnknownXCPOnCANControlbox
    Friend Shared C_CONTROLBOX_IDENTIFIER As String = "LOGICdrive-KB"
    ''' <summary>
    ''' Neither constructor here passes this spelling to the base; only C_CONTROLBOX_IDENTIFIER goes
    ''' there.
    ''' </summary>
    Friend Shared C_CONTROLBOX_ALTERNATIVE_IDENTIFIER As String = "LOGICDriveKB"
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.LOGICdrive_KB

    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        MyBase.New(oSerialInterfaceInstance, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)

    End Sub
    ''' <summary>
    ''' Same as the first constructor, plus the given slave address for the base.
    ''' </summary>
    Public Sub New(oSerialInterfaceInstance As IPortWrapper, aSlaveAddress() As Byte)
        MyBase.New(oSerialInterfaceInstance, aSlaveAddress, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub

End Class
End Namespace
