' Declares integer enums for reset causes and for system states under three separate numbering
' schemes. Converting an integer to one of these types depends on these exact values, so
' renumbering a member changes what any stored or exchanged number maps to.
Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Garrovik.Communication

   <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
   Public Enum enResetCause As Integer
      ''' <summary>
      ''' UNKNOWN is 0, which is also the default value of any unset field of this type.
      ''' </summary>
      UNKNOWN = 0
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

   <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
   Public Enum enSystemState
      MSCST_SYSSTARTUP = 0
      ''' <summary>
      ''' Members after MSCST_SYSSTARTUP take consecutive implicit values, so MSCST_PARAM is 1 and
      ''' MSCST_PARAMTST is 12. Inserting a member in the middle shifts every later value.
      ''' </summary>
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

   ''' <summary>
   ''' LiBERTY-specific enums
   ''' </summary>
   <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
   Public Enum enSystemStateLiberty
      MASTER_STATE_INIT = 0
      MASTER_STATE_PARAMETRIZATION = 1
      MASTER_STATE_NORMOP = 2
      ''' <summary>
      ''' The values skip 3, 7 to 9 and 11 to 13. Casting one of those integers gives an unnamed
      ''' value, and its ToString returns the bare number.
      ''' </summary>
      MASTER_STATE_POWER_FAIL = 4
      MASTER_STATE_RESET = 5
      MASTER_STATE_SAFESTATE = 6
      MASTER_STATE_EMERGENCY_LOWERING = 10
      MASTER_STATE_PARAMETRIZATION_IN = 14
      MASTER_STATE_RESET_REQUIRED = 15
   End Enum

   ''' <summary>
   ''' LOGICdrive-specific enums
   ''' </summary>
   <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
   Public Enum enSystemStateLogicDrive

      CMD_SYSTEMSTATE_SLAVE = 0

      ''' <summary>
      ''' Only valid for LOGICdrive
      ''' </summary>
      CMD_SYSTEMSTATE_NORMOP = 1

      ''' <summary>
      ''' Current application should be cancelled immediately!
      ''' <para>This state will appear after power loss or software reset
      ''' of LOGICdrive</para>
      ''' <para>Only valid for LOGICdrive</para>
      ''' </summary>
      CMD_SYSTEMSTATE_UNREFERENCED = 2

   End Enum

End Namespace
