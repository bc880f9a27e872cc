/*
 * APPLICATION is 1 and BOOTLOADER is 2. The other block kinds are consecutive codes from 0x0A to
 * 0x0E, and UNKNOWN is 0.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EFlashBlockType
    {
        UNKNOWN = 0,
        APPLICATION = 1,
        BOOTLOADER = 2,
        RESET_VECTOR = 0x0A,
        FLASHBLOCKTYPE_HEADER = 0x0B,
        FACTORY_PARAMETER = 0x0C,
        USER_PARAMETER = 0x0D,
        DEVICE_SETTINGS = 0x0E
    }
}
