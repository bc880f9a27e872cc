' Names the numeric fault codes used for diagnostic fault entries, with two negative members as
' markers rather than codes. The values are explicit and sparse, and the parenthesised numbers in
' comments are codes with no member, so Enum.IsDefined returns False for them. No member is 0, so
' an unset variable of this type holds an unnamed value. enVisibleFaultsLOGICDrive takes several
' of its values directly from members here, so renumbering one of those also changes the matching
' visible fault.
Namespace Garrovik.Communication
<System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)> _
Public Enum enFaultEntryFaultNumberDiagLOGICDrive

   ''' <summary>Denotes no faultentry- DEPRECATED!!!! JUST HERE FOR LEGACY IN SMART.</summary>
   NONE = -2

   ''' <summary>-1 means the fault is not defined in this application.</summary>
   NOT_DEFINED = -1

#Region "Internal Errors"

   'Cyclical:
   FLT_OVERSPEED = 1
   FLT_ANY_SLAVE_HOT = 2
   FLT_CURRENT_OFFSET_ERROR = 3
   FLT_SLAVE_LOST = 4
   FLT_MASTER_LOST = 5
   FLT_ANY_SLAVE_ERROR = 6
   ''' <summary>
   ''' Codes 8 to 11 follow with no member, and numbering resumes at 12.
   ''' </summary>
   FLT_BUSOFF_ERROR = 7
   '(8)
   '(9)
   '(10)
   '(11)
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

   'Collision Detected special cyclical fault
   FLT_COLLISION_DETECTED = 25

   FLT_POWER_SUPPLY_MISMATCH = 26
   FLT_POWER_SUPPLY_HSBUS_ERROR = 27
   FLT_SYSTEM_ERROR1 = 28
   FLT_FACTORY_PARA_ERROR = 29
   FLT_APPLICATION_PARA_ERROR = 30
   '(31)
   'Position Alignment special cyclical fault
   FLT_POSITION_ALIGNMENT_ERROR = 32

   FLT_BUS_ID_COLLISION = 33
   'Wedding Sequence Error (Firmwarebased)
   FLT_WEDDING_SEQUENCE_ERROR = 34
   FLT_POWER_SUPPLY_CHANGE_ERROR = 35

   '(36)
   FLT_POWER_SUPPLY_DUMB_BENCH_ERROR = 37
   FLT_POWER_SUPPLY_MULTI_BENCH_ERROR = 38
   FLT_POWER_SUPPLY_MULTI_ERROR = 39
   ''' <summary>
   ''' enVisibleFaultsLOGICDrive.FLT_VIS_POSITION_INVALID reuses this value, 40, with the display
   ''' text "C 40" there.
   ''' </summary>
   FLT_POSITION_INVALID_ERROR = 40
   FLT_MISSING_ALIGNMENT_ERROR = 41

   '(42)
   '(43)
   FLT_STORE_VERIFY_ERROR = 44
   FLT_CYCLIC_VERIFY_ERROR = 45
   FLT_RUNAWAY_ERROR = 46
   FLT_WATCHDOG_ERROR = 47
   FLT_DOWNLOAD_IN_PROGRESS_ERROR = 48
   FLT_TAKE_POSITION_LOST = 49

   'Application related errors
   FLT_SIMULATED_RAMP_ERROR = 50
   ''' <summary>
   ''' Codes 52 to 65 have no member, and numbering resumes at 66 with FLT_HOTPLUG_ERROR.
   ''' </summary>
   FLT_SIMULATED_QUICK_ERROR = 51


   '(52)
   '(53)
   '(54)
   '(55)
   '(56)
   '(57)
   '(58)
   '(59)
   '(60)
   '(61)
   '(62)
   '(63)
   '(64)
   '(65)

   FLT_HOTPLUG_ERROR = 66

   '(67)
   '(68)
   '(69)
   FLT_STRAIN_GAUGE_ERROR = 70
   FLT_CD_SETUP_ERROR = 71

   FLT_KB_REFERENCE_MOVEMENT_ERROR = 72
   FLT_KB_REFERENCE_MINDISTANCE_ERROR = 73

   '(74)
   FLT_GEAR_OVERLOAD_ERROR = 75

   '(76)
   '(77)
   '(78)
   '(79)
   FLT_WEDDING_MOTORCOUNT_ERROR = 80
   '(81)
   '(82)
   '(83)
   '(84)
   '(85)
   '(86)
   '(87)
   '(88)
   '(89)
   FLT_WEDDING_INCOMPATIBLE_ERROR = 90
   '(91)
   '(92)
   '(93)
   '(94)
   '(95)
   '(96)
   '(97)
   '(98)
   '(99)
   '(100)
   '(101)
   '(102)
   '(103)
   '(104)
   '(105)
   '(106)
   '(107)
   '(108)
   '(109)
   FLT_MOTION_TIMEOUT = 110
   '(111)
   '(112)
   '(113)
   '(114)
   '(115)
   '(116)
   '(117)
   '(118)
   '(119)
   '(120)
   '(121)
   '(122)
   '(123)
   '(124)
   '(125)
   '(126)
   '(127)
   '(128)
   '(129)
   '(130)
   '(131)
   '(132)
   '(133)
   '(134)
   '(135)
   '(136)
   '(137)
   '(138)
   '(139)
   '(140)
   '(141)
   '(142)
   '(143)
   '(144)
   FLT_MOTOR_OVERCURRENT = 145
   '(146)
   '(147)
   '(148)
   '(149)
   '(150)
   '(151)
   '(152)
   '(153)
   '(154)
   '(155)
   '(156)
   '(157)
   '(158)
   '(159)
   '(160)
   '(161)
   '(162)
   '(163)
   FLT_POWER_SUPPLY_COPY_ERROR = 164
   '(165)
   '(166)
   FLT_POWER_SUPPLY_SELV_ERROR = 167
   ''' <summary>
   ''' This is both the last member and the highest value, 168. Codes 146 to 163, 165 and 166 are
   ''' unassigned before it.
   ''' </summary>
   FLT_POWER_SUPPLY_OVERCURRENT = 168

#End Region

End Enum
End Namespace
