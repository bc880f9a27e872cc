/*
 * Flags enumeration of ten motor groups that can be combined.
 */
using System;

namespace GarroVik.Communication.VirtualHandset.DataTypes
{
  /// <summary>
  /// Each value is its own power of two, so MotorGroup1 | MotorGroup3 gives 5.
  /// </summary>
  [Flags]
  public enum EMotorGroups
  {
    MotorGroup1 = 1,
    MotorGroup2 = 2,
    MotorGroup3 = 4,
    MotorGroup4 = 8,
    MotorGroup5 = 16, // 0x00000010
    MotorGroup6 = 32, // 0x00000020
    MotorGroup7 = 64, // 0x00000040
    MotorGroup8 = 128, // 0x00000080
    MotorGroup9 = 256, // 0x00000100
    MotorGroup10 = 512, // 0x00000200
  }
}
