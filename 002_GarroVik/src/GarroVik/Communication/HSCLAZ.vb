' Describes one handset control unit. The constructor fixes the device class, device enum and
' identifier string that it hands to the base class. IsAlive and the version queries are forwarded
' through base calls, and the bootloader lookup returns a constant. The shared bootloader property
' lets callers check support before any instance exists.
Namespace GarroVik.Communication
''' <summary>
''' Handset unit in the DORTERIOHandsetDevices device class. Every query passes EControlTypeID.HSCLAZ to
''' the base class.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Class HSCLAZ
    Inherits UnknownDORTERIOControlUnit

    ''' <summary>
    ''' Shadows hides the base field of the same name, so code that reads it through the base type
    ''' gets the base value, not "HSC-LAZ".
    ''' </summary>
    Friend Shared Shadows C_CONTROLBOX_IDENTIFIER As String = "HSC-LAZ"
    Friend Shared C_CONTROLBOX_ENUM As EnumDevice = EnumDevice.HSCLAZ
    Friend Shared C_DEVICECLASS_TYPE As EnumDeviceClass = EnumDeviceClass.DORTERIOHandsetDevices 'COMMUNIcATION ID

    Public Sub New(ByVal oSerialInterfaceInstance As IPortWrapper)
        ' The device class is passed as a literal equal to C_DEVICECLASS_TYPE, so the two have to
        ' be kept in step.
        MyBase.new(oSerialInterfaceInstance, EnumDeviceClass.DORTERIOHandsetDevices, C_CONTROLBOX_ENUM, C_CONTROLBOX_IDENTIFIER)
    End Sub

    Public ReadOnly Overrides Property SupportedBootloader() As EnumBootloaderClass
        Get
            Return SupportedBootloaderStatic
        End Get
    End Property
    Public Shared ReadOnly Property SupportedBootloaderStatic() As EnumBootloaderClass
        Get
            Return EnumBootloaderClass.LD__R8C_STM32_FM4_STM8
        End Get
    End Property

    Public Overrides Function IsAlive() As Boolean
        Return MyBase.IsAlive(UnknownDORTERIOControlUnit.EControlTypeID.HSCLAZ, False)
    End Function

    Public Overrides Function GetVersion(ByRef SVersionInfo As IControlBox.StructVersionInfo) As SCommunicationError
        Return MyBase.GetVersion(UnknownDORTERIOControlUnit.EControlTypeID.HSCLAZ, SVersionInfo, False, False)
    End Function

    Friend Function GetVersionSimple() As String
        Return MyBase.GetVersionSimple(UnknownDORTERIOControlUnit.EControlTypeID.HSCLAZ)
    End Function

End Class
End Namespace
