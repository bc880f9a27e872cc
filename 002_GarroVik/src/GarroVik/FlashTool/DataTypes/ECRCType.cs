/*
 * CRC16CCITT is 0, so an unset value means CRC16CCITT, not "no CRC".
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ECRCType
    {
        CRC16CCITT = 0,
        CRC32 = 1
    }
}
