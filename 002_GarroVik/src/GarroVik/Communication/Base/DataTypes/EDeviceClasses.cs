/*
 * Flag bits for device classes, one power of two per member from 1 to 1024, plus combined masks
 * built by OR-ing those bits.
 */
using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
[Flags]
public enum EDeviceClasses {
    None = 0,
    LogicXDevices = 1,
    CBXxDevices = 2,
    TestDevices = 4,
    DORTERIOHandsetDevices = 8,
    XCPDevices = 16,
    XCPOnCANDevices = 32,
    PowerSupply = 64,
    XCPOnLINDevices = 128,
    LOGIClink = 256,
    PDPHandsetDevices = 512,
    PDPAccessoryDevices = 1024,
    ALL_COMMON_SERIALPORT_DEVICES = (DORTERIOHandsetDevices | XCPDevices),
    ALL_COMMON_SERIALPORT_DEVICES_INCL_TESTDEVICES = (DORTERIOHandsetDevices | XCPDevices | TestDevices),
    /// <summary>
    /// ALL_CAN_DEVICES is 8 | 32 | 64, which is 104, so a test such as (value &amp;
    /// ALL_CAN_DEVICES) != 0 matches any of those three classes.
    /// </summary>
    ALL_CAN_DEVICES = (DORTERIOHandsetDevices | XCPOnCANDevices | PowerSupply),
    /// <summary>
    /// ALL_CAN_HSBUS_DEVICES and ALL_DORTERIO_DEVICES are both 72, so they compare equal.
    /// </summary>
    ALL_CAN_HSBUS_DEVICES = (DORTERIOHandsetDevices | PowerSupply),
    ALL_LIN_DEVICES = (XCPOnLINDevices | PDPHandsetDevices | PDPAccessoryDevices),
    ALL_DORTERIO_DEVICES = (DORTERIOHandsetDevices | PowerSupply),
}
