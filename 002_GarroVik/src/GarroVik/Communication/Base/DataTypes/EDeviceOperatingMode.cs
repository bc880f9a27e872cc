/*
 * Device running mode; Unknown is 0, so it is the default value.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceOperatingMode {
    Unknown = 0,
    Firmware = 1,
    Bootloader = 2
}
