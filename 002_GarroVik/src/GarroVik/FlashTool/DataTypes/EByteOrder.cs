/*
 * Byte-order choices; NATIVE is 0 and so is the default of an unset value.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EByteOrder
    {
        NATIVE = 0,
        LITTLE_ENDIAN = 1,
        BIG_ENDIAN = 2
    }
}
