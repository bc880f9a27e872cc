/*
 * Names the connection kind, the displayed connection state, the operating mode and the type of a
 * device. Display values 101 to 104 name mixed connected states rather than a single one. In
 * EDeviceType, Handset and PowerSupply are both 2, so they cannot be told apart and ToString may
 * print either name.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceConnectionDisplayType
{
    NONE = 0,
    BOOTLOADER = 1,
    FIRMWARE = 2,
    MIXED_FW_REVISION_CONNECTED = 101, // 0x00000065
    MIXED_DEVICE_TYPE_CONNECTED = 102, // 0x00000066
    MIXED_DEVICE_VARIANT_CONNECTED = 103, // 0x00000067
    MIXED_FW_BL_CONNECTED = 104, // 0x00000068
}

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceConnectionType
{
    NONE = 0,
    BOOTLOADER = 1,
    TESTDEVICE = 2,
    CONTROLBOX = 3,
    DONGLE = 4,
}

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceOperatingMode
{
    Unknown = 0,
    Firmware = 1,
    Bootloader = 2,
}

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceType
{
    Unknown = 0,
    Controlbox = 1,
    Handset = 2,
    PowerSupply = 2,
}
