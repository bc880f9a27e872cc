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
    DONGLE
}
