/*
 * Reset cause codes 0x00 to 0x09; UNKNOWN is 0, so a default value reads as unknown.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EResetCause
{
    /// <summary>
    ///     No definition avaliable
    /// </summary>
    UNKNOWN = 0x00,

    NORMAL_SHUTDOWN = 0x01,

    POWER_FAIL_ERROR = 0x02,

    WATCHDOG = 0x03,

    TASK_LIFE_CONTROL = 0x04,

    VDET = 0x05,

    OSCILLATION_STOP_DETECTION = 0x06,

    POWERSUPPLY_OVERTEMP = 0x07,

    RESETCONFIG = 0x08,

    ASSERT = 0x09,
}
