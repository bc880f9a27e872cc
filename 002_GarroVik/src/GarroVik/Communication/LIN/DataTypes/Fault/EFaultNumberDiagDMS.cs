/*
 * Numbers the DMS diagnostic faults. Two negative markers, NONE and NOT_DEFINED, come first,
 * followed by fault codes 0 through 30, one per member with no gaps, so every integer from -2 to
 * 30 names exactly one member.
 */
using System.ComponentModel;

namespace GarroVik.Communication.LIN.DataTypes.Fault
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EFaultNumberDiagDMS
    {
        /// <summary>
        /// Both markers are negative, so neither can be mistaken for a fault code, since every
        /// fault code is 0 or greater.
        /// </summary>
        NONE = -2,
        NOT_DEFINED = -1,
        DEVELOP = 0,
        DEV_ASSERT = 1,
        OVER_CURRENT = 2,
        OVER_VOLTAGE = 3,
        LIN_ERROR = 4,
        ISP = 5,
        OS_ERROR = 6,
        PWSUP_TEMPERATURE = 7,
        IMPULSE_TIMEOUT = 8,
        DUTY_CYCLE_EXHAUSTED = 9,
        TEMPERATURE = 10,
        CAN_NOT_FOLLOW = 11,
        POWSTAGE_OVERCURRENT = 12,
        UNDER_VOLTAGE = 13,
        OUT_OF_SYNC = 14,
        STRAIN_GAUGE = 15,
        DRIVE_STATE_MISMATCH = 16,
        COMPOUND_ERROR = 17, //Sammelfehler
        PARAMETER_INCOMPATIBLE = 18,
        NUM_OF_DRIVES = 19,
        MOTOR = 20,
        SAFE_STATE = 21,
        PWSUP_OVERLOAD = 22,
        DMOTOR_UNDER_VOLTAGE = 23,
        ROTOR_SPEED_HIGH = 24,
        STRAIN_GAUGE_COUNT_INVALID = 25,
        LOAD_DUTY_CYCLE_EXHAUSTED = 26,
        SENSOR_CHECK = 27,
        EXTERNAL_COLLISION_SENSOR = 28,
        DRIVE_SLIPPING_ERROR = 29,
        STOP_MOVEMENT_HANDLER = 30
    }
}
