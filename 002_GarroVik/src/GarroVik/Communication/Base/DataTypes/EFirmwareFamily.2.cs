/*
 * Names firmware families; NotDefined (-1) is distinct from Unknown (0), which is the default
 * value.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EFirmwareFamily
{
    NotDefined = -1, // 0xFFFFFFFF
    Unknown = 0,
    BasicSFamily = 1,
    LOGICdriveFamily = 2,
    LOGICdrive2_0Family = 3,
}
