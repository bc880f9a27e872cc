/*
 * MCU family codes in bands: 1 and 2, 0x21 to 0x25, 0x41 and 0x42, 0x61, 0x71, and 0x81 and 0x82.
 * UNKNOWN is 0.
 */
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EMCUFamilyType
    {
        UNKNOWN = 0,

        RENESAS_R8C_TINY = 1,
        RENESAS_RL78 = 2,

        STM32F10X = 0x21,
        SPANSION_CYPRESS_FM3 = 0x22,
        SPANSION_CYPRESS_FM4 = 0x23,
        NRF51 = 0x24,
        STM32G070 = 0x25,

        PIC18 = 0x41,
        STM8 = 0x42,
        INFINEON_TLE = 0x61,
        CYPRESS_PSOC4 = 0x71,
        GIGADEVICE32E = 0x81,
        GIGADEVICE32L = 0x82,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        P32PIC24FV32KA301 = 28672,
        /// <summary>
        /// These values count up by one from 28672, far above the highest band code 0x82, so they
        /// cannot collide with it.
        /// </summary>
        P32PIC24FV32KA305 = 28673,
        _0002_ARM_Kinetis = 28674,
        _0040_ARM_Kinetis = 28675,
    }
}
