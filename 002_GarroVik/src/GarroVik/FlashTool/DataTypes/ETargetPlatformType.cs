/*
 * Names target platform families; Unknown is -1, so zero matches no member and a default value is
 * not Unknown.
 */
namespace GarroVik.FlashTool.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum ETargetPlatformType
    {
        Unknown = -1,
        STM32 = 1,
        FM4 = 2,
        PIC = 3,
        STM8 = 4,
        FM3 = 5,
        NRF51 = 6,
        TLE987 = 7,
        RL78 = 8,
        CYPRESS = 9,
        GIGADEVICE32 = 10,
        /// <summary>
        /// RENESAS sits at 999, apart from the run 1 through 10.
        /// </summary>
        RENESAS = 999
    }
}
