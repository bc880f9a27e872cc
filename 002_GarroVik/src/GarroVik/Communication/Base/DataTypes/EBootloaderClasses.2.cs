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

        // Names 001 and 009 use that no 002 source defines. Values are chosen, not from a device.
        // Bit 30 marks them (with their own bits 16 and up), so no existing flag test matches them and the
        // names of the existing values do not change; X | marker keeps the flags of X for the tests.
        BUSLOAD = 0x40010000,
        BUSLOAD_BYTESTUFFING = 0x40020000,
        BUSLOAD_CAN = 0x40030000,
        BUSLOAD_LIN = 0x40040000,
        BUSLOAD_USB2LOGIC_MICRO = 0x40050000,
        ALL = 0x40060000,
        BL_AMC_ADaPTER = 0x40070000,
        BL_CB_USBCAN = 0x40080000,
        Bootloader_1to2 = 0x40090000,
        Bootloader_UnknownMISADEXBootloader = 0x400A0000,
        CBC06x = 0x400B0000,
        CBCMOB = 0x400C0000,
        CanBUS_ALL = 0x400D0000,
        CanBUS_CAN_ONLY = 0x400E0000,
        CanBUS_DR = 0x400F0000,
        Combi3 = 0x40100000,
        ControlBox = 0x40110000,
        IEC_HMAxxBL = 0x40120000,
        IEC_IMA01xBL = 0x40130000,
        IEC_KMD1xxxBL = 0x40140000,
        ISO_TP = 0x40150000,
        LH_S12BL = 0x40160000,
        LH_S12_BL = 0x40170000,
        LH_STM32F_BL = 0x40180000,
        LIN_ALL = 0x40190000,
        LIN_UART = 0x401A0000,
        LIN_UART_DROPBOXCABLE = 0x401B0000,
        LIN_XCP_CLASSIC = 0x401C0000,
        MDF1 = 0x401D0000,
        MDF2 = 0x401E0000,
        MVR1D = 0x401F0000,
        SERIAL = 0x40200000,
        SERIAL_GW1ST_BL = 0x40210000,
        SRV063 = 0x40220000,
        SRV06x = 0x40230000,
        ST_BL = 0x40240000,
        ST_BL2 = 0x40250000,
        SerialBootloader = 0x40260000,
        SerialXL = 0x40270000,
        SystemLITE = 0x40280000,
        SystemXL = 0x40290000,
        USBBootloader = 0x402A0000,
        VGEM = 0x402B0000,
        XCP_LIN_SLAVE_HP = 0x402C0000,
        XCP_ON_CAN = 0x402D0000,
        XCP_ON_LIN = 0x402E0000,
        XCP_ON_RS232 = 0x402F0000,
    }
}
