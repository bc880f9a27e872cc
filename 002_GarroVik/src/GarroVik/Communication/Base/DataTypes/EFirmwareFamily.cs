/*
 * Firmware family codes; NotDefined is -1 and Unknown is 0, the default, so the two stay distinct.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EFirmwareFamily
{
    NotDefined = -1,
    Unknown = 0x00,
    BasicSFamily = 0x01,
    LOGICdriveFamily = 0x02,
    LOGICdrive2_0Family = 0x03
}
