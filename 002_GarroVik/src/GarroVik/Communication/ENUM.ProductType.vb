' Defines the numeric states and causes that a connected device reports: reset causes, system
' states for several device families, and ways to find COM ports. Most members carry explicit
' values, and values read from a device must match them exactly. Reordering or inserting members
' in the implicitly numbered enums changes the values of every later member.
Imports System.ComponentModel

Namespace GarroVik.Communication

  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  Public Enum enResetCause
    UNKNOWN = 0 'Reset cause unknown after startup
    NORMAL_SHUTDOWN = 1
    POWER_FAIL_ERROR = 2
    WATCHDOG = 3
    TASK_LIFE_CONTROL = 4
    VDET = 5
    OSCILLATION_STOP_DETECTION = 6
    POWERSUPPLY_OVERTEMP = 7
    RESETCONFIG = 8
    ASSERT = 9
  End Enum

  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  Public Enum enSystemState
    ''' <summary>
    ''' These members have no explicit values, so they run from 0 (MSCST_SYSSTARTUP) to 12
    ''' (MSCST_PARAMTST). Inserting a member shifts the value of every member after it.
    ''' </summary>
    MSCST_SYSSTARTUP
    MSCST_PARAM
    MSCST_NORMOP
    MSCST_DISABLING_TASKS
    MSCST_HALTING_SYSTEM
    MSCST_RSTCAL
    MSCST_SAFESTATE
    MSCST_GOTOSAFESTATE
    MSCST_GOTOSLEEPMODE
    MSCST_SLEEPMODE
    MSCST_EMERGENCY_POWER
    MSCST_GOTOPARAMTST
    MSCST_PARAMTST
  End Enum

    ' From lib_dynmot_status_enum_str.h
    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Enum enSystemStateDynamicMotionSystem
        EXECUTIONSTATE_IDLE                   '00 -> ''
        EXECUTIONSTATE_INIT                   '01 -> ''
        EXECUTIONSTATE_OPEN                   '02 -> ''
        EXECUTIONSTATE_CONFIGURING            '03 -> ''
        EXECUTIONSTATE_REFERENCING            '04 -> ''
        EXECUTIONSTATE_NORMOP                 '05 -> ''
        EXECUTIONSTATE_SLEEPMODE              '06 -> ''
        EXECUTIONSTATE_SAFEMODE               '07 -> ''
        EXECUTIONSTATE_PRODUCTION_TEST        '08 -> ''
        EXECUTIONSTATE_SHUTDOWN               '09 -> ''
        EXECUTIONSTATE_EMERGENCY_SHUTDOWN     '10 -> ''
        ''' <summary>
        ''' With implicit numbering, FINAL gets 11, one past EMERGENCY_SHUTDOWN, which the comments
        ''' mark as 10.
        ''' </summary>
        EXECUTIONSTATE_FINAL
    End Enum

  <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
  Public Enum enSystemStateLOGICdrive
    CMD_SYSTEMSTATE_SLAVE = 0
    CMD_SYSTEMSTATE_NORMOP = 1
    CMD_SYSTEMSTATE_UNREFERENCED = 2
  End Enum

    <EditorBrowsable(ComponentModel.EditorBrowsableState.Always)>
    Public Enum enSystemStateLiberty
    ''' <summary>
    ''' The hex values have gaps: 3, 7 to 9 and &amp;HB to &amp;HD are unused. &amp;HA is 10,
    ''' &amp;HE is 14 and &amp;HF is 15 in decimal.
    ''' </summary>
    MASTER_STATE_INIT = &H0
    MASTER_STATE_PARAMETRIZATION = &H1
    MASTER_STATE_NORMOP = &H2
    MASTER_STATE_POWER_FAIL = &H4
    MASTER_STATE_RESET = &H5
    MASTER_STATE_SAFESTATE = &H6
    MASTER_STATE_EMERGENCY_LOWERING = &HA
    MASTER_STATE_PARAMETRIZATION_IN = &HE 'added as part of R07760
    MASTER_STATE_RESET_REQUIRED = &HF

  End Enum

#Region "enPortDetectionMethod "
  ''' <summary>
  ''' methods to detect available COM Ports
  ''' </summary>
  ''' <remarks></remarks>
  Public Enum enPortDetectionMethod
    ''' <summary>
    ''' Numbering starts at 1, so an unset variable of this type holds 0, which matches no named
    ''' method.
    ''' </summary>
    WMI_PnPEntity = 1
    WMI_SerialPort = 2
    SerialPort_PortNames = 3
  End Enum
#End Region

End Namespace
