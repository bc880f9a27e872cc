/*
 * Flag set in which ALL, with value 3, equals CONTROLBOX | BOOTLOADER.
 */
using System;
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
[Flags]
public enum EDeviceTypes {
    CONTROLBOX = 1,
    BOOTLOADER = 2,
    ALL = 3,
}
