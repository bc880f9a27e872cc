using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory.DataTypes
{
    /// <summary>
    /// Bits 7..5 hold the control part and bits 4..0 the instruction. Command_Pos uses the low five
    /// bits for POS1 to POS32; for example, 0x04 shows POS5. The values are not in name order:
    /// DisplayOff 0x87 is below DisplayOn 0x88, and Command_E 0x89 follows them. Command_PosN at
    /// 0xF5 takes an extension value of at most 19.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EHandsetDisplayCommand
    {
        //
        // 7..5: Control
        // 4..0: Instruction
        //

        //
        // Command Byte: Characters
        //
        Command_Pos = 0x00, // POS Text -> mask: 0b xxx1 1111 - commands 0 to 31 show POS1 to POS32

        // Function keys
        Command_Memo = 0x82, // 130d, MEMO     Print

        Command_Menu = 0x83, // 131d, MENU     Print
        Command_Hot = 0x84, // 132d, HOT      Print
        Command_DisplayOn = 0x88, // 136d, DISPLAY ON
        Command_DisplayOff = 0x87, // 135d, DISPLAY OFF

        // Letters/Convenient mnemonics
        Command_A = 0x90, // 144d, A        Print
        Command_E = 0x89, // 137d, E        Print
        Command_H = 0x8F, // 143d, H        Print (displayed as "H" or as "d" due to edges/corners)
        Command_Res = 0x8A, // 138d, RES      Print
        Command_Bat = 0x8B, // 139d, BAT      Print
        Command_Cal = 0x8C, // 140d, CAL      Print
        Command_On = 0x8D, // 141d, ON       Print
        Command_Off = 0x8E, // 142d, OFF      Print
        Command_Loc = 0x91, // 145d, LOC      Print

        //
        //  Command Byte: Control codes
        //
        Command_ControlID = 0xF0, // 240d, Control ID
        Command_AllOff = 0xF1, // 241d, All Off
        Command_AllOn = 0xF2, // 242d, All On
        Command_None = 0xF3, // 243d, None
        Command_AllSegments = 0xF4, // 244d, All Segments

        // Single position extensions (1~20) - Observe orientation is "upside down" (toward Max values on left ctrl boxes)
        Command_PosN = 0xF5, // 245, N (extension value) <= 19 -> mask 0b11xx xxxx
    }

    /// <summary>
    /// UNKNOWN is 0, which is also what an unassigned field holds.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EHandsetProtocolFamily
    {
        UNKNOWN = 0,
        PARALLEL = 1,
        SERIAL_115K = 2,
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EHandsetType
    {
        HSTYPE_4M2 = 0,
        HSTYPE_4M4 = 1,
        HSTYPE_6M2 = 2,
        HSTYPE_6M4 = 3,
        HSTYPE_HSF_4M2 = 4,
        HSTYPE_HSF_4M4 = 5,
        HSTYPE_HSCW_4M2 = 6,
        HSTYPE_HSCW_4M4 = 7,
        HSTYPE_HSC_LAZ = 8,
        HSTYPE_PROTOUCH_RF = 9,
        HSTYPE_PROTOUCH_CABLE = 10,
        HSTYPE_HSCKB_KI = 11,
        HSTYPE_SERIAL_115KB = 12,
    }

    /// <summary>
    /// The frequency is named in each member, not stored in its value; the value is only an index
    /// from 0 to 5.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EBlinkFrequency
    {
        Blink_Freq_0 = 0,
        Blink_Freq_250 = 1,
        Blink_Freq_330 = 2,
        Blink_Freq_500 = 3,
        Blink_Freq_1000 = 4,
        Blink_Freq_250_1000 = 5
    }
}
