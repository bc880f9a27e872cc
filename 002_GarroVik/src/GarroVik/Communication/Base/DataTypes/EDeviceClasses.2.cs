using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
[Flags]
public enum EDeviceClasses
{
    None = 0,
    LogicXDevices = 1,
    CBXxDevices = 2,
    TestDevices = 4,
    DORTERIOHandsetDevices = 8,
    XCPDevices = 16, // 0x00000010
    XCPOnCANDevices = 32, // 0x00000020
    PowerSupply = 64, // 0x00000040
    XCPOnLINDevices = 128, // 0x00000080
    LOGIClink = 256, // 0x00000100
    PDPHandsetDevices = 512, // 0x00000200
    PDPAccessoryDevices = 1024, // 0x00000400
    ALL_COMMON_SERIALPORT_DEVICES = DORTERIOHandsetDevices | XCPDevices, // 0x00000018
    ALL_COMMON_SERIALPORT_DEVICES_INCL_TESTDEVICES = TestDevices | DORTERIOHandsetDevices | XCPDevices, // 0x0000001C
    ALL_CAN_DEVICES = DORTERIOHandsetDevices | XCPOnCANDevices | PowerSupply, // 0x00000068
    /// <summary>
    /// ALL_CAN_HSBUS_DEVICES and ALL_DORTERIO_DEVICES both equal 0x48. ToString and Enum.GetName may
    /// report either name for that value.
    /// </summary>
    ALL_CAN_HSBUS_DEVICES = DORTERIOHandsetDevices | PowerSupply, // 0x00000048
    ALL_LIN_DEVICES = XCPOnLINDevices | PDPHandsetDevices | PDPAccessoryDevices, // 0x00000680
    ALL_DORTERIO_DEVICES = DORTERIOHandsetDevices | PowerSupply, // 0x00000048

    // Names 001 and 009 use that no 002 source defines. Values are chosen, not from a device.
    // Bit 30 marks them (with their own bits 16 and up), so no existing flag test matches them and the
    // names of the existing values do not change; X | marker keeps the flags of X for the tests.
    CONTROLBOX = ALL_CAN_DEVICES | 0x40010000,
    DEVICE_CLASS_HS_TOUCHTOOL = DORTERIOHandsetDevices | 0x40020000,
    SW_CONTROLBOX = ALL_LIN_DEVICES | 0x40030000,
    AMP_DRIVE_CONTROL = 0x40040000,
    APP_INTEG = 0x40050000,
    AUGER_DRIVE_CONTROL = 0x40060000,
    BMS = 0x40070000,
    BOOTLOADER_FIRSTSTAGE = 0x40080000,
    BOOTLOADER_SECONDSTAGE = 0x40090000,
    BSP_BOARD = 0x400A0000,
    Bootloader = 0x400B0000,
    CBRegelung = 0x400C0000,
    CB_AA_UART_XCP = 0x400D0000,
    CB_CAN_KWP = 0x400E0000,
    CB_LIN_KWP = 0x400F0000,
    CB_LIN_KWP_Unknown = 0x40100000,
    CB_LIN_XCP = 0x40110000,
    CB_LIN_XCP_B1WA10 = 0x40120000,
    CB_LIN_XCP_DS4LV = 0x40130000,
    CB_LIN_XCP_DS4LVSafeMode = 0x40140000,
    CB_LIN_XCP_NIDPS = 0x40150000,
    CB_LIN_XCP_Unknown = 0x40160000,
    CB_ONLY = 0x40170000,
    CE_ONLY = 0x40180000,
    CLASSIC = 0x40190000,
    CL_ONLY = 0x401A0000,
    COM_SERVER = 0x401B0000,
    CONFADJ_PACKAGE = 0x401C0000,
    CanBUS_ALL = ALL_CAN_DEVICES | 0x401D0000,
    CanBUS_High = 0x401E0000,
    CanXCP = XCPOnCANDevices | 0x401F0000,
    Controlbox_and_Dongle = XCPDevices | XCPOnCANDevices | XCPOnLINDevices | 0x40200000,
    Controlbox_and_Dongle_and_Debugger = Controlbox_and_Dongle | 0x40210000,
    DONGLE = 0x40220000,
    DONGLEDATA_DESIGN_INFO = 0x40230000,
    EBOOT_CODESYS = 0x40240000,
    EBOOT_FIRSTSTAGE = 0x40250000,
    FWInterlock = 0x40260000,
    GUI_BOARD = 0x40270000,
    GW_MODULE = 0x40280000,
    IDPROBE_USBCAN = 0x40290000,
    ISO_TP = 0x402A0000,
    IXDALIN_MHA_TSL1B7_1_Unknown = 0x402B0000,
    IXDALIN_MHA_TSL1B7_2_Unknown = 0x402C0000,
    IXDALIN_MHA_TSL1b7_3_Unknown = 0x402D0000,
    LD = 0x402E0000,
    LIN2CAN = 0x402F0000,
    LINDI = 0x40300000,
    LINIBo = 0x40310000,
    LINLOGIC_ALL = ALL_LIN_DEVICES | 0x40320000,
    LINLOGIC_ControlBox = XCPOnLINDevices | 0x40330000,
    LINRaspberryPi = 0x40340000,
    LINSENSOR = 0x40350000,
    LINSatellite = 0x40360000,
    LINTransceiver = 0x40370000,
    LINXCP = XCPOnLINDevices | 0x40380000,
    LIN_HP = 0x40390000,
    LIN_MP = 0x403A0000,
    LIN_SP = 0x403B0000,
    LIN_SP_MP_HP = 0x403C0000,
    LOGICDONGLE = 0x403D0000,
    LOGICDRIVE = 0x403E0000,
    LOGICtrace_trace_box = 0x403F0000,
    LOGIWheel = 0x40400000,
    LOGItrace = 0x40410000,
    MASTER_DONGLE_SM = 0x40420000,
    PARAMETERIZATIONINFO = 0x40430000,
    SERVICE_DEVICES_GTW = 0x40440000,
    SLAVE_DONGLE_SM = 0x40450000,
    STANDARD = 0x40460000,
    SUNChemicals = 0x40470000,
    Sensotec = 0x40480000,
    SerialSingle = ALL_COMMON_SERIALPORT_DEVICES | 0x40490000,
    SerialTestdevice = TestDevices | 0x404A0000,
    TCP_ON_IP = 0x404B0000,
    UARTStatic = 0x404C0000,
    UARTXCP = XCPDevices | 0x404D0000,
    USB_TTL2 = 0x404E0000,
    UnknownXCPOnLIN = XCPOnLINDevices | 0x404F0000,
    UnknownXCPOnLinUartCan = 0x40500000,
    VARIABLE_FREQUENCY_DRIVE_CONTROL = 0x40510000,
    XCP = XCPDevices | 0x40520000,
    XCP_ON_CAN = XCPOnCANDevices | 0x40530000,
    XMC_ADBOOT = 0x40540000,
    XNetXCP = 0x40550000,
    eETH = 0x40560000,
    eETHCAN = 0x40570000,
    eNETFLIX = 0x40580000,
    eUSBMasterCAN = 0x40590000,
    eUSBMasterCANAdaptive = 0x405A0000,
    eWiFi = 0x405B0000,
    // Box classes 001 compares a box's version-info class with; values chosen in the 0x40xx0000 range.
    WCB = 0x405C0000,
    DIII = 0x405D0000,
}

[EditorBrowsable(EditorBrowsableState.Always)]
[Flags]
public enum EDeviceClassifications
{
    NONE = 0,
    CONTROLBOX = 1,
    HANDSET = 2,
    ACCESSORY = 4,
    ALL = CONTROLBOX | HANDSET | ACCESSORY, // 0x00000007

    // Names 001 and 009 use that no 002 source defines. Values are chosen, not from a device.
    // Bit 30 marks them (with their own bits 16 and up), so no existing flag test matches them and the
    // names of the existing values do not change; X | marker keeps the flags of X for the tests.
    CHIPLOAD = ALL | 0x40010000,
    CB_CAN = CONTROLBOX | 0x40020000,
    COMM_OVER_ALL_MCDS_BACKEND_BACKUP = ALL | 0x40030000,
    DI = 0x40040000,
    LIN_HP = 0x40050000,
    LIN_MP = 0x40060000,
    LIN_SP = 0x40070000,
    LIN_SP_MP_HP = 0x40080000,
    LOGIC = 0x40090000,
    SENSOR = 0x400A0000,
    Screens = ALL | 0x400B0000,
}
