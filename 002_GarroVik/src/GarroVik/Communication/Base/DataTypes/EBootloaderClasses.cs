/*
 * Flags with one bit per bootloader class, from 0x1 to 0x4000. The ALL_ members are masks, tested
 * with (value & mask) != 0.
 */
using System;

namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    [Flags]
    public enum  EBootloaderClasses
    {
        None = 0x00,
        Unknown = 0x1,
        LD__R8C_STM32_FM4_STM8 = 0x02,
        PIC = 0x04,
        LD_CAN__FM3 = 0x08,
        PIC_HSBUS = 0x10,
        LD_HSBUS__STM8 = 0x20,
        FASTLIN_BOOTROM = 0x40,
        LD_LIN__R8C_STM32_FM4_STM8 = 0x80,
        MISADEX_LIN = 0x100,
        LOGICLINK_API_FLASHER = 0x200,
        TUNNELING = 0x400,
        LD__RL78    = 0x800,
        LD_CYPRESS  = 0x1000,
        MISADEX_UART    = 0x2000,
        STM32_USART = 0x4000,
        /// <summary>
        /// Worked value: 0x2 | 0x4 | 0x800 | 0x1000 | 0x2000 = 0x3806, so STM32_USART (0x4000)
        /// falls outside this mask.
        /// </summary>
        ALL_SERIALPORT_BOOTLOADER = 0x0002 | 0x0004 |                       //R8C/STM32/FM4/STM8, PIC
                                    0x0800 | 0x1000 |                       //RL78, Cypress
                                    0x2000,                                 //UART-Lin
        ALL_LOGICDRIVE_BOOTLOADER = 0x08 | 0x10 | 0x20,
        /// <summary>
        /// ALL_CAN_BOOTLOADER, ALL_LIN_BOOTLOADER and ALL_UART_ON_LIN_BOOTLOADER equal LD_CAN__FM3,
        /// MISADEX_LIN and LD_CYPRESS respectively. At runtime, the two names in each pair are the
        /// same value.
        /// </summary>
        ALL_CAN_BOOTLOADER = 0x08,
        ALL_HSBUS = 0x10 | 0x20 | 0x2,
        ALL_LIN_BOOTLOADER = 0x100,
        ALL_UART_ON_LIN_BOOTLOADER = 0x1000
    }
}
