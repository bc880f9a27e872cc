Option Strict On
Option Explicit On

Namespace GarroVik.Communication
''' <summary>
''' No As clause, so the type is Integer. Every value is explicit, so moving declarations changes no
''' code; numbers not listed, such as 8 to 11 or 31, have no member.
''' </summary>
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enFaultNumberDiagLOGICDrive
  NONE = -2
  NOT_DEFINED = -1 '0xFFFF
'Global errors
  FLT_OVERSPEED = 1
  FLT_ANY_SLAVE_HOT = 2
  FLT_CURRENT_OFFSET_ERROR = 3
  FLT_SLAVE_LOST = 4
  FLT_MASTER_LOST = 5
  FLT_ANY_SLAVE_ERROR = 6
  FLT_BUSOFF_ERROR = 7
  ' Application errors
  FLT_ENABLE_TIMEOUT_ERROR = 12 
  FLT_LOW_MOTOR_SUPPLY_VOLTAGE_ERROR = 13
  FLT_I2T_ERROR = 14
  FLT_RUNTIME_ERROR1 = 15
  FLT_RUNTIME_ERROR2 = 16
  FLT_LOW_VOLTAGE_ERROR = 17
  FLT_DATA_IMAGE_LOST = 18
  FLT_RUNTIME_ERROR3 = 19
  FLT_POWER_SUPPLY_COM_ERROR = 20
  FLT_POWER_SUPPLY_OVERLOAD = 21
  FLT_POSITION_DIFFERENCE_ERROR = 22
  FLT_DRIVING_RANGE_OVERRUN = 23
  FLT_BLOCK_LEFT_ERROR = 24
  FLT_COLLISION_DETECTED = 25
  FLT_POWER_SUPPLY_MISMATCH = 26
  FLT_POWER_SUPPLY_HSBUS_ERROR = 27
  FLT_SYSTEM_ERROR1 = 28
  ' Factory errors
  FLT_FACTORY_PARA_ERROR = 29
  FLT_APPLICATION_PARA_ERROR = 30
  ' Error codes for (de-) taketheposition telegram (set target mode)
  FLT_POSITION_ALIGNMENT_ERROR = 32
  ' Error codes for wedding task and wedding telegram
  FLT_BUS_ID_COLLISION = 33
  FLT_WEDDING_SEQUENCE_ERROR = 34
  FLT_POWER_SUPPLY_CHANGE_ERROR = 35
  ' Error code for impedance interruption
  FLT_POWER_SUPPLY_DUMB_BENCH_ERROR = 37
  FLT_POWER_SUPPLY_MULTI_BENCH_ERROR = 38
  FLT_POWER_SUPPLY_MULTI_ERROR = 39
  FLT_POSITION_INVALID_ERROR = 40
  FLT_MISSING_ALIGNMENT_ERROR = 41
  ' Error code for wedding task and wedding verification algorithm
  FLT_STORE_VERIFY_ERROR = 44
  FLT_CYCLIC_VERIFY_ERROR = 45
  FLT_RUNAWAY_ERROR = 46
  ''' <summary>
  ''' Declared out of numeric order: its value is 167, not the 47 its neighbours suggest, so
  ''' declaration order is not code order.
  ''' </summary>
  FLT_POWER_SUPPLY_SELV_ERROR = 167 'EV 07-031 Change powersupply selv error code from 166 to 167
  ''' <summary>
  ''' Continues the sequence after FLT_RUNAWAY_ERROR (46).
  ''' </summary>
  FLT_WATCHDOG_ERROR = 47
  ' Error code in case a new power supply is connected by hotplug
  FLT_DOWNLOAD_IN_PROGRESS_ERROR = 48
  FLT_TAKE_POSITION_LOST = 49 'for take position
  FLT_SIMULATED_RAMP_ERROR = 50
  FLT_SIMULATED_QUICK_ERROR = 51
  ' Hot plug fault code
  FLT_HOTPLUG_ERROR = 66
  'strain Gauge Security Error
  FLT_STRAIN_GAUGE_ERROR = 70
  'Error code if the communication directions configuration file is broken
  FLT_CD_SETUP_ERROR = 71
  FLT_KB_REFERENCE_MOVEMENT_ERROR = 72
  FLT_KB_REFERENCE_MINDISTANCE_ERROR = 73
  'Geardetection error
  FLT_GEAR_OVERLOAD_ERROR = 75
  ' Error code for wedding task and wedding verification algorithm
  FLT_WEDDING_MOTORCOUNT_ERROR = 80
  FLT_WEDDING_INCOMPATIBLE_ERROR = 90
  'Motion Timeout Error
  FLT_MOTION_TIMEOUT = 110
 'MOTOR OVERCURRENT ERROR
  FLT_MOTOR_OVERCURRENT = 145
  FLT_POWER_SUPPLY_COPY_ERROR = 164
  FLT_POWER_SUPPLY_OVERCURRENT = 168
End Enum
End Namespace
