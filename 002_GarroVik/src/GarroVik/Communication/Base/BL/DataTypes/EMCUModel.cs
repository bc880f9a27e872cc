namespace GarroVik.Communication.Base.BL.DataTypes
{
    //Keep numbering in mind, e.g. the STM32 are 1536 == 0x600 ... 1551 == 0x60F, although we want STM32F100, we have to move the starting point because the two LSB bits are identifying devices
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EMCUModel
    {
        //All Bootloader Applications use the LOW_VAL numbers until the MCU Model is identified
        UNKNOWN = 0x00,
        /// <summary>
        /// The LOW_VAL member is both the family placeholder and its first part, and the family's
        /// parts follow it in consecutive values, here 0x350 to 0x353. Numbers not listed still
        /// cast to EMCUModel, but Enum.IsDefined reports them as undefined.
        /// </summary>
        RENESAS2125_LOW_VAL_OR_RENESAS21254 = 0x350,
        RENESAS21256 = 0x351,
        RENESAS21257 = 0x352,
        RENESAS21258 = 0x353,

        RENESAS212B_LOW_VAL_OR_RENESAS212B7 = 0x3B0,
        RENESAS212B8 = 0x3B1,
        RENESAS212BA = 0x3B2,
        RENESAS212BC = 0x3B3,

        RENESAS212D_LOW_VAL_OR_RENESAS212D7 = 0x3D0,
        RENESAS212D8 = 0x3D1,
        RENESAS212DA = 0x3D2,
        RENESAS212DC = 0x3D3,

        RENESAS21331C = 0x500,
        RENESAS21332C = 0x501,
        RENESAS21334C = 0x502,
        RENESAS21335C = 0x503,
        RENESAS21336C = 0x504,

        RENESAS2L357M = 0x506,
        RENESAS2L358M = 0x507,
        RENESAS2L35AM = 0x508,
        RENESAS2L35CM = 0x509,

        RENESAS100LH = 0x520,
        RENESAS100LJ = 0x521,
        RENESAS100LK = 0x522,
        RENESAS100LL = 0x523,
        RENESAS100LE = 0x524,

        RENESAS104MH = 0x530,
        RENESAS104MJ = 0x531,
        RENESAS104MK = 0x532,
        RENESAS104ML = 0x533,
        RENESAS104ME = 0x534,

        /// <summary>
        /// 0x600 is 1536 decimal, the start of the STM32 range described above.
        /// </summary>
        STM32F100_LOW_VAL_OR_STM32F100RB = 0x600,
        STM32F100VC = 0x601,
        STM32F101VC = 0x602,
        STM32F103VC = 0x603,
        STM32G070RB = 0x604, 

        /// <summary>
        /// Same scheme: 0x700 stands for the PIC family until the exact part is known, and also for
        /// PIC18F44K22.
        /// </summary>
        PIC18LFK22_LOW_VAL_OR_PIC18F44K22 = 0x700,

        PIC18F45K22 = 0x701,
        PIC18F46K22 = 0x702,

        MB9BF166NPMC = 0x800,
        MB9BF167NPMC = 0x801,
        MB9BF168NPMC = 0x802,

        S6E2H14F0A = 0x810,
        S6E2H16F0A = 0x811,

        MB9BF521K = 0x900,
        MB9BF522K = 0x901,
        MB9BF524K = 0x902,

        STM8S003F3 = 0xA00,
        STM8S005K6 = 0xA10,

        NRF51822_XXAA = 0xB00,
        NRF51822_XXAB = 0xB01,
        NRF51822_XXAC = 0xB02,

        TLE9877QXA40 = 0xC00,
        TLE9879QXA40 = 0xC01,

        CY8C4126AZI_455 = 0xD00,

        GD32E230K4 = 0xE00,
        GD32E230K6 = 0xE01,
        GD32E230K8 = 0xE02,
        GD32L233KB = 0xF01,


    }
}
