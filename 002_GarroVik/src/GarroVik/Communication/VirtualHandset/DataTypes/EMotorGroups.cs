/*
 * Flags enum with one bit per motor group, so groups combine with |. For example, groups 1 and 3
 * give 0x0005, and MotorGroup10 is bit 9 (0x0200).
 */
using System;

namespace GarroVik.Communication.VirtualHandset.DataTypes
{
    [Flags]
    public enum EMotorGroups
    {
        MotorGroup1 = 0x0001,
        MotorGroup2 = 0x0002,
        MotorGroup3 = 0x0004,
        MotorGroup4 = 0x0008,
        MotorGroup5 = 0x0010,
        MotorGroup6 = 0x0020,
        MotorGroup7 = 0x0040,
        MotorGroup8 = 0x0080,
        MotorGroup9 = 0x0100,
        MotorGroup10 = 0x0200
    }
}
