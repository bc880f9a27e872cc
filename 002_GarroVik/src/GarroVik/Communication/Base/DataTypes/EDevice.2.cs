/*
 * Gives numeric codes to device kinds as EDevice, plus a two-bit EDeviceTypes flag set. The enums
 * only name values and hold no logic. EDevice codes are explicit and sparse, so an integer in a
 * gap still casts to EDevice, but Enum.IsDefined returns false for it and ToString prints the
 * number. EDeviceTypes is separate from EDevice: EDevice.CONTROLBOX is 28675 while
 * EDeviceTypes.CONTROLBOX is 1, so a cast between the two types does not carry names across.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

/// <summary>
/// EditorBrowsableState.Always only affects IDE completion listings and is already the default, so
/// it changes nothing at runtime.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EDevice
{
    /// <summary>
    /// None is 0 and therefore default(EDevice), so unset fields and fresh arrays read as None, not
    /// Unknown.
    /// </summary>
    None = 0,
    Unknown = 1,
    LogicS = 2,
    LogicB = 3,
    LogicK = 4,
    BasicS = 5,
    CBCRenlatix = 6,
    /// <summary>
    /// No member has the value 7, so (EDevice)7 is undefined and prints as "7"; the same holds for
    /// 11, 14 and 16.
    /// </summary>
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
    /// <summary>
    /// Values 42 through 69 have no name; the next code after COMPACTneo (41) is 70.
    /// </summary>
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
    TE_BURNIN = 201, // 0x000000C9
    /// <summary>
    /// This is declared before 101 to 109 but is larger; Enum.GetValues sorts by value, so it lists
    /// 101 to 109 and 201 before 300.
    /// </summary>
    LOGIC_ISP_D = 300, // 0x0000012C
    UnknownXCP = 101, // 0x00000065
    UnknownLogicX = 102, // 0x00000066
    UnknownCBXX = 103, // 0x00000067
    UnknownTestDevice = 104, // 0x00000068
    UnknownHandsetDevice = 105, // 0x00000069
    UnknownXCPOnCAN = 106, // 0x0000006A
    UnknownXCPOnLIN = 107, // 0x0000006B
    UnknownPDPHandSetDevice = 108, // 0x0000006C
    UnknownPDPAccessoryDevice = 109, // 0x0000006D
    /// <summary>
    /// 0x12D is 301, so these four names take 301 to 304, directly after LOGIC_ISP_D.
    /// </summary>
    LIN_Analyser = 0x12D,
    UnknownLogicB = 0x12E,
    UnknownLogicK = 0x12F,
    UnknownLogicS = 0x130,
    // Devices 012 (GarroVik.Core) names; not in any 002 source, values chosen above the ranges here.
    ONEPCD_1 = 9124,
    /// <summary>
    /// 9136 to 9138 run consecutively, and 9125 to 9135 have no name.
    /// </summary>
    lngTCControlBoxA5200_35_BD = 9136,
    lngTCControlBoxA5200_35_LP = 9137,
    lngTCControlBoxA5200_39_BD = 9138,

    // Names 001 and 009 use that no 002 source defines. Values are chosen, not from a device.
    COMET_ALIVE_COUNTER = 28672,
    /// <summary>
    /// The run starts at 28672 (0x7000) and each name adds one, up to eUNIPULSE at 28795, so a new
    /// name here would take 28796 to keep every value unique.
    /// </summary>
    COMET_ALIVE_COUNTER_50 = 28673,
    COMET_ALIVE_COUNTER_QSPI_FLASH = 28674,
    CONTROLBOX = 28675,
    CONTROLBOX_NEW = 28676,
    CONTROLBOX_OLD = 28677,
    DMUICV3 = 28678,
    DMUICV4 = 28679,
    STOUCHUI_QSPI_FLASH = 28680,
    SWIPE = 28681,
    SWIPE_QSPI_FLASH = 28682,
    SW_CONTROLBOX = 28683,
    SW_CONTROLBOX_NEW = 28684,
    SW_CONTROLBOX_NEW_EX = 28685,
    SW_CONTROLBOX_OLD = 28686,
    TC0V8 = 28687,
    TC1 = 28688,
    ACB2000 = 28689,
    ACP = 28690,
    ANY_OR_NOT_AVAILABLE = 28691,
    AllCommandBox = 28692,
    Bootloader = 28693,
    Broadband = 28694,
    CANTOOL = 28695,
    CBF = 28696,
    CBX100 = 28697,
    CB_AM_CBLT_3G_2 = 28698,
    CB_AM_CB_CRANE = 28699,
    CB_SNC = 28700,
    COMMUNICATION_ERROR_NO_READ_ACCESS = 28701,
    COMMUNICATION_ERROR_READ_DATA = 28702,
    COMMUNICATION_ERROR_SET_PORT_PARAMETER = 28703,
    COMMUNICATION_ERROR_WRITE_DATA = 28704,
    Central = 28705,
    ControlBox_J2534 = 28706,
    ControlBox_MISADEX = 28707,
    Controlbox_Wireless = 28708,
    Cyl_DigIO = 28709,
    DCI_CONF_TOOL = 28710,
    DEVICE_MAGIC_BOX_GSI = 28711,
    DIG = 28712,
    DMD_INLINE = 28713,
    DMS = 28714,
    DONGLE_V1 = 28715,
    DONT_CARE = 28716,
    DRW_BREAKOUT_BOX = 28717,
    DRW_KVASER = 28718,
    DRW_MODULE = 28719,
    DRW_MOTOR = 28720,
    DSM4 = 28721,
    DSM5 = 28722,
    DSM6 = 28723,
    Debugger = 28724,
    GBCT_DB = 28725,
    HFU3L = 28726,
    HFU3L_H1 = 28727,
    HS_TOUCH = 28728,
    IDPROBE = 28729,
    IPClient = 28730,
    IUM = 28731,
    IXDALIN_HS_B01 = 28732,
    IXDALIN_HS_B02 = 28733,
    IXDALIN_HS_TOUCH = 28734,
    KNOWN_DEVICE_OR_ERROR_OR_DONGLE = 28735,
    LOGICLINK_USB = 28736,
    LOGIC_A = 28737,
    LOGICdriveConverter = 28738,
    LOGICdriveStartAPP1 = 28739,
    LOGICtrace = 28740,
    LOGICtrace_MDF = 28741,
    MESSAGE_CREATOR = 28742,
    MIRABEX_GESENID_CB = 28743,
    MIRABEX_SAT_CBV2 = 28744,
    MIRABEX_SAT_CBV2_MULTI = 28745,
    Metrotech440ph = 28746,
    NO_Controlbox_FOUND = 28747,
    OFFLINE = 28748,
    ONLINE = 28749,
    ONLINE_BOOTLOADER = 28750,
    ONLINE_XCP = 28751,
    OPT_ADAPTER_ISOLATOR = 28752,
    R430_0 = 28753,
    R430_1 = 28754,
    R430_2 = 28755,
    R470_0 = 28756,
    R470_1 = 28757,
    R470_2 = 28758,
    RDW2_STD_DOLPHIN = 28759,
    RDW2_STD_DOLPHINV1 = 28760,
    RDW2_STD_LAB_V1 = 28761,
    RDW2_STD_LAB_V2 = 28762,
    RDW2_STD_WILDCATV1 = 28763,
    RDW2_STD_WILDCAT_KG = 28764,
    RDW2_STD_WILDCAT_V2 = 28765,
    SB_200 = 28766,
    SDDU = 28767,
    STS = 28768,
    S_CON_TOOL = 28769,
    ScienceMode = 28770,
    SolarPackCan = 28771,
    TOUCH_OCB_30 = 28772,
    TTC200 = 28773,
    ToolboxVariant1ch = 28774,
    ToolboxVariant2ch = 28775,
    ToolboxVariant4ch = 28776,
    ToolboxVariant8ch = 28777,
    UNDEFINED = 28778,
    UNINIT = 28779,
    UNSPECIFIC = 28780,
    WCB = 28781,
    X2 = 28782,
    devB40_All = 28783,
    devUndef = 28784,
    eHAWKataxx = 28785,
    eHAWKataxxBL = 28786,
    eHSTouchL = 28787,
    eHSTouchM = 28788,
    eHSTouchS = 28789,
    eLOGIClink2 = 28790,
    eMCL = 28791,
    eMCLminiCDH = 28792,
    eMRF = 28793,
    eUDU = 28794,
    eUNIPULSE = 28795,
}

[EditorBrowsable(EditorBrowsableState.Always)]
[System.Flags]
public enum EDeviceTypes
{
    /// <summary>
    /// EDeviceTypes has no zero member, so default(EDeviceTypes) prints as "0".
    /// </summary>
    CONTROLBOX = 1,
    BOOTLOADER = 2,
    /// <summary>
    /// ALL is exactly 3, so ToString of CONTROLBOX | BOOTLOADER yields "ALL", and HasFlag(ALL) is
    /// true only when both bits are set.
    /// </summary>
    ALL = BOOTLOADER | CONTROLBOX, // 0x00000003
}
