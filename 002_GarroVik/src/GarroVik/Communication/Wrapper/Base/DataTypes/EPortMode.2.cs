/*
 * Port wrapper modes numbered 0 to 9 without gaps. NONE is 0 and is therefore the value of an
 * unset field.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.Base.DataTypes
{
    /// <summary>
    /// Defines port wrapper modes.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EPortMode
    {
        NONE = 0,
        USB2LD_CAN_MCD = 1,
        USB2LD_CAN_BOOTLOADER = 2,
        USB2LD_HSBUS_HS = 3,
        USB2LD_HSBUS_BOOTLOADER = 4,
        USB2LD_PS_BOOTLOADER = 5,
        SHARED_LIN_MCD = 6,
        BABYLIN_LIN_BOOTLOADER = 7,
        BABYLIN_UART_HS_BOOTLOADER = 8,
        BABYLIN_XMODEM_BOOTLOADER = 9,
    }
}
