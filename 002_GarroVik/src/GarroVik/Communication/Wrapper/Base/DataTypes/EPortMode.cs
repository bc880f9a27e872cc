using System.ComponentModel;

namespace GarroVik.Communication.Wrapper.Base.DataTypes
{
    /// <summary>
    /// Enumeration to hold information about the port mode
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EPortMode
    {
        /// <summary>
        /// Port mode is invalid
        /// </summary>
        NONE,
        /// <summary>
        /// Port mode is UsbToCan with Mcd interface
        /// </summary>
        USB2LD_CAN_MCD,
        /// <summary>
        /// Port mode is UsbToCan with Bootloader interface
        /// </summary>
        USB2LD_CAN_BOOTLOADER,
        /// <summary>
        /// Port mode is UsbToHSBUS with Mcd interface
        /// </summary>
        USB2LD_HSBUS_HS,
        /// <summary>
        /// Port mode is UsbToHSBUS with Bootloader interface
        /// </summary>
        USB2LD_HSBUS_BOOTLOADER,
        /// <summary>
        /// Port mode is UsbTo10wire with Bootloader interface
        /// </summary>
        USB2LD_PS_BOOTLOADER,
        /// <summary>
        /// Port mode is BabylinII - LinBus with Mcd interface
        /// </summary>
        SHARED_LIN_MCD,
        /// <summary>
        /// Port mode is BabylinII - LinBus with Bootloader interface
        /// </summary>
        BABYLIN_LIN_BOOTLOADER,
        /// <summary>
        /// Port mode is BabylinII - UART with special Bootloader timings for HsBus
        /// </summary>
        BABYLIN_UART_HS_BOOTLOADER,

        /// <summary>
        /// Port mode is BabylinII - XMODEM with special Bootloader timings for HsBus
        /// </summary>
        BABYLIN_XMODEM_BOOTLOADER
    }
}
