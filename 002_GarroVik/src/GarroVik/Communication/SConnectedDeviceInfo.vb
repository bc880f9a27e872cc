Namespace GarroVik.Communication
''' <summary>
''' Used to send information about a connected ControlBox
''' </summary>
Public Structure SConnectedDeviceInfo
    Implements IComparable
    Implements IComparer

    ''' <summary>
    ''' Structure that holds information about the connected Control Box
    ''' </summary>
    Public Structure SDeviceInfo
        Implements IComparable
        Implements IComparer

        ''' <summary>
        ''' Holds the type of the device connection (bluetooth/serial/wifi/usb...)
        ''' </summary>
        Public ConnectionType As Enums.enDeviceConnectionType
        ''' <summary>
        ''' Holds the device type (eg. VF3)
        ''' </summary>
        Public DeviceType As EnumDevice
        ''' <summary>
        ''' Holds the type of the bootloader
        ''' </summary>
        Public BootloaderType As EnumBootloader
        ''' <summary>
        ''' Holds the version of the device
        ''' </summary>
        Public DeviceVersion As Version
        ''' <summary>
        ''' Holds the version of the configuration
        ''' </summary>
        Public ConfigVersion As Version
        ''' <summary>
        ''' Holds the version of the factory parameters
        ''' </summary>
        Public FactoryParameterVersion As Version
        ''' <summary>
        ''' Holds the version of the adaptive parameters
        ''' </summary>
        Public AdaptiveParameterVersion As Version
        ''' <summary>
        ''' Holds the version of the Bluetooth Module
        ''' </summary>
        Public BluetoothFirmwareVersion As Version
        ''' <summary>
        ''' Holds the versino of the WIFI Module
        ''' </summary>
        Public WIFIFirmwareVersion As Version
        ''' <summary>
        ''' With bInit False every version stays Nothing, so comparisons skip the version checks
        ''' entirely. ConnectionType is set in neither case and keeps the enum's default value.
        ''' </summary>
        Public Sub New(ByVal bInit As Boolean)
            If bInit Then
                DeviceType = EnumDevice.None
                BootloaderType = EnumBootloader.None
                DeviceVersion = New Version(0, 0, 0, 0)
                ConfigVersion = New Version(0, 0, 0, 0)
                FactoryParameterVersion = New Version(0, 0, 0, 0)
                AdaptiveParameterVersion = New Version(0, 0, 0, 0)
                BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
                WIFIFirmwareVersion = New Version(0, 0, 0, 0)
            End If
        End Sub

        ''' <summary>
        ''' Compares this instance with another object including the factory and adaptive parameter versions
        ''' </summary>
        Public Function CompareToVersion(ByVal obj As Object) As Integer
            ' Compares the device version, then the factory and adaptive parameter versions.
            ' ConfigVersion is not compared in this mode.
            Return compareInternal(Me, obj, False, True)
        End Function

        ''' <summary>
        ''' Compares two objects including the factory and adaptive parameter versions
        ''' </summary>
        Public Function CompareAdaptiveFactoryVersion(ByVal x As Object, ByVal y As Object) As Integer
            ' Same ordering as CompareToVersion, applied to two arbitrary objects. The instance's
            ' own fields play no part.
            Return compareInternal(x, y, False, True)
        End Function

        ''' <summary>
        ''' Compares this instance with another object
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object, ByVal bCompareConfigVersion As Boolean, ByVal bCompareFactoryAdaptiveVersion As Boolean) As Integer
            Return compareInternal(Me, obj, bCompareConfigVersion, bCompareFactoryAdaptiveVersion)
        End Function

        ''' <summary>
        ''' Compares two objects
        ''' </summary>
        Public Function CompareAdaptiveFactoryVersion(x As Object, y As Object, ByVal bCompareConfigVersion As Boolean, ByVal bCompareFactoryAdaptiveVersion As Boolean) As Integer
            Return compareInternal(x, y, bCompareConfigVersion, bCompareFactoryAdaptiveVersion)
        End Function

        ''' <summary>
        ''' Implementing the ICompareable interface
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            ' The default ordering goes through Compare, so it includes ConfigVersion but ignores
            ' the factory and adaptive parameter versions.
            Return Compare(Me, obj)
        End Function

        ''' <summary>
        ''' Implementing the IComparer interface
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            ' This is the default IComparer order used for sorting: the config version is included
            ' and the factory/adaptive versions are excluded. It never reads Me, so any instance
            ' can serve as the comparer.
            Return compareInternal(x, y, True, False)
        End Function

        ''' <summary>
        ''' Compares two objects
        ''' </summary>
        Private Function compareInternal(x As Object, y As Object, ByVal bCompareConfigVersion As Boolean, ByVal bCompareFactoryAdaptiveVersion As Boolean) As Integer
            ' The keys are compared in priority order: connection type, device type, bootloader
            ' type, device version, then the optional versions. Each step runs only while the
            ' result is still 0, so an earlier key always decides over a later one.
            Dim iRet As Integer = 0
            Try
                'Validate ConnectionType
                Dim oDevInfoX As SDeviceInfo = If(TypeOf x Is SConnectedDeviceInfo, CType(x, SConnectedDeviceInfo).DeviceInfo, CType(x, SDeviceInfo))
                Dim oDevInfoY As SDeviceInfo = If(TypeOf y Is SConnectedDeviceInfo, CType(y, SConnectedDeviceInfo).DeviceInfo, CType(y, SDeviceInfo))
                If (oDevInfoX.ConnectionType <> oDevInfoY.ConnectionType) Then
                    iRet = IIf(oDevInfoX.ConnectionType < oDevInfoY.ConnectionType, -1, 1)
                End If

                'Validate device type
                If (iRet = 0 AndAlso oDevInfoX.DeviceType <> oDevInfoY.DeviceType) Then
                    iRet = IIf(oDevInfoX.DeviceType < oDevInfoY.DeviceType, -1, 1)
                End If

                'Is bootloader?
                If (iRet = 0 AndAlso oDevInfoX.BootloaderType <> oDevInfoY.BootloaderType) Then
                    iRet = IIf(oDevInfoX.BootloaderType < oDevInfoY.BootloaderType, -1, 1)
                End If

                'Mode switch => EnumDevice -> EnumBootloader
                If (iRet = 0 AndAlso ((oDevInfoX.DeviceType <> EnumDevice.None And oDevInfoY.BootloaderType <> EnumBootloader.None) Or (oDevInfoY.DeviceType <> EnumDevice.None And oDevInfoX.BootloaderType <> EnumBootloader.None))) Then
                    iRet = IIf(oDevInfoX.BootloaderType <> EnumBootloader.None, -1, 1)
                End If

                'Check Version, ConfigVersion, FactoryVersion and AdaptiveVersion
                If iRet = 0 AndAlso oDevInfoX.DeviceVersion IsNot Nothing AndAlso oDevInfoY.DeviceVersion IsNot Nothing Then
                    iRet = oDevInfoX.DeviceVersion.CompareTo(oDevInfoY.DeviceVersion)
                    If bCompareConfigVersion And iRet = 0 Then
                        ' x's ConfigVersion must be set when this runs, because Nothing throws
                        ' here and ends as -1. A Nothing on y alone makes x compare as greater
                        ' (1).
                        iRet = oDevInfoX.ConfigVersion.CompareTo(oDevInfoY.ConfigVersion)
                    End If
                    If bCompareFactoryAdaptiveVersion And iRet = 0 Then
                        iRet = oDevInfoX.FactoryParameterVersion.CompareTo(oDevInfoY.FactoryParameterVersion)
                        If iRet = 0 Then iRet = oDevInfoX.AdaptiveParameterVersion.CompareTo(oDevInfoY.AdaptiveParameterVersion)
                    End If
                End If
            Catch ex As Exception
                ' Every failure is reported as -1, the same value as "x sorts first". This
                ' includes a failed cast and a Nothing version on x.
                iRet = -1
            End Try
            Return iRet
        End Function
    End Structure

    Public DeviceInfo As SDeviceInfo

#Region "Member variables for version 1.0"
    Public DeviceID As String
    Public DisplayNameAndVersion As String
    Public Connection As Boolean
    Public InvalidBranding As Boolean
    ''' <summary>
    ''' Holds the connected device (NULL if not connected)
    ''' </summary>
    Public ConnectedDevice As IDevice
#End Region

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean)
        Connection = bConnection
        ConnectedDevice = Nothing
        DeviceID = ""
        DisplayNameAndVersion = ""
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        ' ConnectionType is set explicitly because SDeviceInfo(True) leaves it untouched. The
        ' remaining assignments repeat what SDeviceInfo(True) already did.
        DeviceInfo.ConnectionType = Enums.enDeviceConnectionType.NONE
        DeviceInfo.DeviceType = EnumDevice.None
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = New Version(0, 0, 0, 0)
        DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = Nothing
        DeviceID = sDeviceID
        DisplayNameAndVersion = ""
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = EnumDevice.None
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = New Version(0, 0, 0, 0)
        DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oConnectedDevice As IDevice, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, ByVal sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = EnumDevice.None
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = New Version(0, 0, 0, 0)
        DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oConnectedDevice As IDevice, oDeviceInfo As SDeviceInfo, ByVal sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = oDeviceInfo
    End Sub

    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, ByVal oConnectedDevice As IDevice, oDeviceType As EnumDevice, oDeviceVersion As System.Version, ByVal sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = oDeviceType
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = oDeviceVersion
        ' ConfigVersion receives the same Version as DeviceVersion. Between two devices built
        ' here, the config step therefore ties whenever the device versions tie.
        DeviceInfo.ConfigVersion = oDeviceVersion
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, oConnectedDevice As IControlBox, sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        ' oConnectedDevice and its ControlboxVersionInfo must not be Nothing, because every field
        ' below reads from them.
        DeviceInfo.DeviceType = CType(oConnectedDevice, IControlBox).DeviceType
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.FirmwareVersion
        DeviceInfo.ConfigVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.ConfigVersion
        DeviceInfo.FactoryParameterVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.FactoryConfigVersion
        DeviceInfo.AdaptiveParameterVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.AdaptiveConfigVersion
        DeviceInfo.BluetoothFirmwareVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.BLEFirmwareVersion
        DeviceInfo.WIFIFirmwareVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.WIFIFirmwareVersion
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, oConnectedDevice As IControlBox, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        ' FirmwareVersion must also be set, since its ToString is called. For example, DisplayName
        ' "Fx3" with version 2.7.1 gives "Fx3 2.7.1".
        DisplayNameAndVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.DisplayName & " " & CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.FirmwareVersion.ToString
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = CType(oConnectedDevice, IControlBox).DeviceType
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.FirmwareVersion
        DeviceInfo.ConfigVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.ConfigVersion
        DeviceInfo.FactoryParameterVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.FactoryConfigVersion
        DeviceInfo.AdaptiveParameterVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.AdaptiveConfigVersion
        DeviceInfo.BluetoothFirmwareVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.BLEFirmwareVersion
        DeviceInfo.WIFIFirmwareVersion = CType(oConnectedDevice, IControlBox).ControlboxVersionInfo.WIFIFirmwareVersion
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="bConnection">value True/False</param>
    ''' <param name="oConnectedDevice">Holds the connected device</param>
    ''' <param name="oDeviceType">Holds the device type (eg. VF3)</param>
    ''' <param name="oDeviceVersion">Holds the version of the actual device</param>
    ''' <param name="sDisplayNameAndVersion">Holds the version number postfixed to the device name (eg. ViDaS Fx3 2.7.1)</param>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, oConnectedDevice As IDevice, oDeviceType As EnumDevice, oDeviceVersion As System.Version, oConfigVersion As System.Version, sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = oDeviceType
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = oDeviceVersion
        DeviceInfo.ConfigVersion = oConfigVersion
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="bConnection">value True/False</param>
    ''' <param name="oConnectedDevice">Holds the connected device</param>
    ''' <param name="oDeviceType">Holds the device type (eg. VF3)</param>
    ''' <param name="oDeviceVersion">Holds the version of the actual device</param>
    ''' <param name="sDisplayNameAndVersion">Holds the version number postfixed to the device name (eg. ViDaS Fx3 2.7.1)</param>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, oConnectedDevice As IDevice, oDeviceType As EnumDevice, oDeviceVersion As System.Version, oConfigVersion As System.Version, oFactoryVersion As System.Version, oAdaptiveVersion As System.Version, sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = oDeviceType
        DeviceInfo.BootloaderType = EnumBootloader.None
        DeviceInfo.DeviceVersion = oDeviceVersion
        DeviceInfo.ConfigVersion = oConfigVersion
        DeviceInfo.FactoryParameterVersion = oFactoryVersion
        DeviceInfo.AdaptiveParameterVersion = oAdaptiveVersion
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, ByVal oConnectedDevice As IBootloader, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = "Bootloader " & CType(oConnectedDevice, IBootloader).BootloaderVersionInfo.SWVersion.ToString(3)
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = EnumDevice.None
        ' Bootloader entries keep DeviceType None and hold the bootloader software version in
        ' DeviceVersion. They therefore sort by BootloaderType and then by that version.
        DeviceInfo.BootloaderType = CType(oConnectedDevice, IBootloader).BootloaderVersionInfo.BootloaderType
        DeviceInfo.DeviceVersion = CType(oConnectedDevice, IBootloader).BootloaderVersionInfo.SWVersion
        DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, ByVal oConnectedDevice As IBootloader, ByVal sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = EnumDevice.None
        DeviceInfo.BootloaderType = CType(oConnectedDevice, IBootloader).BootloaderVersionInfo.BootloaderType
        DeviceInfo.DeviceVersion = CType(oConnectedDevice, IBootloader).BootloaderVersionInfo.SWVersion
        DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Creates a new instance
    ''' </summary>
    ''' <param name="bConnection">value True/False</param>
    ''' <param name="oConnectedDevice">Holds the connected bootloader</param>
    ''' <param name="oBootloaderType">Holds the bootloader type (eg. XMEGA)</param>
    ''' <param name="oBootloaderVersion">Holds the version of the bootloader</param>
    ''' <param name="sDisplayNameAndVersion">Holds the version number postfixed to the device name (eg. ViDaS Fx3 2.7.1)</param>
    Public Sub New(ByVal bConnection As Boolean, ByVal oCBTypeEnum As Enums.enDeviceConnectionType, oConnectedDevice As IDevice, oBootloaderType As EnumBootloader, oBootloaderVersion As System.Version, sDisplayNameAndVersion As String, Optional sDeviceID As String = "")
        Connection = bConnection
        ConnectedDevice = oConnectedDevice
        DeviceID = sDeviceID
        DisplayNameAndVersion = sDisplayNameAndVersion
        'Setup Deviceinfo
        DeviceInfo = New SDeviceInfo(True)
        DeviceInfo.ConnectionType = oCBTypeEnum
        DeviceInfo.DeviceType = EnumDevice.None
        DeviceInfo.BootloaderType = oBootloaderType
        DeviceInfo.DeviceVersion = oBootloaderVersion
        DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Implementing the ICompareable interface
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return Compare(Me, obj)
    End Function

    ''' <summary>
    ''' Implementing the IComparer interface
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim iReturn As Integer

        ' The result depends only on x and y. This instance's DeviceInfo is used just to reach the
        ' shared comparison logic.
        iReturn = DeviceInfo.Compare(x, y)
        'Validate DeviceID and device display name
        If iReturn = 0 Then
            ' This is reached only after the device info ties. Both objects must then be
            ' SConnectedDeviceInfo, because these casts sit outside any Try and throw otherwise.
            Dim cdX As SConnectedDeviceInfo = CType(x, SConnectedDeviceInfo)
            Dim cdY As SConnectedDeviceInfo = CType(y, SConnectedDeviceInfo)
            ' The comparison is case-insensitive, so "ab12" and "AB12" tie. A Nothing ID sorts
            ' before any non-null ID.
            iReturn = String.Compare(cdX.DeviceID, cdY.DeviceID, StringComparison.InvariantCultureIgnoreCase)
            ' When both sides hold a device object, only the very same instance ties. Two distinct
            ' objects are ordered by their identity hash code. If either side has no device,
            ' this step is skipped.
            If (iReturn = 0 And cdX.ConnectedDevice IsNot Nothing And cdY.ConnectedDevice IsNot Nothing) Then iReturn = IIf(cdX.ConnectedDevice Is cdY.ConnectedDevice, 0, System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(cdX.ConnectedDevice).CompareTo(System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(cdY.ConnectedDevice)))
            If iReturn = 0 Then iReturn = String.Compare(cdX.DisplayNameAndVersion, cdY.DisplayNameAndVersion, StringComparison.InvariantCultureIgnoreCase)
        End If
        Return iReturn
    End Function

    ''' <summary>
    ''' Returns a string representation of the struct
    ''' </summary>
    Public Overrides Function ToString() As String
        Return ""
    End Function

    ''' <summary>
    ''' Returns the complete information about the device
    ''' </summary>
    Public Function ToFullString() As String
        Dim sbReturn As New Text.StringBuilder
        ' In VB a Nothing DeviceID also equals "", so it is left out as well.
        If DeviceID <> "" Then sbReturn.AppendLine("DeviceID:" & New String(vbTab, 2) & DeviceID.ToString)
        ' DisplayNameAndVersion must not be Nothing. A default-initialised structure leaves it so,
        ' and this line then throws.
        sbReturn.AppendLine("Device:" & New String(vbTab, 3) & DisplayNameAndVersion.ToString)
        ' Version details print only for CONTROLBOX connections with a known device type, so
        ' bootloader entries (DeviceType None) never show them. Versions that are Nothing print as
        ' empty text.
        If DeviceInfo.ConnectionType = Enums.enDeviceConnectionType.CONTROLBOX AndAlso DeviceInfo.DeviceType <> EnumDevice.None Then
            sbReturn.AppendLine("DeviceType:" & New String(vbTab, 2) & DeviceInfo.DeviceType.ToString)
            sbReturn.AppendLine("DeviceVersion:" & New String(vbTab, 2) & DeviceInfo.DeviceVersion?.ToString())
            sbReturn.AppendLine("ConfigVersion:" & New String(vbTab, 2) & DeviceInfo.ConfigVersion?.ToString())
            sbReturn.AppendLine("FactoryParamterVersion:" & New String(vbTab, 1) & DeviceInfo.FactoryParameterVersion?.ToString())
            sbReturn.AppendLine("AdaptiveParameterVersion:" & New String(vbTab, 1) & DeviceInfo.AdaptiveParameterVersion?.ToString())
            sbReturn.AppendLine("BluetoothVersion:" & New String(vbTab, 2) & DeviceInfo.BluetoothFirmwareVersion?.ToString())
            sbReturn.AppendLine("WifiVersion:" & New String(vbTab, 2) & DeviceInfo.WIFIFirmwareVersion?.ToString())
        End If
        If ConnectedDevice IsNot Nothing Then
            ' An 80-dash line separates this summary from the device's own ToString output.
            sbReturn.AppendLine(New String("-", 80))
            sbReturn.AppendLine(ConnectedDevice.ToString)
        End If
        Return sbReturn.ToString
    End Function

End Structure
End Namespace
