using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// Enum for identifing and grouping bootloader classes regardless to hardware implementation variants
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    [Flags]
    public enum EBootloaderClasses : int
    {
        // undentified bootloaders
        None                            = 0x00000000,

        // unidentified bootloaders
        Unknown                         = 0x00000001,

        // Serial Port   
        LD__R8C_STM32_FM4_STM8          = 0x00000002,

        // Serial Port   
        PIC                             = 0x00000004,

        // LogicDrive CAN Bootloader    	
        LD_CAN__FM3                     = 0x00000008,
        /// <summary>
        /// Each class is its own bit so the ALL_ groups below can combine them.
        /// </summary>
        PIC_HSBUS                       = 0x00000010,
        LD_HSBUS__STM8                  = 0x00000020,
        FASTLIN_BOOTROM                 = 0x00000040,
        LD_LIN__R8C_STM32_FM4_STM8      = 0x00000080,
        MISADEX_LIN                         = 0x00000100,
        LOGICLINK_API_FLASHER           = 0x00000200,
        /// <summary>
        /// Bit stays reserved even though it is unused.
        /// </summary>
        TUNNELING                       = 0x00000400,// Unused
        LD__RL78                        = 0x00000800,
        LD_CYPRESS                      = 0x00001000,
        MISADEX_UART                        = 0x00002000,
        /// <summary>
        /// STM32_USART is in no ALL_ group, so group checks do not match it.
        /// </summary>
        STM32_USART                     = 0x00004000,

        // some aligning enum holes for defining overview bootloader types

        /// <summary>
        /// Serial Port
        /// </summary>
        ALL_SERIALPORT_BOOTLOADER       = LD__R8C_STM32_FM4_STM8 |
                                          PIC |
                                          MISADEX_UART |
                                          LD__RL78 |
                                          LD_CYPRESS,

        /// <summary>
        /// SPEZ HSBUS (OTPRGMR)
        /// </summary>
        ALL_LOGICDRIVE_BOOTLOADER       = LD_CAN__FM3 |
                                          PIC_HSBUS |
                                          LD_HSBUS__STM8,

        /// <summary>
        /// SPEZ CAN (OTPRGMR)
        /// </summary>
        ALL_CAN_BOOTLOADER              = LD_CAN__FM3,

        /// <summary>
        /// SPEZ HSBUS (OTPRGMR)
        /// </summary>
        ALL_HSBUS                       = LD__R8C_STM32_FM4_STM8 |
                                          PIC_HSBUS |
                                          LD_HSBUS__STM8,

        /// <summary>
        /// Bootloaders over LIN
        /// </summary>
        ALL_LIN_BOOTLOADER              = MISADEX_LIN,

        /// <summary>
        /// Bootloaders over LIN
        /// </summary>
        ALL_UART_ON_LIN_BOOTLOADER      = LD_CYPRESS,
    }
}
