/*
 * Flags with one bit per kind, from 0x0001 to 0x0040, so kinds can be combined: for example,
 * PARAMETER_GLOBAL | PARAMETER_RUNTIME is 0x0011. No member is 0, so the empty set has no name.
 */
using System;

namespace GarroVik.Communication.Base.CB.DataTypes
{
    /// <summary>
    /// Different parameter types for parameter writing in 5.9
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    [Flags]
    public enum EParameterTypes
    {
        PARAMETER_GLOBAL               = 0x0001,
        PARAMETER_FACTORY_OR_PRODUCTION= 0x0002,
        PARAMETER_ADAPTIVE             = 0x0004,
        PARAMETER_SYSTEM               = 0x0008,
        PARAMETER_RUNTIME              = 0x0010,
        PARAMETER_HARDCODED            = 0x0020,
        PARAMETER_RUNTIME_ACL          = 0x0040
    }
}
