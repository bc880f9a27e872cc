/*
 * A plain enum, not Flags. The values 0 to 13 run without gaps, and None (0) is kept apart from
 * Unknown (1), so a default value reads as None.
 */
namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// Bootloader Types
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EBootloader
    {
        None = 0,
        Unknown=1,
        R8C = 2,
        STM32 = 3,
        PIC = 4,
        FM4 = 5,
        STM8 = 6,
        FM3 = 7,
        TLE987_FASTLIN = 8,
        LOGIClinkAPI = 9,
        NRF51 = 10,
        RL78 = 11,
        MISADEX = 12,
        Cypress = 13
    }
}
