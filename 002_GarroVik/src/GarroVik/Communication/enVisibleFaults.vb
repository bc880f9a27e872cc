Imports System.Runtime.InteropServices
Imports System.ComponentModel

Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enVisibleFaults
   ''' <summary>
   ''' Values are implicit from 0, and each block of 12 covers channels 1 to 12. So
   ''' INTERNAL_ERROR_CHANn = n-1, DEFECT_CHANn = n+11, OVERCURRENT_CHANn = n+23 and ACT_NC_CHANn =
   ''' n+35; for example, the defect on channel 5 is 16. Inserting a member shifts every later value
   ''' up to FLT_VIS_RST_SWITCH.
   ''' </summary>
   FLT_VIS_INTERNAL_ERROR_CHAN1 = 0
   FLT_VIS_INTERNAL_ERROR_CHAN2
   FLT_VIS_INTERNAL_ERROR_CHAN3
   FLT_VIS_INTERNAL_ERROR_CHAN4
   FLT_VIS_INTERNAL_ERROR_CHAN5
   FLT_VIS_INTERNAL_ERROR_CHAN6
   FLT_VIS_INTERNAL_ERROR_CHAN7
   FLT_VIS_INTERNAL_ERROR_CHAN8
   FLT_VIS_INTERNAL_ERROR_CHAN9
   FLT_VIS_INTERNAL_ERROR_CHAN10
   FLT_VIS_INTERNAL_ERROR_CHAN11
   FLT_VIS_INTERNAL_ERROR_CHAN12
   FLT_VIS_DEFECT_CHAN1
   FLT_VIS_DEFECT_CHAN2
   FLT_VIS_DEFECT_CHAN3
   FLT_VIS_DEFECT_CHAN4
   FLT_VIS_DEFECT_CHAN5
   FLT_VIS_DEFECT_CHAN6
   FLT_VIS_DEFECT_CHAN7
   FLT_VIS_DEFECT_CHAN8
   FLT_VIS_DEFECT_CHAN9
   FLT_VIS_DEFECT_CHAN10
   FLT_VIS_DEFECT_CHAN11
   FLT_VIS_DEFECT_CHAN12
   FLT_VIS_OVERCURRENT_CHAN1
   FLT_VIS_OVERCURRENT_CHAN2
   FLT_VIS_OVERCURRENT_CHAN3
   FLT_VIS_OVERCURRENT_CHAN4
   FLT_VIS_OVERCURRENT_CHAN5
   FLT_VIS_OVERCURRENT_CHAN6
   FLT_VIS_OVERCURRENT_CHAN7
   FLT_VIS_OVERCURRENT_CHAN8
   FLT_VIS_OVERCURRENT_CHAN9
   FLT_VIS_OVERCURRENT_CHAN10
   FLT_VIS_OVERCURRENT_CHAN11
   FLT_VIS_OVERCURRENT_CHAN12
   FLT_VIS_ACT_NC_CHAN1
   FLT_VIS_ACT_NC_CHAN2
   FLT_VIS_ACT_NC_CHAN3
   FLT_VIS_ACT_NC_CHAN4
   FLT_VIS_ACT_NC_CHAN5
   FLT_VIS_ACT_NC_CHAN6
   FLT_VIS_ACT_NC_CHAN7
   FLT_VIS_ACT_NC_CHAN8
   FLT_VIS_ACT_NC_CHAN9
   FLT_VIS_ACT_NC_CHAN10
   FLT_VIS_ACT_NC_CHAN11
   FLT_VIS_ACT_NC_CHAN12
   ''' <summary>
   ''' Overcurrent groups 1 to 7 take 48 to 54 and sync groups 1 to 5 take 55 to 59. The members
   ''' that follow continue implicitly from 60 up to FLT_VIS_RST_SWITCH = 73, and 74 to 80 have no
   ''' member.
   ''' </summary>
   FLT_VIS_OVERCURRENT_GRP1
   FLT_VIS_OVERCURRENT_GRP2
   FLT_VIS_OVERCURRENT_GRP3
   FLT_VIS_OVERCURRENT_GRP4
   FLT_VIS_OVERCURRENT_GRP5
   FLT_VIS_OVERCURRENT_GRP6
   FLT_VIS_OVERCURRENT_GRP7
   FLT_VIS_SYNC_GRP1
   FLT_VIS_SYNC_GRP2
   FLT_VIS_SYNC_GRP3
   FLT_VIS_SYNC_GRP4
   FLT_VIS_SYNC_GRP5
   ''' <summary>
   ''' The column didn't stop or does not move cdp = C6 P
   ''' </summary>
   FLT_VIS_COLLISION_PROTECTION
   ''' <summary>
   ''' Moving an active motor without stop C G
   ''' </summary>
   FLT_VIS_ACT_CHG
   ''' <summary>
   ''' FLT_VIS_CURRENT_OVER = Overcurrent C63
   ''' </summary>
   FLT_VIS_OVERCURRENT
   ''' <summary>
   ''' FLT_VIS_CONFIGURATION = Device not configured C64
   ''' </summary>
   FLT_VIS_DEVICE_OR_CABLE_NC
   ''' <summary>
   ''' FLT_VIS_AUTHENTICATION_FAILED = Device not configured C64
   ''' </summary>
   FLT_VIS_AUTHENTICATION_FAILED
   ''' <summary>
   ''' FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT = Overcurrent C68
   ''' </summary>
   FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT
   ''' <summary>
   ''' FLT_VIS_VOLTAGE_TOO_LOW = Undervoltage PLY
   ''' </summary>
   FLT_VIS_VOLTAGE_TOO_LOW
   ''' <summary>
   ''' FLT_VIS_VOLTAGE_TOO_HIGH = Overvoltage C67
   ''' </summary>
   FLT_VIS_VOLTAGE_TOO_HIGH
   ''' <summary>
   ''' FLT_VIS_BATTERY_LOW = Battery low BatL
   ''' </summary>
   FLT_VIS_BATTERY_LOW
   ''' <summary>
   '''  FLT_VIS_BATTERY_NOT_CONNECTED = Battery absent/ wrong supply voltage C60
   ''' </summary>
   FLT_VIS_BATTERY_NOT_CONNECTED
   ''' <summary>
   ''' System reorganizing after actuator connection changes
   ''' (C G, L P, r P, d P, CbC)
   ''' </summary>
   FLT_VIS_ACTUATOR_CONFIG_CHANGED
   ''' <summary>
   ''' Collision protection no longer ensured after connection changes 
   ''' </summary>
   FLT_VIS_COLLISION_PROTECTION_CONFIG
   ''' <summary>
   ''' FLT_VIS_RST_SWITCH_OR_POS = RESET switch closed cdP or r P
   ''' </summary>
   FLT_VIS_RST_SWITCH_OR_POS
   ''' <summary>
   ''' RST switch not taken in Reset Add
   ''' </summary>
   FLT_VIS_RST_SWITCH
   ''' <summary>
   ''' FLT_VIS_ERROR = Internal error iNt
   ''' </summary>
   FLT_VIS_INTERNAL_ERROR = 81
   FLT_VIS_DEFECT_CB2 = 90
   FLT_VIS_DEFECT_CB3 = 91
   FLT_VIS_DEFECT_CB4 = 92
   ''' <summary>
   ''' This member follows implicitly as 93.
   ''' </summary>
   FLT_VIS_CAS_ERROR
   ''' <summary>
   ''' FLT_VIS_HOT is 100 here but 1000 in enVisibleFaultsLOGICDrive, because the two enums number
   ''' visible faults differently.
   ''' </summary>
   FLT_VIS_HOT = 100


   '/**********************************/
   '/*** single CBC visible errors  ***/
   '/**********************************/
   FLT_VIS_NOT_DISPLAYED1 = 128
   FLT_VIS_NOT_DISPLAYED2 = 129
End Enum
End Namespace
