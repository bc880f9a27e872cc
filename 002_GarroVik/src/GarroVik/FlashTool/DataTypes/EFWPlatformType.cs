/*
 * Firmware platform codes grouped by high nibble. Each platform code ends in 1 and each module kit
 * code ends in 2, and UNKNOWN is 0.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EFWPlatformType
    {
        UNKNOWN = 0,
        OFFICE_PLATFORM = 0x01,
        OFFICE_MODULEKIT = 0x02,

        HOME_CARE_PLATFORM = 0x41,
        HOME_MODULEKIT = 0x42,

        HANDSET_PLATFORM = 0x81,        
        PWRSUPPLY_PLATFORM = 0xC1,
        ACCESSORY_PLATFORM = 0xD1
    }
}
