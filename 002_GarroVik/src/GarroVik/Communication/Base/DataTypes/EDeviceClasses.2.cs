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
}
