' Fixes the HSC-LAZ handset's identity, bootloader class and control type IDs, then hands all
' communication to the UnknownDORTERIOControlUnit base class.
Imports Garrovik.Communication.USB2LogicDrive

Namespace Garrovik.Communication
    ''' <summary>
    ''' Handset driver whose identity, version queries and bootloader class are fixed by the shared
    ''' fields below; the rest comes from UnknownDORTERIOControlUnit.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)>
    Public Class HSCLAZ
        Inherits UnknownDORTERIOControlUnit

        Friend Shared C_CONTROLBOX_IDENTIFIER As String = "HSC-LAZ" 'hardware identifier in version information
        Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.HSCLAZ 'hardware
        ''' <summary>
        ''' The constructor passes HandsetDevices directly, so changing this field alone does not
        ''' change the class given to the base.
        ''' </summary>
        Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.HandsetDevices 'grouping device class for ConnectionInfo

        Public Sub New(ByRef oSerialInterfaceInstance As IPortWrapper)
            MyBase.New(oSerialInterfaceInstance, EnumDeviceClass.HandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
        End Sub

        Public ReadOnly Overrides Property SupportedBootloader As EnumBootloaderClass
            Get
                ' Delegates to the shared property, so callers can check bootloader support
                ' without creating an instance.
                Return SupportedBootloaderStatic
            End Get
        End Property

        Public ReadOnly Shared Property SupportedBootloaderStatic As EnumBootloaderClass
            Get
                Return EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
            End Get
        End Property

        Public Overrides Function IsAlive() As Boolean
            ' The second argument is fixed to False, whereas the touch handset derives it from its
            ' CAN flag.
            Return IsAlive(EControlTypeID.HSC_LAZ, False)
        End Function

        Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
            ' Both flags are fixed to False; the touch handset passes its CAN flag and True
            ' instead.
            Return GetVersion(EControlTypeID.HSC_LAZ, SVersionInfo, False, False)
        End Function

        Friend Function GetVersionSimple() As String
            ' Uses the HSCLAZ member, not the HSC_LAZ member used by IsAlive and GetVersion.
            Return GetVersionSimple(EControlTypeID.HSCLAZ)
        End Function
    End Class
End Namespace
