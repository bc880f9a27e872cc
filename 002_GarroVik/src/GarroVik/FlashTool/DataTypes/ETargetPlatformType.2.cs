using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Supported MCU platform types
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ETargetPlatformType
    {
        /// <summary>
        /// default(ETargetPlatformType) is 0, which matches no named member, because the default
        /// value Unknown is -1.
        /// </summary>
        Unknown = -1,
        STM32 = 0x01,
        FM4 = 0x02,
        PIC = 0x03,
        STM8 = 0x04,
        FM3 = 0x05,
        /// <summary>
        /// Enum.GetValues lists members by value, not by declaration order.
        /// </summary>
        RENESAS = 999,
        NRF51 = 0x06,
        TLE987 = 0x07,
        RL78 = 0x08,

        CYPRESS = 0x09,

        GIGADEVICE32 = 0x0A,
        ARM = 0x3E8,
        ARM32 = 0x3E9,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        CT315 = 28672,
        CTFamily = 28673,
        LCK01_TS11 = 28674,
        LDA2_Atmega64 = 28675,
    }
}
