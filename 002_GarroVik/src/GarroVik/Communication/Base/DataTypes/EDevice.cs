/*
 * Integer identifiers for device models, grouped by range: control boxes from 2 to 41, one power
 * supply at 70, handsets from 80 to 96, and test or placeholder entries at 101 and above.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDevice : int {
    /// <summary>
    /// None (0) is the value an uninitialised EDevice field holds; Unknown is a separate member
    /// with value 1.
    /// </summary>
    None = 0,
    Unknown = 1,

    // Controlboxes:
    LogicS = 2,
    LogicB = 3,
    LogicK = 4,
    BasicS = 5,
    CBCRenlatix = 6,
    CBCLAZBOY = 8,
    FLEXBasic = 9,
    FLEXComfort = 10,
    COMPACT_2 = 12,
    COMPACT_3 = 13,
    CBCKB = 15,
    SMART_2 = 17,
    SMART_2_KB = 18,
    LIBERTY = 19,
    FLEX = 20,
    CBX1 = 21,
    CBX2 = 22,
    CBXI = 23,
    LOGICdrive = 24,
    LOGICdrive_KB = 25,
    SIMPLICITYframe = 26,
    SMARTneo = 27,
    SMARTneoPro = 28,
    SMARTneoKB = 29,
    SMARTneoKBPro = 30,
    SMARTneoV2 = 31,
    SMARTneoProV2 = 32,
    SMARTneoKBV2 = 33,
    SMARTneoKBProV2 = 34,
    Dynamic_Motion = 35,
    SMARTneoSga = 36,
    SMARTneoSgaV2 = 37,
    VICI_ABF = 38,
    DMDinline = 39,
    SMARTneo3G = 40,
    COMPACTneo = 41,

    // Power supplies:
    LOGICpower = 70,

    // Handsets:
    HSTOUCH = 80,
    HSCLAZ = 81,
    LOGIClink = 82,
    HSCOV = 83,
    DMUI_C = 84,
    HSTOUCH_UI = 85,
    DMUI_HSU_FL = 86,
    TOUCH_FX_GD32_LIN = 87,
    TOUCH_FX_GD32_UART = 88,
    PADDLE_GD32_UART = 89,
    PADDLE_GD32_LIN = 90,
    DMIPaddle_Ology_GD32 = 91,
    DMI_BLUE = 92,
    AiO_PADDLE_LIN = 94,
    CBI_HSUF_GD32 = 95,
    DMI_HSUF_GD32 = 96,

    // Test devices:
    TE_BURNIN = 201,
    /// <summary>
    /// The declaration order does not follow the value order here: TE_BURNIN is 201 and LOGIC_ISP_D
    /// is 300, while the Unknown members that follow use 101 to 109.
    /// </summary>
    LOGIC_ISP_D = 300,
    UnknownXCP = 101,
    UnknownLogicX = 102,
    UnknownCBXX = 103,

    UnknownTestDevice = 104,

    UnknownHandsetDevice = 105,

    UnknownXCPOnCAN = 106,
    UnknownXCPOnLIN = 107,

    UnknownPDPHandSetDevice = 108,
    UnknownPDPAccessoryDevice = 109
}
