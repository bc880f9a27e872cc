/*
 * Numeric IDs for MCU models, grouped in hex blocks by family. In the older blocks the first
 * value, such as 0x350 or 0x600, is the family's LOW_VAL entry and also names its first model, and
 * later models count up by one. Members declared from GD32E103TBT6 onward take values from 0x1000
 * upward one by one. Two pairs are the exception and sit as bounds around older blocks.
 */
namespace GarroVik.Communication.Base.BL.DataTypes
{
    //Keep numbering in mind, e.g. the STM32 are 1536 == 0x600 ... 1551 == 0x60F, although we want STM32F100, we have to move the starting point because the two LSB bits are identifying devices
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EMCUModel
    {
        //All Bootloader Applications use the LOW_VAL numbers until the MCU Model is identified
        UNKNOWN = 0x00,
        /// <summary>
        /// Worked example: RENESAS21257 is 0x352, two steps above this base of 0x350, so it is the
        /// third model after the LOW_VAL entry.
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

        /// <summary>
        /// This block has no LOW_VAL entry. Five models fill 0x500..0x504, 0x505 is not used, and
        /// the next block starts at 0x506.
        /// </summary>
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
        /// This block covers 0x600..0x604. Further STM32 names outside this block are declared
        /// later at 0x1037..0x103F.
        /// </summary>
        STM32F100_LOW_VAL_OR_STM32F100RB = 0x600,
        STM32F100VC = 0x601,
        STM32F101VC = 0x602,
        STM32F103VC = 0x603,
        STM32G070RB = 0x604, 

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
        /// <summary>
        /// GD32L233KB stands alone at 0xF01, and no member has 0xF00.
        /// </summary>
        GD32L233KB = 0xF01,
        /// <summary>
        /// From here, values rise by one per member from 0x1000 to 0x1023, and again from 0x1026 to
        /// 0x103F. 0x1024 and 0x1025 are not used, because the two PIC18 members declared in
        /// between take 0x703 and 0x6FF.
        /// </summary>
        GD32E103TBT6 = 0x1000,
        GD32E230FBT6 = 0x1001,
        GD32L233KBT = 0x1002,
        GD32L233KC = 0x1003,
        MB9AF135K = 0x1004,
        MB9AF137M = 0x1005,
        MB9AF143L = 0x1006,
        MB9AF143M = 0x1007,
        MB9AF143N = 0x1008,
        MB9AF143S = 0x1009,
        MB9AF144K = 0x100A,
        MB9AF144L = 0x100B,
        MB9AF144M = 0x100C,
        MB9AF144N = 0x100D,
        MB9AF144S = 0x100E,
        MB9AF156K = 0x100F,
        MB9AF156L = 0x1010,
        MB9AF156M = 0x1011,
        MB9AF156N = 0x1012,
        MB9AF156S = 0x1013,
        MB9B120T = 0x1014,
        MB9B120U = 0x1015,
        MB9B510T = 0x1016,
        MB9BF504N = 0x1017,
        MB9BF504Q = 0x1018,
        MB9BF504T = 0x1019,
        MB9BF506R = 0x101A,
        MB9BF568T = 0x101B,
        MB9BG308B = 0x101C,
        MB9BG309B = 0x101D,
        MB9BG549B = 0x101E,
        NRF51822_CDAB = 0x101F,
        NRF51822_CEAA = 0x1020,
        NRF51822_CFAC = 0x1021,
        NRF52810 = 0x1022,
        NRF52832 = 0x1023,
        // the PIC18 family range PIC18F6722..PIC18F65K22 (AppInfoHeaderAbstract.MCUType) holds 0x700..0x702
        PIC18F65K22 = 0x703,
        /// <summary>
        /// 0x6FF is one below the block base of 0x700. Enum.GetValues sorts by value, so it lists
        /// PIC18F6722 before PIC18LFK22_LOW_VAL_OR_PIC18F44K22 even though it is declared later.
        /// </summary>
        PIC18F6722 = 0x6FF,
        R5F10AMCAFP = 0x1026,
        R5F10AMGAFP = 0x1027,
        R5F10PPC = 0x1028,
        R5F10PPL = 0x1029,
        R5F10PRA = 0x102A,
        R5F21134FP = 0x102B,
        R5F21389FP = 0x102C,
        R7F100GE9AFP = 0x102D,
        R7F100GF8AFP = 0x102E,
        RENESAS96333 = 0x102F,
        RENESAS96335 = 0x1030,
        RENESAS96336 = 0x1031,
        RENESAS96337 = 0x1032,
        RENESAS96385 = 0x1033,
        RENESAS96386 = 0x1034,
        RENESAS96387 = 0x1035,
        RENESAS96388 = 0x1036,
        STM32F051 = 0x1037,
        STM32F051R6 = 0x1038,
        STM32F091 = 0x1039,
        STM32F100CB = 0x103A,
        STM32F103C8 = 0x103B,
        STM32F103RB = 0x103C,
        STM32F103RE = 0x103D,
        STM32F302 = 0x103E,
        STM32_100RE_MVLLQ = 0x103F,
        // the Infineon range XMC1302..XMC1301 holds the TLE987x models 0xC00, 0xC01
        XMC1301 = 0xC02,
        /// <summary>
        /// 0xBFF lies between NRF51822_XXAC (0xB02) and TLE9877QXA40 (0xC00). This pair therefore
        /// brackets only the two TLE values, just as PIC18F6722 and PIC18F65K22 bracket their
        /// block.
        /// </summary>
        XMC1302 = 0xBFF,


    }
}
