/*
 * Enumerates bootloader families as sequential int values, not bit flags, so combining them is
 * meaningless: R8C | PIC gives 6, which reads as STM8.
 */
namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable (System.ComponentModel.EditorBrowsableState.Always)]
    public enum EBootloader : int
    {
        None = 0x00000000,
        Unknown = 0x00000001,
        R8C = 0x00000002,
        STM32 = 0x00000003,
        PIC = 0x00000004,
        FM4 = 0x00000005,
        STM8 = 0x00000006,
        FM3 = 0x00000007,
        TLE987_FASTLIN = 0x00000008,
        LOGIClinkAPI = 0x00000009,
        NRF51 = 0x0000000A,
        RL78 = 0x0000000B,
        MISADEX = 0x0000000C,
        Cypress = 0x0000000D
    }
}
