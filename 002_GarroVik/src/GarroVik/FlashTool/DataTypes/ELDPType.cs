/*
 * Types numbered 0 to 5, used by IAppInfoHeader.DORTERIOType. The enum has no Flags attribute, so
 * each value stands alone.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ELDPType
    {
        UNKNOWN = 0,
        RS232 = 1,
        HSBUS = 2,
        RF = 3,
        LIN_DYNAMICMOTION = 4,
        COMPOSITE_RS232_LIN_DYNAMICMOTON = 5,        
    }
}
