/*
 * Numbers the execution states of a dynamic motion system from EXECUTIONSTATE_IDLE = 0 to
 * EXECUTIONSTATE_FINAL = 11 without gaps. IDLE is also the enum's default, and any received number
 * above 11 casts to an unnamed value.
 */
#pragma warning disable 1591
namespace GarroVik.Communication.LIN.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum ESystemStateDynamicMotionSystem
    {
        EXECUTIONSTATE_IDLE = 0,
        EXECUTIONSTATE_INIT = 1,
        EXECUTIONSTATE_OPEN = 2,
        EXECUTIONSTATE_CONFIGURING = 3,
        EXECUTIONSTATE_REFERENCING = 4,
        EXECUTIONSTATE_NORMOP = 5,
        EXECUTIONSTATE_SLEEPMODE = 6,
        EXECUTIONSTATE_SAFEMODE = 7,
        EXECUTIONSTATE_PRODUCTION_TEST = 8,
        EXECUTIONSTATE_SHUTDOWN = 9,
        EXECUTIONSTATE_EMERGENCY_SHUTDOWN = 10,
        EXECUTIONSTATE_FINAL = 11
    };
}
#pragma warning restore 1591
