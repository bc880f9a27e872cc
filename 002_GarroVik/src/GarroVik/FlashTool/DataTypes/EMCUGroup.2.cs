using System;
using System.ComponentModel;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Supported MCU business units
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EMCUGroup
    {
        /// <summary>
        /// default value
        /// </summary>
        UNKNOWN = 0x00,

        /// <summary>
        /// The Renesas RH850 group (Renesas R8C Tiny Low Val) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS_R8C_TINY_LOW_VAL = 0x01,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021801J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2110 = 0x10,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021802J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2111 = 0x11,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021803J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2112 = 0x12,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021901J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2113 = 0x13,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021902J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2114 = 0x14,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021911J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2115 = 0x15,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021912J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2116 = 0x16,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021913J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2117 = 0x17,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021914J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2118 = 0x18,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021921J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2119 = 0x19,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021922J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS211A = 0x1a,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH021923J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS211B = 0x1b,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023001J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2120 = 0x30,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023002J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2121 = 0x31,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023003J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2122 = 0x32,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023101J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2123 = 0x33,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023102J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2124 = 0x34,

        /// <summary>
        /// Unlike its neighbours, this member has no Obsolete attribute, so code that uses it
        /// compiles without an obsolete warning.
        /// </summary>
        RENESAS2125 = 0x35,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_D1x-512K) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2126 = 0x36,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_C1H-1M) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2127 = 0x37,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_D1x-2M) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2128 = 0x38,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023104J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS2129 = 0x39,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_R01UH023111J) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212A = 0x3a,

        /// <summary>
        /// This member also has no Obsolete attribute, unlike the entries around it, so it can be
        /// used without a compiler warning.
        /// </summary>
        RENESAS212B = 0x3b,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_D1x-1M_CPU1Flash) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212C = 0x3c,

        /// <summary>
        /// No Obsolete attribute here either, so this member stays usable without warnings among
        /// otherwise retired entries.
        /// </summary>
        RENESAS212D = 0x3d,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_D1x-4M) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212E = 0x3e,

        /// <summary>
        /// The Renesas RH850 group (R01UH0218J_C1H-2M) is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212F = 0x3f,

        /// <summary>
        /// The RENESAS2147B device group is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212G = 0x40,

        /// <summary>
        /// The RENESAS2147C device group is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212H = 0x41,

        /// <summary>
        /// The RENESAS2147E device group is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212I = 0x42,

        /// <summary>
        /// The RENESAS2147F device group is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212J = 0x43,

        /// <summary>
        /// The RENESAS2147G device group is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212K = 0x44,

        /// <summary>
        /// The RENESAS2147H device group is not supported anymore.
        /// </summary>
        [Obsolete]
        RENESAS212L = 0x45,

        /// <summary>
        /// From this point the members have no Obsolete attribute. The values jump from 0x45 to
        /// 0x50, leaving a gap of unused numbers.
        /// </summary>
        RENESAS2133C = 0x50,

        RENESAS2L35M = 0x51,

        /// <summary>
        /// The two RL78 entries take 0x52 and 0x53, continuing the Renesas run.
        /// </summary>
        RENESAS_RL78G13 = 0x52,

        RENESAS_RL78G14 = 0x53,

        /// <summary>
        /// Each family keeps its own high nibble, with variants numbered upward inside it. For
        /// example, STM32 uses 0x60 and 0x61, and STM8 uses 0xA0 and 0xA1. A new variant should
        /// take the next free low nibble in its family.
        /// </summary>
        STM32F100 = 0x60,
        STM32G070 = 0x61,

        PIC18F2xK22_PIC18F4xK22 = 0x70,

        /// <summary>
        /// FM4_MB9B160R and S6E2H share the 0x8_ block.
        /// </summary>
        FM4_MB9B160R = 0x80,

        S6E2H = 0x81,

        /// <summary>
        /// FM3 gets its own 0x9_ block, separate from the 0x8_ block above.
        /// </summary>
        FM3_MB9B520M = 0x90,

        STM8S003 = 0xA0,

        STM8S005 = 0xA1,

        NRF51822 = 0xB0,

        TLE987X = 0xC0,

        PSOC4100S = 0xD0,

        GD32E230 = 0xE0,

        /// <summary>
        /// Every value here fits in one byte. Numbers are set explicitly, so reordering members
        /// changes nothing, but renumbering one changes what any integer cast of it yields.
        /// </summary>
        GD32L233 = 0xF0,
    }
}
