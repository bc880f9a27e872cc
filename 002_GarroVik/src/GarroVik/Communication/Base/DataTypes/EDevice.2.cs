using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDevice
{
    None = 0,
    Unknown = 1,
    LogicS = 2,
    LogicB = 3,
    LogicK = 4,
    BasicS = 5,
    CBCRenlatix = 6,
    CBCLAZBOY = 8,
    FLEXBasic = 9,
    FLEXComfort = 10, // 0x0000000A
    COMPACT_2 = 12, // 0x0000000C
    COMPACT_3 = 13, // 0x0000000D
    CBCKB = 15, // 0x0000000F
    SMART_2 = 17, // 0x00000011
    SMART_2_KB = 18, // 0x00000012
    LIBERTY = 19, // 0x00000013
    FLEX = 20, // 0x00000014
    CBX1 = 21, // 0x00000015
    CBX2 = 22, // 0x00000016
    CBXI = 23, // 0x00000017
    LOGICdrive = 24, // 0x00000018
    LOGICdrive_KB = 25, // 0x00000019
    SIMPLICITYframe = 26, // 0x0000001A
    SMARTneo = 27, // 0x0000001B
    SMARTneoPro = 28, // 0x0000001C
    SMARTneoKB = 29, // 0x0000001D
    SMARTneoKBPro = 30, // 0x0000001E
    SMARTneoV2 = 31, // 0x0000001F
    SMARTneoProV2 = 32, // 0x00000020
    SMARTneoKBV2 = 33, // 0x00000021
    SMARTneoKBProV2 = 34, // 0x00000022
    Dynamic_Motion = 35, // 0x00000023
    SMARTneoSga = 36, // 0x00000024
    SMARTneoSgaV2 = 37, // 0x00000025
    VICI_ABF = 38, // 0x00000026
    DMDinline = 39, // 0x00000027
    SMARTneo3G = 40, // 0x00000028
    COMPACTneo = 41, // 0x00000029
    LOGICpower = 70, // 0x00000046
    HSTOUCH = 80, // 0x00000050
    HSCLAZ = 81, // 0x00000051
    LOGIClink = 82, // 0x00000052
    HSCOV = 83, // 0x00000053
    DMUI_C = 84, // 0x00000054
    HSTOUCH_UI = 85, // 0x00000055
    DMUI_HSU_FL = 86, // 0x00000056
    TOUCH_FX_GD32_LIN = 87, // 0x00000057
    TOUCH_FX_GD32_UART = 88, // 0x00000058
    PADDLE_GD32_UART = 89, // 0x00000059
    PADDLE_GD32_LIN = 90, // 0x0000005A
    DMIPaddle_Ology_GD32 = 91, // 0x0000005B
    DMI_BLUE = 92, // 0x0000005C
    AiO_PADDLE_LIN = 94, // 0x0000005E
    CBI_HSUF_GD32 = 95, // 0x0000005F
    DMI_HSUF_GD32 = 96, // 0x00000060
    /// <summary>
    /// TE_BURNIN (201) and LOGIC_ISP_D (300) are outside every range used by the other members.
    /// </summary>
    TE_BURNIN = 201, // 0x000000C9
    LOGIC_ISP_D = 300, // 0x0000012C
    /// <summary>
    /// The Unknown* members at 101..109 are separate from Unknown = 1.
    /// </summary>
    UnknownXCP = 101, // 0x00000065
    UnknownLogicX = 102, // 0x00000066
    UnknownCBXX = 103, // 0x00000067
    UnknownTestDevice = 104, // 0x00000068
    UnknownHandsetDevice = 105, // 0x00000069
    UnknownXCPOnCAN = 106, // 0x0000006A
    UnknownXCPOnLIN = 107, // 0x0000006B
    UnknownPDPHandSetDevice = 108, // 0x0000006C
    UnknownPDPAccessoryDevice = 109, // 0x0000006D
    LIN_Analyser = 0x12D,
    UnknownLogicB = 0x12E,
    UnknownLogicK = 0x12F,
    UnknownLogicS = 0x130,
    // Devices 012 (GarroVik.Core) names; not in any 002 source, values chosen above the ranges here.
    CB = 9103,
    ONEPCD_1 = 9124,
    lngTCControlBoxA5200_35_BD = 9136,
    lngTCControlBoxA5200_35_LP = 9137,
    lngTCControlBoxA5200_39_BD = 9138,
}

[EditorBrowsable(EditorBrowsableState.Always)]
[System.Flags]
public enum EDeviceTypes
{
    CONTROLBOX = 1,
    BOOTLOADER = 2,
    ALL = BOOTLOADER | CONTROLBOX, // 0x00000003
}
