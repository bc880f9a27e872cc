using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

/// <summary>
/// Values after NONE are implicit (1 to 4), so inserting a member renumbers every member after it.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceConnectionType {
    NONE = 0,
    BOOTLOADER,
    TESTDEVICE,
    CONTROLBOX,
    DONGLE,

    // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
    ACKERMANN = 28672,
    CANBOOTLOADER = 28673,
    CAN_Bootloader = 28674,
    CONTROLBOX_CONFIGFILE = 28675,
    CONTROLBOX_RUNTIME = 28676,
    FAIL_SAFE = 28677,
    LOGICLINK = 28678,
    SERIAL = 28679,
    TCP_ON_IP = 28680,
    UNKNOWN = 28681,
    UNKNOWN_OR_COMPLEX_SYSTEM = 28682,
    USB_CANAlyzer = 28683,
    USB_Dongle = 28684,
}
