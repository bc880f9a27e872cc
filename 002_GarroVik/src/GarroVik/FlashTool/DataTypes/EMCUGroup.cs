using System;

namespace GarroVik.FlashTool.DataTypes
{
    /// <summary>
    /// Every value is set explicitly, with gaps between blocks, so member order means nothing and a
    /// new member needs an unused number.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EMCUGroup
    {
        /// <summary>
        /// Zero is the default, so an unassigned group reads as UNKNOWN.
        /// </summary>
        UNKNOWN = 0,
        /// <summary>
        /// 古いターゲットはこちらを使用する。
        /// 主に0x10単位のラインナップの場合にこちらのグループを使用
        /// </summary>
        [Obsolete]RENESAS_R8C_TINY_LOW_VAL = 0x01, // 古いターゲットはこちらを使用する
        //
        // 0x10単位でターゲットが分かれているものはこちらを使用する
        //
        [Obsolete]RENESAS2110 = 0x10, // NPAE_V340LF_TNPF141X
        [Obsolete]RENESAS2111 = 0x11, // NPAE_V340LF_TNPF111X
        [Obsolete]RENESAS2112 = 0x12, // NPAE_V340LF_TNPF101X
        [Obsolete]RENESAS2113 = 0x13, // NPAE_V340LF_TNPF109X
        [Obsolete]RENESAS2114 = 0x14, // NPAE_V340LF_TNPB142X
        [Obsolete]RENESAS2115 = 0x15, // NPAE_V340LF_TNPB119X
        [Obsolete]RENESAS2116 = 0x16, // NPAE_V340LF_TNPD143X
        [Obsolete]RENESAS2117 = 0x17, // NPAE_V340LF_TNPD148
        [Obsolete]RENESAS2118 = 0x18, // NPAE_V340LF_TNPC112
        [Obsolete]RENESAS2119 = 0x19, // NPAE_V340LF_TNPC114
        [Obsolete]RENESAS211A = 0x1A, // BiblPB21
        [Obsolete]RENESAS211B = 0x1B, // BiblPB22
        [Obsolete]RENESAS2120 = 0x30, // ep_2531_161
        [Obsolete]RENESAS2121 = 0x31, // NPHC
        [Obsolete]RENESAS2122 = 0x32, // NPHD
        [Obsolete]RENESAS2123 = 0x33, // NPHF
        [Obsolete]RENESAS2124 = 0x34, // NPHH
        /// <summary>
        /// Not marked Obsolete like its neighbours, so using it raises no compiler warning.
        /// </summary>
        RENESAS2125 = 0x35, // ep_2531_033
        [Obsolete]RENESAS2126 = 0x36, // TWCC
        [Obsolete]RENESAS2127 = 0x37, // TWCG
        [Obsolete]RENESAS2128 = 0x38, // TWCJ
        [Obsolete]RENESAS2129 = 0x39, // TWDA
        [Obsolete]RENESAS212A = 0x3A, // NPOA
        RENESAS212B = 0x3B, // NPCA
        [Obsolete]RENESAS212C = 0x3C, // XMODEM
        RENESAS212D = 0x3D, // TWCS
        [Obsolete]RENESAS212E = 0x3E, // TWCX
        [Obsolete]RENESAS212F = 0x3F, // NPHJ
        /// <summary>
        /// The number continues from 0x3F; the letter in the name does not give the value.
        /// </summary>
        [Obsolete]RENESAS212G = 0x40, // NPNH
        [Obsolete]RENESAS212H = 0x41, // NPNJ
        [Obsolete]RENESAS212I = 0x42, // NPOE
        [Obsolete]RENESAS212J = 0x43, // NPPX
        [Obsolete]RENESAS212K = 0x44, // NPNBA
        [Obsolete]RENESAS212L = 0x45, // NPNBD
        RENESAS2133C = 0x50, // D11
        RENESAS2L35M = 0x51, // J13
        //
        // R5F10Y1・・・など 16ピン以下のマイコンの品種はここに集約する
        //
        RENESAS_RL78G13 = 0x52,
        RENESAS_RL78G14 = 0x53,
        //
        // STMICRO ターゲット
        //
        STM32F100 = 0x60,
        /// <summary>
        /// Each other family takes its own 0x10 block, e.g. STM32 0x60, PIC 0x70, FM4 0x80, STM8
        /// 0xA0.
        /// </summary>
        STM32G070 = 0x61,
        //
        // PIC-Microchip マイコン
        //
        PIC18F2xK22_PIC18F4xK22 = 0x70, // [PIC18Fx2K22_4K22_0x10 ]
        //
        // FUJITSU
        //
        FM4_MB9B160R = 0x80, // MB9BF16M.4
        S6E2H = 0x81, // MB9A240M.4
        FM3_MB9B520M = 0x90, // MB9BF52M.4

        STM8S003 = 0xA0,
        STM8S005 = 0xA1,

        NRF51822 = 0xB0,

        TLE987X = 0xC0,

        PSOC4100S = 0xD0,

        // GigaDevice targets

        // GD32E230(Low-density & Medium-density Devices)
        GD32E230 = 0xE0,

        // GD32L233(Medium-density Devices)
        GD32L233 = 0xF0,
    }
}
