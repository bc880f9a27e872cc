/*
 * CAS types 0 to 3. UNKNOWN is 0, so an unset value reads as UNKNOWN.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ECASType
    {
        UNKNOWN = 0,
        OFFICECAS__MOTORCONTROLBOX_RS485 = 1,
        LOGICDRIVE_CAN = 2,
        DYNAMICMOTION_LIN = 3
    }
}
