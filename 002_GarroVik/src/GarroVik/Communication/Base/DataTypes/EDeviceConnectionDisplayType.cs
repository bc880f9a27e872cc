/*
 * Connection display states: values 1 and 2 name a single mode, while 101 to 104 mark mixed sets
 * of connected devices.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDeviceConnectionDisplayType {
    NONE = 0,
    BOOTLOADER = 1,
    FIRMWARE = 2,
    MIXED_FW_REVISION_CONNECTED = 101,
    MIXED_DEVICE_TYPE_CONNECTED = 102,
    MIXED_DEVICE_VARIANT_CONNECTED = 103,
    MIXED_FW_BL_CONNECTED = 104,
}
