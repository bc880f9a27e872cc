/*
 * Defines three status enums. Reset causes are numbered 0 to 9 and system states 0 to 12, both
 * without gaps; a second set of master states skips numbers.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EResetCause
    {
        /// <summary>
        /// UNKNOWN is 0, which is also the default value of any uninitialised EResetCause field.
        /// </summary>
        UNKNOWN = 0,
        NORMAL_SHUTDOWN = 1,
        POWER_FAIL_ERROR = 2,
        WATCHDOG = 3,
        TASK_LIFE_CONTROL = 4,
        VDET = 5,
        OSCILLATION_STOP_DETECTION = 6,
        POWERSUPPLY_OVERTEMP = 7,
        RESETCONFIG = 8,
        ASSERT = 9
    }

    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ESystemState
    {
        MSCST_SYSSTARTUP = 0,
        MSCST_PARAM = 1,
        MSCST_NORMOP = 2,
        MSCST_DISABLING_TASKS = 3,
        MSCST_HALTING_SYSTEM = 4,
        MSCST_RSTCAL = 5,
        MSCST_SAFESTATE = 6,
        MSCST_GOTOSAFESTATE = 7,
        MSCST_GOTOSLEEPMODE = 8,
        MSCST_SLEEPMODE = 9,
        MSCST_EMERGENCY_POWER = 10,
        MSCST_GOTOPARAMTST = 11,
        MSCST_PARAMTST = 12
    }

    /// <summary>
    /// Values 3, 7, 8, 9, 11, 12 and 13 have no member here, so a raw state holding one of them
    /// casts to an unnamed value.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ESystemStateLiberty
    {
        MASTER_STATE_INIT = 0,
        MASTER_STATE_PARAMETRIZATION = 1,
        MASTER_STATE_NORMOP = 2,
        MASTER_STATE_POWER_FAIL = 4,
        MASTER_STATE_RESET = 5,
        MASTER_STATE_SAFESTATE = 6,
        MASTER_STATE_EMERGENCY_LOWERING = 10,
        MASTER_STATE_PARAMETRIZATION_IN = 14,
        MASTER_STATE_RESET_REQUIRED = 15
    }
}
