/*
 * Master state codes that are sparse, with gaps at 3, at 7 to 9 and at 0x0B to 0x0D. Casting such
 * a value to this type still succeeds, but it names no member.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes;

/// <summary>
///     System state LIBERTY over serial bus.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public enum ESystemStateLiberty
{
    MASTER_STATE_INIT = 0x00,

    MASTER_STATE_PARAMETRIZATION = 0x01,

    MASTER_STATE_NORMOP = 0x02,

    MASTER_STATE_POWER_FAIL = 0x04,

    MASTER_STATE_RESET = 0x05,

    MASTER_STATE_SAFESTATE = 0x06,

    MASTER_STATE_EMERGENCY_LOWERING = 0x0A,

    MASTER_STATE_PARAMETRIZATION_IN = 0x0E,

    MASTER_STATE_RESET_REQUIRED = 0x0F,
}
