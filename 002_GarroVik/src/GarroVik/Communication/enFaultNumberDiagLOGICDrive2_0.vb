' Gives fault codes their names: two negative sentinel values come first, then thirty faults
' numbered implicitly from 0 upward.
Option Strict On
Option Explicit On

Namespace GarroVik.Communication
  <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enFaultNumberDiagLOGICDrive2_0
    NONE = -2
    NOT_DEFINED = -1 '0xFFFF
    ''' <summary>
    ''' DEVELOP is 0 because it follows -1. Each later member is one above the one before it, so
    ''' DRIVE_SLIPPING_ERROR is 29, and inserting or reordering members shifts every value after it.
    ''' </summary>
    DEVELOP
    DEV_ASSERT
    OVER_CURRENT
    OVER_VOLTAGE
    LIN_ERROR
    ISP
    OS_ERROR
    PWSUP_TEMPERATURE
    IMPULSE_TIMEOUT
    DUTY_CYCLE_EXHAUSTED
    TEMPERATURE
    CAN_NOT_FOLLOW
    POWSTAGE_OVERCURRENT
    UNDER_VOLTAGE
    OUT_OF_SYNC
    STRAIN_GAUGE
    DRIVE_STATE_MISMATCH
    COMPOUND_ERROR
    PARAMETER_INCOMPATIBLE
    NUM_OF_DRIVES
    MOTOR
    SAFE_STATE
    PWSUP_OVERLOAD
    DMOTOR_UNDER_VOLTAGE
    ROTOR_SPEED_HIGH
    STRAIN_GAUGE_COUNT_INVALID
    LOAD_DUTY_CYCLE_EXHAUSTED
    SENSOR_CHECK
    EXTERNAL_COLLISION_SENSOR
    DRIVE_SLIPPING_ERROR
End Enum
End Namespace
