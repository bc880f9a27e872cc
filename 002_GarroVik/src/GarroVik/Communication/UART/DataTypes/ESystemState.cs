/*
 * System state codes 0x00 to 0x0C, with implicit members counting up between the explicit anchors,
 * for example MSCST_SAFESTATE is 6 and MSCST_EMERGENCY_POWER is 0x0A.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum ESystemState
{
    MSCST_SYSSTARTUP = 0x00,
    MSCST_PARAM,
    MSCST_NORMOP,
    MSCST_DISABLING_TASKS,
    MSCST_HALTING_SYSTEM,
    MSCST_RSTCAL = 0x05,
    MSCST_SAFESTATE,
    MSCST_GOTOSAFESTATE,
    MSCST_GOTOSLEEPMODE,
    MSCST_SLEEPMODE,
    MSCST_EMERGENCY_POWER,
    MSCST_GOTOPARAMTST = 0x0B,
    MSCST_PARAMTST = 0x0C,
}
