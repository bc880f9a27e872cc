/*
 * Flag bits for device roles; ALL is 1 | 2 | 4, which is 7 and covers all three roles.
 */
using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
[Flags]
public enum EDeviceClassifications : int
{
    NONE = 0x00,
    CONTROLBOX = 0x01,
    HANDSET = 0x02,
    ACCESSORY = 0x04,
    ALL = (CONTROLBOX | HANDSET | ACCESSORY),
}
