using System.ComponentModel;

namespace GarroVik.Communication.Base.BL.DataTypes
{
    /// <summary>
    /// This Enum represents the ID of microcontroller in hex format based on bootloader Mnemonics
    /// In future we can add any MCU ID so I have keep back and front space to add ID without breaking interface. 
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum EMCUModel
    {
        /// <summary>
        /// Values are grouped in blocks per chip family, with gaps left so new IDs fit without
        /// renumbering.
        /// </summary>
        UNKNOWN                                     = 0x0,
        /// <summary>
        /// A LOW_VAL name marks the first value of its family block and also stands for that
        /// block's lowest variant.
        /// </summary>
        RENESAS2125_LOW_VAL_OR_RENESAS21254         = 0x0350,           // cleared new value(9101), still works with legacy update app (easier for legacy OEMs); only range from RENESAS2125 to RENESAS21258 was strictly reserved
        RENESAS21256                                = 0x0351,           // cleared new value(9101), still works with legacy update app
        RENESAS21257                                = 0x0352,           // cleared new value(9101), still works with legacy update app
        RENESAS21258                                = 0x0353,           // cleared new value(9101), still works with legacy update app
        RENESAS212B_LOW_VAL_OR_RENESAS212B7         = 0x03B0,
        RENESAS212B8                                = 0x03B1,
        RENESAS212BA                                = 0x03B2,
        RENESAS212BC                                = 0x03B3,
        RENESAS212D_LOW_VAL_OR_RENESAS212D7         = 0x03D0,
        RENESAS212D8                                = 0x03D1,
        RENESAS212DA                                = 0x03D2,
        RENESAS212DC                                = 0x03D3,
        /// <summary>
        /// 0x0505 is left free inside this block.
        /// </summary>
        RENESAS21331C                               = 0x0500,
        RENESAS21332C                               = 0x0501,
        RENESAS21334C                               = 0x0502,
        RENESAS21335C                               = 0x0503,
        RENESAS21336C                               = 0x0504,
        RENESAS2L357M                               = 0x0506,
        RENESAS2L358M                               = 0x0507,
        RENESAS2L35AM                               = 0x0508,
        RENESAS2L35CM                               = 0x0509,
        RENESAS100LH                                = 0x0520,
        RENESAS100LJ                                = 0x0521,
        RENESAS100LK                                = 0x0522,
        RENESAS100LL                                = 0x0523,
        RENESAS100LE                                = 0x0524,
        RENESAS104MH                                = 0x0530,
        RENESAS104MJ                                = 0x0531,
        RENESAS104MK                                = 0x0532,
        RENESAS104ML                                = 0x0533,
        RENESAS104ME                                = 0x0534,
        /// <summary>
        /// STM32 family block starts at 0x0600.
        /// </summary>
        STM32F100_LOW_VAL_OR_STM32F100RB            = 0x0600,
        STM32F100VC                                 = 0x0601,
        STM32F101VC                                 = 0x0602,
        STM32F103VC                                 = 0x0603,
        STM32G070RB                                 = 0x0604,
        /// <summary>
        /// PIC family block starts at 0x0700.
        /// </summary>
        PIC18LFK22_LOW_VAL_OR_PIC18F44K22           = 0x0700,
        PIC18F45K22                                 = 0x0701,
        PIC18F46K22                                 = 0x0702,
        /// <summary>
        /// Within a family the high nibble of the low byte separates sub-families, e.g. 0x0800 and
        /// 0x0810.
        /// </summary>
        MB9BF166NPMC                                = 0x0800,
        MB9BF167NPMC                                = 0x0801,
        MB9BF168NPMC                                = 0x0802,
        S6E2H14F0A                                  = 0x0810,
        S6E2H16F0A                                  = 0x0811,
        MB9BF521K                                   = 0x0900,
        MB9BF522K                                   = 0x0901,
        MB9BF524K                                   = 0x0902,
        /// <summary>
        /// Variants here step by 0x10, not by 1.
        /// </summary>
        STM8S003F3                                  = 0x0A00,
        STM8S005K6                                  = 0x0A10,
        NRF51822_XXAA                               = 0x0B00,
        NRF51822_XXAB                               = 0x0B01,
        NRF51822_XXAC                               = 0x0B02,
        TLE9877QXA40                                = 0x0C00,
        TLE9879QXA40                                = 0x0C01,
        CY8C4126AZI_455                             = 0x0D00,
        GD32E230K4                                  = 0x0E00,
        GD32E230K6                                  = 0x0E01,
        GD32E230K8                                  = 0x0E02,
        /// <summary>
        /// 0x0F00 is not assigned.
        /// </summary>
        GD32L233KB                                  = 0x0F01,
    }

    /// <summary>
    /// This Enum represents the CPU Manufacturer in hex format based on bootloader Mnemonics
    /// In future we can add any CPUMFR ID so I have keep back and front space to add of each CPUMFR ID without breaking interface.
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum ECPUManufacturer
    {
        /// <summary>
        /// Implicit value 0; adding members before it would shift stored numbers.
        /// </summary>
        Renesas,
    }

    /// <summary>
    /// This Enum represents the CPUTYPE Manufacturer in hex format based on bootloader Mnemonics
    /// In future we can add any CPUTYPE ID so I have keep back and front space to add of each CPUTYPE ID without breaking interface.
    /// </summary>
    [EditorBrowsable (EditorBrowsableState.Always)]
    public enum ECPUTypesRenesas
    {
        /// <summary>
        /// Implicit values 0 and 1; order matters if values are persisted.
        /// </summary>
        Renesas_21257,
        Renesas_21258,
    }
}
