using System;

namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
///     Lower layer access
///     0 - no access
///     1 - read access
///     2 - write access
///     3 - read and write access
/// </summary>
[Flags]
public enum EAccessControls
{
    /// <summary>
    /// This is a flags enum. READ_WRITE equals READ | WRITE, so test for access with HasFlag or a
    /// bit mask rather than with equality.
    /// </summary>
    NO_ACCESS = 0x00,
    READ = 0x1,
    WRITE = 0x2,
    READ_WRITE = 0x3,
}
