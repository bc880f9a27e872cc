Imports Garrovik.Communication
Imports Garrovik.Communication.Communication
Imports Garrovik.CommHigh
Imports System.Runtime.CompilerServices

Namespace CommHigh
''' <summary>
''' Value type: assigning or passing it copies every field, so a change made to a copy, such as
''' setting InvalidBranding, does not reach the original. ConnectedControlboxInfo is still a shared
''' reference in each copy.
''' </summary>
Public Structure SConnectedDeviceInfo
    Implements IComparable, IComparer

    ''' <summary>
    ''' Holds the type and version keys that decide most of the sort order; the outer Compare runs
    ''' their comparison first.
    ''' </summary>
    Public DeviceInfo As SDeviceInfo
    ''' <summary>
    ''' Not read by either comparison, so entries that differ only in this flag compare as equal.
    ''' </summary>
    Public Connection As Boolean

    ''' <summary>
    ''' May be Nothing; the constructors that take no control box leave it Nothing, and the outer
    ''' Compare then skips the control box step.
    ''' </summary>
    Public ConnectedControlboxInfo As clsConnectedControlboxInfo

    Public DisplayNameAndVersion As String

    ''' <summary>
    ''' Compared case-insensitively with the invariant culture once all type and version keys tie;
    ''' constructors default it to an empty string.
    ''' </summary>
    Public DeviceID As String

    ''' <summary>
    ''' Set by the connection-check thread when a box of a branding this program may not talk to was found.
    ''' </summary>
    Public InvalidBranding As Boolean

    ''' <summary>
    ''' Type and version keys of one device. Its comparison methods differ only in which optional
    ''' version fields they include. All of them route to compareInternal, which ignores the
    ''' instance it is called on and reads just its two arguments.
    ''' </summary>
    Public Structure SDeviceInfo
        Implements IComparable, IComparer

        Public ConnectionType As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType
        Public DeviceType As Communication.Base.DataTypes.EDevice
        ''' <summary>
        ''' Zero means no bootloader; every constructor except the bootloader one sets it to 0.
        ''' </summary>
        Public BootloaderType As Communication.Base.DataTypes.EBootloader
        Public DeviceVersion As Version
        Public ConfigVersion As Version
        Public FactoryParameterVersion As Version
        Public AdaptiveParameterVersion As Version
        ''' <summary>
        ''' Kept for callers only; no comparison here reads the Bluetooth or WIFI firmware versions.
        ''' </summary>
        Public BluetoothFirmwareVersion As Version
        Public WIFIFirmwareVersion As Version

        ''' <summary>
        ''' Compares this instance with obj by device version, then factory and adaptive parameter
        ''' versions; the config version is skipped.
        ''' </summary>
        Public Function CompareToVersion(ByVal obj As Object) As Integer
            Return compareInternal(Me, obj, False, True)
        End Function

        ''' <summary>
        ''' Same key set as CompareToVersion, but both sides come from the arguments, and each may
        ''' be an SDeviceInfo or an SConnectedDeviceInfo.
        ''' </summary>
        Public Function CompareAdaptiveFactoryVersion(ByVal x As Object,
                                                      ByVal y As Object) As Integer
            Return compareInternal(x, y, False, True)
        End Function

        ''' <summary>
        ''' Lets the caller choose which optional version fields join the tie-break after the device
        ''' version.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object,
                                  ByVal bCompareConfigVersion As Boolean,
                                  ByVal bCompareFactoryAdaptiveVersion As Boolean) As Integer
            Return compareInternal(Me, obj, bCompareConfigVersion, bCompareFactoryAdaptiveVersion)
        End Function

        Public Function CompareAdaptiveFactoryVersion(ByVal x As Object,
                                                      ByVal y As Object,
                                                      ByVal bCompareConfigVersion As Boolean,
                                                      ByVal bCompareFactoryAdaptiveVersion As Boolean) As Integer
            Return compareInternal(x, y, bCompareConfigVersion, bCompareFactoryAdaptiveVersion)
        End Function

        ''' <summary>
        ''' IComparable entry that defers to Compare, so it includes the config version but not the
        ''' factory or adaptive versions.
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Return Compare(Me, obj)
        End Function

        ''' <summary>
        ''' IComparer entry used for sorting: device version, then config version; the factory and
        ''' adaptive parameter versions are not looked at.
        ''' </summary>
        Public Function Compare(ByVal x As Object,
                                ByVal y As Object) As Integer Implements IComparer.Compare
            Return compareInternal(x, y, True, False)
        End Function

        Private Function compareInternal(ByVal x As Object,
                                         ByVal y As Object,
                                         ByVal bCompareConfigVersion As Boolean,
                                         ByVal bCompareFactoryAdaptiveVersion As Boolean) As Integer

            Dim iCompare As Integer = 0

            ' Accepts either the wrapper or a bare SDeviceInfo; the wrapper is unwrapped to its
            ' DeviceInfo. Any other type makes the CType throw InvalidCastException.
            Dim oDeviceInfo_x As SDeviceInfo = (If(TypeOf x Is SConnectedDeviceInfo, CType(x, SConnectedDeviceInfo).DeviceInfo, CType(x, SDeviceInfo)))
            Dim oDeviceInfo_y As SDeviceInfo = (If(TypeOf y Is SConnectedDeviceInfo, CType(y, SConnectedDeviceInfo).DeviceInfo, CType(y, SDeviceInfo)))

            ' Keys are checked in a fixed order: connection type, device type, bootloader type.
            ' Each later key runs only while all earlier ones tie, and enums compare by their
            ' numeric value.
            If oDeviceInfo_x.ConnectionType <> oDeviceInfo_y.ConnectionType Then iCompare = CType(IIf(oDeviceInfo_x.ConnectionType < oDeviceInfo_y.ConnectionType, -1, 1), Integer)
            If iCompare = 0 AndAlso oDeviceInfo_x.DeviceType <> oDeviceInfo_y.DeviceType Then iCompare = CType(IIf(oDeviceInfo_x.DeviceType < oDeviceInfo_y.DeviceType, -1, 1), Integer)
            If iCompare = 0 AndAlso oDeviceInfo_x.BootloaderType <> oDeviceInfo_y.BootloaderType Then iCompare = CType(IIf(oDeviceInfo_x.BootloaderType < oDeviceInfo_y.BootloaderType, -1, 1), Integer)
            If iCompare = 0 AndAlso (oDeviceInfo_x.DeviceType <> 0 And oDeviceInfo_y.BootloaderType <> 0 Or oDeviceInfo_y.DeviceType <> 0 And oDeviceInfo_x.BootloaderType <> 0) Then iCompare = CType(IIf(CType(oDeviceInfo_x.BootloaderType, Integer) <> 0, -1, 1), Integer)

            If iCompare = 0 Then

                iCompare = oDeviceInfo_x.DeviceVersion.CompareTo(oDeviceInfo_y.DeviceVersion)

                ' ConfigVersion is read only when the flag is set and the device versions are
                ' equal.
                If bCompareConfigVersion And (iCompare = 0) Then iCompare = oDeviceInfo_x.ConfigVersion.CompareTo(oDeviceInfo_y.ConfigVersion)

                ' The factory version decides first; the adaptive version is consulted only when
                ' the factory versions are equal.
                If bCompareFactoryAdaptiveVersion And (iCompare = 0) Then
                    iCompare = oDeviceInfo_x.FactoryParameterVersion.CompareTo(oDeviceInfo_y.FactoryParameterVersion)
                    If iCompare = 0 Then iCompare = oDeviceInfo_x.AdaptiveParameterVersion.CompareTo(oDeviceInfo_y.AdaptiveParameterVersion)
                End If

            End If

            Return iCompare
        End Function

    End Structure

    Public Sub New(ByVal bConnection As Boolean)

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = Nothing
        Me.DeviceID = ""
        Me.DisplayNameAndVersion = ""

        Me.DeviceInfo.ConnectionType = Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType.NONE
        Me.DeviceInfo.DeviceType = 0
        Me.DeviceInfo.BootloaderType = 0
        Me.DeviceInfo.DeviceVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Same empty defaults as the first constructor, but it records how the device is connected and
    ''' its ID.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oCBTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = Nothing
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = ""

        Me.DeviceInfo.ConnectionType = oCBTypeEnum
        Me.DeviceInfo.DeviceType = 0
        Me.DeviceInfo.BootloaderType = 0
        Me.DeviceInfo.DeviceVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Adds the control box and display string. The type and version keys stay zero, so such
    ''' entries tie on SDeviceInfo and are ordered by ID, control box and display string.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oConnectedDeviceInfo As clsConnectedControlboxInfo,
                   ByVal oCBTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType,
                   ByVal sDisplayNameAndVersion As String,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = oConnectedDeviceInfo
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = sDisplayNameAndVersion

        Me.DeviceInfo.ConnectionType = oCBTypeEnum
        Me.DeviceInfo.DeviceType = 0
        Me.DeviceInfo.BootloaderType = 0
        Me.DeviceInfo.DeviceVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Takes a complete SDeviceInfo as is. Its versions are not filled in here, so any the caller
    ''' left Nothing reach compareInternal unchanged.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                   ByVal oDeviceInfo As SDeviceInfo,
                   ByVal sDisplayNameAndVersion As String,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = oConnectedControlboxInfo
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = sDisplayNameAndVersion

        Me.DeviceInfo = oDeviceInfo
    End Sub


    ''' <summary>
    ''' The single version given is stored as both DeviceVersion and ConfigVersion, so the config
    ''' step of Compare ties whenever the device versions tie.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oCBTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType,
                   ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                   ByVal oDeviceType As Communication.Base.DataTypes.EDevice,
                   ByVal oDeviceVersion As Version,
                   ByVal sDisplayNameAndVersion As String,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = oConnectedControlboxInfo
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = sDisplayNameAndVersion

        Me.DeviceInfo.ConnectionType = oCBTypeEnum
        Me.DeviceInfo.DeviceType = oDeviceType
        Me.DeviceInfo.BootloaderType = 0
        Me.DeviceInfo.DeviceVersion = oDeviceVersion
        Me.DeviceInfo.ConfigVersion = oDeviceVersion
        Me.DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub


    ''' <summary>
    ''' Like the previous constructor, but the config version is given separately.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oCBTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType,
                   ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                   ByVal oDeviceType As Communication.Base.DataTypes.EDevice,
                   ByVal oDeviceVersion As Version,
                   ByVal oConfigVersion As Version,
                   ByVal sDisplayNameAndVersion As String,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = oConnectedControlboxInfo
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = sDisplayNameAndVersion

        Me.DeviceInfo.ConnectionType = oCBTypeEnum
        Me.DeviceInfo.DeviceType = oDeviceType
        Me.DeviceInfo.BootloaderType = 0
        Me.DeviceInfo.DeviceVersion = oDeviceVersion
        Me.DeviceInfo.ConfigVersion = oConfigVersion
        Me.DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Fills all four versions that compareInternal can read; the Bluetooth and WIFI versions stay
    ''' 0.0.0.0.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oCBTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType,
                   ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                   ByVal oDeviceType As Communication.Base.DataTypes.EDevice,
                   ByVal oDeviceVersion As Version,
                   ByVal oConfigVersion As Version,
                   ByVal oFactoryVersion As Version,
                   ByVal oAdaptiveVersion As Version,
                   ByVal sDisplayNameAndVersion As String,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = oConnectedControlboxInfo
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = sDisplayNameAndVersion

        Me.DeviceInfo.ConnectionType = oCBTypeEnum
        Me.DeviceInfo.DeviceType = oDeviceType
        Me.DeviceInfo.BootloaderType = 0
        Me.DeviceInfo.DeviceVersion = oDeviceVersion
        Me.DeviceInfo.ConfigVersion = oConfigVersion
        Me.DeviceInfo.FactoryParameterVersion = oFactoryVersion
        Me.DeviceInfo.AdaptiveParameterVersion = oAdaptiveVersion
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Entry for a device in bootloader mode. DeviceType stays 0 and the bootloader version goes
    ''' into DeviceVersion, so the comparers' version step orders bootloader entries by it.
    ''' </summary>
    Public Sub New(ByVal bConnection As Boolean,
                   ByVal oCBTypeEnum As Global.GarroVik.Communication.Base.DataTypes.EDeviceConnectionType,
                   ByVal oConnectedControlboxInfo As clsConnectedControlboxInfo,
                   ByVal oBootloaderType As Communication.Base.DataTypes.EBootloader,
                   ByVal oBootloaderVersion As Version,
                   ByVal sDisplayNameAndVersion As String,
                   Optional ByVal sDeviceID As String = "")

        Me.Connection = bConnection
        Me.ConnectedControlboxInfo = oConnectedControlboxInfo
        Me.DeviceID = sDeviceID
        Me.DisplayNameAndVersion = sDisplayNameAndVersion

        Me.DeviceInfo.ConnectionType = oCBTypeEnum
        Me.DeviceInfo.DeviceType = 0
        Me.DeviceInfo.BootloaderType = oBootloaderType
        Me.DeviceInfo.DeviceVersion = oBootloaderVersion
        Me.DeviceInfo.ConfigVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.FactoryParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.AdaptiveParameterVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.BluetoothFirmwareVersion = New Version(0, 0, 0, 0)
        Me.DeviceInfo.WIFIFirmwareVersion = New Version(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Sorts this entry against obj by the full outer key chain.
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Return Compare(Me, obj)
    End Function

    Public Function Compare(ByVal x As Object,
                            ByVal y As Object) As Integer Implements IComparer.Compare

        ' Calls the nested Compare on this instance's DeviceInfo, but only x and y matter. The
        ' result covers connection type, device type, bootloader type, device version and config
        ' version.
        Dim iCompare As Integer = DeviceInfo.Compare(x, y)
        If iCompare = 0 Then
            ' Reached only on a tie; both arguments must now be SConnectedDeviceInfo, because a
            ' bare SDeviceInfo fails this cast.
            Dim oConnectedDeviceInfo_x As SConnectedDeviceInfo = CType(x, SConnectedDeviceInfo)
            Dim oConnectedDeviceInfo_y As SConnectedDeviceInfo = CType(y, SConnectedDeviceInfo)
            iCompare = String.Compare(oConnectedDeviceInfo_x.DeviceID, oConnectedDeviceInfo_y.DeviceID, StringComparison.InvariantCultureIgnoreCase)
            ' Control box objects order by their identity hash code, so the same instance ties; their
            ' contents are not compared. If either side is Nothing, this step is skipped.
            If (iCompare = 0) And
                (Not oConnectedDeviceInfo_x.ConnectedControlboxInfo Is Nothing) And
                (Not oConnectedDeviceInfo_y.ConnectedControlboxInfo Is Nothing) Then iCompare = RuntimeHelpers.GetHashCode(oConnectedDeviceInfo_x.ConnectedControlboxInfo).CompareTo(RuntimeHelpers.GetHashCode(oConnectedDeviceInfo_y.ConnectedControlboxInfo))
            ' Last key. Connection and InvalidBranding never take part, so entries that differ
            ' only there compare as 0.
            If iCompare = 0 Then iCompare = String.Compare(oConnectedDeviceInfo_x.DisplayNameAndVersion, oConnectedDeviceInfo_y.DisplayNameAndVersion, StringComparison.InvariantCultureIgnoreCase)
        End If
        Return iCompare
    End Function

End Structure
End Namespace
