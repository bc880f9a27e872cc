' Decodes Logic Drive 2.0 fault entries through a chain of lookup tables. A fault number maps to a
' snapshot group, and the group maps to a detail-element number chosen by the minor software
' version. That number selects both a display pattern and a CSV column pattern. The create methods
' fill these shared dictionaries and the FaultElementUnit table, so they must run before
' getDiagElementPattern or getCSVDataElementPattern walk the chain. Most patterns are formula
' strings over raw bytes, while keys 12 to 14 hold parseSnapshot delegates that build the text or
' columns in code. getDisplayText supplies the short label for a fault number.
Option Explicit On
Option Infer Off

Namespace CBCommunicationDataElement
    ''' <summary>
    ''' class for implementation of Logic Drive 2.0 Fault Entries
    ''' </summary>
    ''' <remarks>
    ''' class must implement the function "createBaseElementSize()" to generate "dicFaultNumberGroupNumber" (function which assigns baseElements)
    ''' class must implement the function "createFaultEntryGroupAssignment()" to generate "dicFaultBaseElementLength" (function which assigns baseElementLengths)
    ''' class must implement the function "createDetailElementSnapshotAssignment()" to generate "dicFaultDetailElement" (function which assigns snapshots to the detailElements)
    ''' class must implement the function "createBaseElementPattern()" to generate "dicFaultBaseElementPattern", "dictFaultBaseElementSystemTime", "FaultElementPatternBase" and append "FaultElementUnit" (dictionarys which provide patterns for parsing baseElements)
    ''' class must implement the function "createSnapshotPattern()" to generate "dicFaultSnapshotPattern", "FaultElementPatternDetail" and append "FaultElementUnit" (dictionarys which provide patterns for parsing detailElements)
    ''' class must implement the function "getDiagElementPattern()" to fill the private snapshot read pattern (abstract method)
    ''' class must implement the function "getCSVDataElementPattern()" to fill the private CSV read pattern and the private CSV unit pattern (abstract method)
    ''' class must implement the function "getDisplayText()" to fill the public fault entry header with the correct fault label (abstract method)
    ''' </remarks>
    Public Class clsFaultEntryDataLOGICDrive2_0
        Inherits clsFaultEntryAbstract

#Region "enum naming convetion / devCon SubType"
        ''' <summary>
        ''' reasons for the reboot, used in parseSnapshot12
        ''' </summary>
        Private Enum ERebootReasonSwitchToSafemode
            ''' <summary>
            ''' Members are declared out of numeric order; only the values count. parseSnapshot12
            ''' and parseSnapshot12CSV cast byte 0 to this type and test it with IsDefined, and the
            ''' defined range is 0 to 15, so a reason byte of 16 or more is treated as unknown.
            ''' Member names are printed with ToString, so renaming one changes both the displayed
            ''' text and the value written to the REASON column.
            ''' </summary>
            WATCHDOG = 3
            TASKLIFECONTROL = 4
            ''' <summary>
            ''' INTERNAL_ERROR is one of the reasons that carries extra detail: its second byte is
            ''' read through ESubTypeRebootReasonInternalError.
            ''' </summary>
            INTERNAL_ERROR = 5
            CRITICALOUTOFSYNC = 6
            NODEMANAGER_CRITICAL_ERROR = 9
            SEQUENCECONTROL_CRITICAL_ERROR = 10
            ''' <summary>
            ''' Zero is a defined value, so a reason byte of 0 prints as UNSPECIFIED rather than as
            ''' UNKNOWN.
            ''' </summary>
            UNSPECIFIED = 0
            XCPPARAMETERDOWNLOAD = 1
            ASSERT = 7
            VDDEXT_FAIL = 8
            PERSISTENT_STORAGE_WRITE_VIOLATION = 11
            POWERSTAGE_ERROR = 2
            ''' <summary>
            ''' SWITCHTOSAFEMODE_SAFETY gets extra detail lines only in parseSnapshot12;
            ''' parseSnapshot12CSV emits just the REASON column for it.
            ''' </summary>
            SWITCHTOSAFEMODE_SAFETY = 12
            CAS_VERSION_INCOMPATIBLE = 13
            SWITCHTOSAFEMODE_UNEXPECTED_MOVEMENT = 14
            VCP_UNDER_VOLTAGE = 15
        End Enum

        ''' <summary>
        ''' enums used in the parseSnapshot13
        ''' </summary>
        Public Enum ESubTypeDevFault
            ''' <summary>
            ''' Looked up by parseSnapshot13 and parseSnapshot13CSV with IsDefined on the first
            ''' byte. Values 0 to 2 print their member name, and any other byte prints as its plain
            ''' number, so renaming a member changes the SUBTYPE text.
            ''' </summary>
            DEVELOP_ASSERT_RELEASE = 0
            DEVELOP_ASSERT_DEBUG = 1
            DEVELOP_HARD_FAULT = 2
        End Enum

        ''' <summary>
        ''' enums used in the parseSnapshot12 (reason INTERNAL_ERROR)
        ''' </summary>
        Public Enum ESubTypeRebootReasonInternalError
            ''' <summary>
            ''' Read from byte 1 when the reason is INTERNAL_ERROR, both in the display text and in
            ''' the REBOOT_REASON column. An undefined byte (5 or more) prints as its number instead
            ''' of a name.
            ''' </summary>
            UNSPECIFIED = 0
            NVM_MAP_FAILURE = 1
            SHUTDOWN_CALLED = 2
            ILLEGAL_WRITE_REQUEST = 3
            NETWORK_PANIC = 4
        End Enum

        ''' <summary>
        ''' enums used in the parseSnapshot12 (reason SWITCHTOSAFEMODE_SAFETY)
        ''' </summary>
        Public Enum ESubTypeRebootReasonSwitchToSafeModeSafety
            ''' <summary>
            ''' Read from byte 1 when the reason is SWITCHTOSAFEMODE_SAFETY, and only by
            ''' parseSnapshot12. TINYTASK_MISFIRE and SHORTTASK_MISFIRE change the label of byte 2
            ''' from err to taskDelta.
            ''' </summary>
            UNSPECIFIED = 0
            SAFETY_CRC = 1
            PWM_INVALID = 2
            TINYTASK_MISFIRE = 3
            SHORTTASK_MISFIRE = 4
            ADC1_REF_VOLTAGE = 5
            STACK_MON = 6
        End Enum
#End Region

#Region "Enum public: EFaultElements"
        ''' <summary>
        ''' all possible Logic Drive 2.0 Fault Elements
        ''' </summary>
        Public Enum EFaultElements
            ''' <summary>
            ''' fault number
            ''' </summary>
            FAULT_NUM = 1
            ''' <summary>
            ''' fault type
            ''' </summary>
            FAULT_TYPE = 2
            ''' <summary>
            ''' fault type number
            ''' </summary>
            FAULT_TYPE_NUM = 3
            ''' <summary>
            ''' snapshot number
            ''' </summary>
            SNAPSHOT_NUM = 4
            ''' <summary>
            ''' the device identifier
            ''' </summary>
            DEVICE_IDENTIFIER = 5

            ''' <summary>
            ''' Runtime system time.
            ''' </summary>
            SYSTEM_TIME = 100

            ''' <summary>
            ''' 0 - None
            ''' 1 - Up
            ''' 2 - Down
            ''' </summary>
            DIR = 101

            ''' <summary>
            ''' Relative position relative to home position [mm]
            ''' </summary>
            POS = 102

            ''' <summary>
            ''' Actual speed [mm/s]
            ''' </summary>
            SPD = 103

            ''' <summary>
            ''' DC link voltage [V]
            ''' </summary>
            DC_LINK_VOLT = 104

            ''' <summary>
            ''' DC link current [A]
            ''' </summary>
            DC_LINK_CUR = 105

            ''' <summary>
            ''' Actual position error [mm]
            ''' </summary>
            POS_ERR = 106

            ''' <summary>
            ''' Actual Voltage Value [V]
            ''' </summary>
            VOLT = 107

            ''' <summary>
            ''' source of the collision detection
            ''' </summary>
            COLLISION_DETECTION_SRC = 108

            ''' <summary>
            ''' Time after triggering start event [ms]
            ''' </summary>
            TIME_AFTER_START = 109

            'subsystem: Task List
            ''' <summary>
            ''' Relative task index
            ''' </summary>
            TASK_INDEX = 110

            ''' <summary>
            ''' Current task state
            ''' </summary>
            TASK_STATE = 111

            ''' <summary>
            ''' absolute ticks up to the last execution
            ''' </summary>
            TICKS_LAST_RUN = 112

            ''' <summary>
            ''' absolute ticks after next execution
            ''' </summary>
            TICKS_NEXT_RUN = 113

            ''' <summary>
            ''' Delayed ticks
            ''' </summary>
            TICKS_DELAYED = 114


            'subsystem: Watchdog
            ''' <summary>
            ''' Watchdog counter
            ''' </summary>
            WATCHDOG_COUNTER = 115

            'subsystem: OS Tick
            ''' <summary>
            ''' Tick counter of OS
            ''' </summary>
            OS_COUNTER = 116

            ''' <summary>
            '''  MCU Temp [°C]
            ''' </summary>
            MCU_TEMP = 117

            ''' <summary>
            '''  NTC Temp [°C]
            ''' </summary>
            NTC_TEMP = 118

            ''' <summary>
            '''  Duty cycle count
            ''' </summary>
            DUTYCYCLE_COUNTER = 119

            ''' <summary>
            '''  Mosfet status, bit-coded:
            '''  Res:xy   Chan 3: xy   Chan 2: xy   Chan 1: xy    (HS/LS)
            ''' </summary>
            MOSFET = 120

            ''' <summary>
            '''  Condition
            ''' </summary>
            CONDITION = 121

            ''' <summary>
            ''' Line
            ''' </summary>
            LINE = 122

            ''' <summary>
            ''' SupplyVolt [V]
            ''' </summary>
            SUPPLY_VOLT = 123

            ''' <summary>
            ''' Current [A]
            ''' </summary>
            CUR = 124

            ''' <summary>
            ''' false if block is Slave (0); else true
            ''' </summary>
            MASTER = 125

            ''' <summary>
            ''' Id of root process
            ''' </summary>
            PID = 126

            ''' <summary>
            ''' Bitfield: flags
            ''' </summary>
            ERR_STATE = 127

            ''' <summary>
            ''' Power Stage: Bit-coded status for Channel Open Error
            ''' - Bit 1: Channel 1 in Open Error
            ''' - Bit 2: Channel 2 in Open Error
            ''' - Bit 3: Channel 3 in Open Error
            ''' </summary>
            CHANNEL_OPEN = 128

            ''' <summary>
            ''' Power Stage: Bit-coded status for Channel Short-Circuit Error
            ''' - Bit 1: Channel 1 in Short-Circuit
            ''' - Bit 2: Channel 2 in Short-Circuit
            ''' - Bit 3: Channel 3 in Short-Circuit
            ''' </summary>
            CHANNEL_SC = 129

            ''' <summary>
            '''  Reason for the Reboot
            ''' </summary>
            REASON = 130

            ''' <summary>
            '''  Task Number, the PAT Watchdog did not feed in time
            ''' </summary>
            TASK_NUMBER = 131

            ''' <summary>
            ''' Task Delay when watchdog was not fed
            ''' </summary>
            TASK_DELAY = 132

            ''' <summary>
            ''' set to 1 if last reboot was due to the standard Watchdog
            ''' </summary>
            WDT1RESET = 133

            ''' <summary>
            '''  Clock WDT reboot
            ''' </summary>
            CLKWDT = 134

            ''' <summary>
            '''  Internal WDT reboot
            ''' </summary>
            INTWDT = 135

            ''' <summary>
            ''' DevCon subtype - type of fault
            ''' </summary>
            SUBTYPE = 136

            ''' <summary>
            ''' Initialized Local: B0 true if Error initialized locally
            ''' </summary>
            INITIALIZED_LOCAL = 137

            ''' <summary>
            ''' Detected Local: B1 true if Error detected locally
            ''' </summary>
            DETECTED_LOCAL = 138

            ''' <summary>
            ''' Detected System Wide: B2-B5 Nodes which detected the error
            ''' </summary>
            DETECTED_SYSTEM_WIDE = 139

            ''' <summary>
            ''' Sensor Flag: bitmask about triggered sanity/diagnosis checks
            ''' </summary>
            BROKENSENSORFLAGS = 140

            ''' <summary>
            ''' LockInAmpResult: raw result of angle sensor
            ''' </summary>
            LOCKINAMPRESULTRAW = 141

            ''' <summary>
            ''' HighPassFilteredResult: raw result of LockInAmpResult filtered by high pass
            ''' </summary>
            HIGHPASSFILTEREDRESULTRAW = 142

            ''' <summary>
            ''' only in snapshot 12 with reason INTERNAL_ERROR: get Reason For Reboot
            ''' </summary>
            REBOOT_REASON = 143

            ''' <summary>
            ''' Actual starting position [rev]
            ''' </summary>
            STARTING_POS = 144

            ''' <summary>
            ''' Actual reversing position [rev]
            ''' </summary>
            REVERSING_POS = 145

            ''' <summary>
            ''' actual starting angle converted in [rev] and [°]
            ''' </summary>
            STARTING_ANGLE = 146

            ''' <summary>
            ''' actual starting angle converted only in [rev]
            ''' </summary>
            STARTING_ANGLE_FULL = 147

            ''' <summary>
            ''' actual starting angle converted only in [°]
            ''' </summary>
            STARTING_ANGLE_FRACT = 148

            ''' <summary>
            ''' Actual opening angle [°]
            ''' </summary>
            OPENING_ANGLE = 149

            ''' <summary>
            ''' Actual motor angle [°]
            ''' </summary>
            MOTOR_ANGLE = 150

            ''' <summary>
            ''' HalSafety reason for stop
            ''' </summary>
            HALSAFETY_STOP_REASON = 151


        End Enum
#End Region

        ''' <summary>
        ''' FaultElement header with all elements of EFaultElements
        ''' </summary>
        Public Overrides ReadOnly Property FaultElementHeader As List(Of [Enum])
            Get
                ' Built anew on every read, so each caller gets its own list and may change it
                ' without affecting later reads of the header.
                Dim layerList As New List(Of [Enum])
                ' Enum.GetValues returns the members sorted by value, so the header runs FAULT_NUM
                ' to DEVICE_IDENTIFIER (1 to 5) and then SYSTEM_TIME to HALSAFETY_STOP_REASON (100
                ' to 151), whatever the declaration order. A new enum member becomes a header
                ' column automatically, even one that no pattern in this class fills, such as
                ' STARTING_ANGLE.
                Array.ForEach(EFaultElements.GetValues(GetType(EFaultElements)).OfType(Of EFaultElements).ToArray, Sub(o As EFaultElements)
                                                                                                                      layerList.Add(o)
                                                                                                                  End Sub)
                Return layerList
            End Get
        End Property

        ''' <summary>
        ''' Builds dicFaultNumberGroupNumber, the first step of every lookup. getDiagElementPattern
        ''' and getCSVDataElementPattern cast the incoming fault number to EFaultNumberDiagDMS and
        ''' look it up here, so a number absent from this table makes the entry undefined. Keys are
        ''' boxed enum values, and Enum equality compares type as well as value. Dictionary.Add
        ''' throws on a repeated key, so each fault number may appear once, while several fault
        ''' numbers may share one group.
        ''' </summary>
        Protected Overrides Sub createBaseElementSize()
            'Dictionary(Of FaultNumber, FaultGroup)

            dicFaultNumberGroupNumber = New Dictionary(Of [Enum], [Enum])
            'Default / Unknown Snapshot
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_NONE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_DEFAULT)

            'No Fault Entry
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.NO_DATA, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_DEFAULT)

            ' The group, not the fault number, decides the layout. Trace: FT_SYST_TIMEOUT goes to
            ' SNAPSHOT_CPUV, which every version table maps to detail element 13, which is the
            ' parseSnapshot13 delegate in createSnapshotPattern.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_SYST_TIMEOUT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_CPUV)
            ' FT_HARD_FAULT goes to SNAPSHOT_9, which maps to detail element 8 in every version,
            ' the Cond/Line character pattern.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HARD_FAULT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_9)
            ' FT_DRIVER shares SNAPSHOT_PERSISTENT_STORAGE_VIOLATION with the open-fault and
            ' wrong-status MOSFET guard faults. That group resolves to pattern 7 in version 0 and
            ' to pattern 16 in versions 1 to 3.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_DRIVER, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION)
            ' FT_HOTRESET_WDT joins the seven fault numbers sent to SNAPSHOT_VDDEXT. That group
            ' maps to detail element 4 in every version, the plain motion pattern without extra
            ' fields.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HOTRESET_WDT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)
            ' FT_LIN and FT_DEVCONFIG go to SNAPSHOT_HALLSAFETY_POSITION_MOTOR, which maps to
            ' detail element 10 (Master, PID, ErrState, dcLinkVolt) in every version.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_LIN, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_HALLSAFETY_POSITION_MOTOR)
            ' FT_PLAUSI shows why the version matters. SNAPSHOT_BLI maps to 2 in versions 0 and 1,
            ' where collision source is a single value, and to 17 in versions 2 and 3, where it is
            ' a bit field.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_PLAUSI, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_BLI)
            ' FT_OS_EC_SIZE goes to SNAPSHOT_6, which maps to detail element 3 in every version,
            ' the task-list and tick-counter pattern.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_OS_EC_SIZE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_6)
            ' FT_HOT_SLICE and FT_POSRESET_WDT go to SNAPSHOT_PWSTG. That group gives pattern 6 in
            ' versions 0 and 1 and pattern 20, with the alternative NTC formula, in versions 2 and
            ' 3.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HOT_SLICE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PWSTG)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_SILENCE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)
            ' FT_REVERSED and the unexpected-direction-change and unexpected-standstill faults go
            ' to SNAPSHOT_7. That group gives pattern 5 in versions 0 and 1 and pattern 19 in
            ' versions 2 and 3.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_REVERSED, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_POSRESET_WDT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PWSTG)
            ' The short-circuit guard fault has its own group, SNAPSHOT_18, which resolves to a
            ' different pattern in each version: 7, 16, 22 and 24 for minor versions 0 to 3.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_MOSFET_GUARD_ERROR_SHORTCIRCUIT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_18)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_MOSFET_GUARD_ERROR_OPEN_FAULT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_RESET_PIN_SUPERVISION_DETAILED, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_LIMIT_INCORRECT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HALLSAFETY_POSITION_OUT_OF_RANGE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)
            ' FT_BL_IMAGE_ABORT, FT_VDD_EXT_LOAD_TOO_HIGH and FT_PERSISTENT_STORAGE_VIOLATION go
            ' to SNAPSHOT_12. That group maps to detail element 0, whose pattern is the fixed ' -
            ' no further data - ' text.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_BL_IMAGE_ABORT, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_DEVCONFIG, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_HALLSAFETY_POSITION_MOTOR)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_VDD_EXT_LOAD_TOO_HIGH, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_PERSISTENT_STORAGE_VIOLATION, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12)
            ' FT_POWERSTAGE_ERROR goes to SNAPSHOT_13, which maps to detail element 11, the
            ' channel open and short-circuit bit fields.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_POWERSTAGE_ERROR, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_13)
            ' FT_SWITCH_TO_SAFEMODE goes to SNAPSHOT_14, which maps to detail element 12, so its
            ' bytes are decoded by the parseSnapshot12 delegates and their reboot-reason enums.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_SWITCH_TO_SAFEMODE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_14)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HALLSAFETY_UNEXPECTED_DIRECTION_CHANGE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_CHARGING_PUMP_UNDERVOLTAGE, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_MOSFET_GUARD_ERROR_WRONGSTATUS, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION)
            ' FT_NETWORK_ERROR goes to SNAPSHOT_15, which maps to detail element 14, so the
            ' parseSnapshot14 delegates split its first byte into local and system-wide flags.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_NETWORK_ERROR, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_15)
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HALLSAFETY_UNEXPECTED_STANDSTILL, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7)
            ' FT_BROKEN_SENSOR goes to SNAPSHOT_16, which maps to detail element 15, the
            ' sensor-flag and raw lock-in amplifier pattern.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_BROKEN_SENSOR, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_16)
            ' SNAPSHOT_17 has an entry only in the version 2 and 3 tables, where it maps to 18. In
            ' versions 0 and 1 the group lookup fails, so FT_EXT_CODER is reported as undefined
            ' there.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_EXT_CODER, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_17)
            ' The HARDSTOP_REASON entry that follows uses SNAPSHOT_19. Like SNAPSHOT_17, that
            ' group exists only in the version 2 and 3 tables, where it maps to 23, the HalSafety
            ' stop-reason pattern.
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HALLSAFETY_HARDSTOP, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT)

            'Halsafety Hardstop Reason
            dicFaultNumberGroupNumber.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HALLSAFETY_HARDSTOP_REASON, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_19)

        End Sub

        ''' <summary>
        ''' Registers a single base-element length, 12, under key 2. Key 2 is also the only key of
        ''' the base patterns in createBaseElementPattern, and the system-time field there starts at
        ''' byte 8 with length 4, ending at 12.
        ''' </summary>
        Protected Overrides Sub createFaultEntryGroupAssignment()
            'Dictionary(Of FaultGroup, FaultLength)
            dicFaultBaseElementLength = New Dictionary(Of Integer, Integer)

            'BaseElement Length for Logic Drive 2
            dicFaultBaseElementLength.Add(2, 12)

        End Sub

        ''' <summary>
        ''' Builds dicFaultDetailElement, keyed by oVersion.Minor, with one table for each of 0 to
        ''' 3. Each table maps a snapshot group to a detail-element number. getDiagElementPattern
        ''' uses that number directly as the key into dicFaultSnapshotPattern, and
        ''' getCSVDataElementPattern uses it as the key into FaultElementPatternDetail, with no
        ''' offset. A minor version outside 0 to 3 has no table, so every fault of that version is
        ''' reported undefined. The four tables are separate objects, so editing one does not change
        ''' another.
        ''' </summary>
        Protected Overrides Sub createDetailElementSnapshotAssignment()
            'dicFaultDetailElement: Dictionary(Of Version, Dictionary(Of FaultGroup, DetailElement))
            'DetailElement = -1: no further data

            'Dictionary with the snapshot to get the correct detail snapshot (depend on the ChargeBox-version)
            dicFaultDetailElement = New Dictionary(Of Integer, Dictionary(Of [Enum], Integer))
            'dicFaultGroupDetailElement12
            Dim dicFaultGroupDetailElement12 As New Dictionary(Of [Enum], Integer)
            'Default / Unknown Snapshot
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_DEFAULT, -1)
            ' SNAPSHOT_DEFAULT maps to -1, and no pattern is stored under -1, so FT_NONE and
            ' NO_DATA end at the 'Unknown fault entry format' text. SNAPSHOT_12 maps to 0, which
            ' instead reaches the ' - no further data - ' pattern and counts as defined.
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12, 0)
            ' No fault number in createBaseElementSize maps to SNAPSHOT_SIZE14 or SNAPSHOT_10, so
            ' these two entries are not reached through the fault-number lookup.
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_SIZE14, 1)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_BLI, 2)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_6, 3)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT, 4)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7, 5)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PWSTG, 6)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION, 7)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_9, 8)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_10, 9)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_HALLSAFETY_POSITION_MOTOR, 10)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_13, 11)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_14, 12)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_CPUV, 13)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_15, 14)
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_16, 15)
            ' In version 0, SNAPSHOT_18 shares detail element 7 with
            ' SNAPSHOT_PERSISTENT_STORAGE_VIOLATION. As a result, FT_DRIVER and all three MOSFET
            ' guard faults decode with the Res/Chan MOSFET pattern 7.
            dicFaultGroupDetailElement12.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_18, 7)
            ' Registered under minor version 0. The detail tables are chosen only by
            ' oVersion.Minor; the major version is consulted only for base elements in
            ' getCSVDataElementPattern.
            dicFaultDetailElement.Add(0, dicFaultGroupDetailElement12)

            ' Version 1 differs from version 0 in two entries only:
            ' SNAPSHOT_PERSISTENT_STORAGE_VIOLATION and SNAPSHOT_18 both go to 16, the MOSFET
            ' pattern with the EXINT label and a PosErr scale of 2^-8.
            Dim dicFaultGroupDetailElement13 As New Dictionary(Of [Enum], Integer)
            'Default / Unknown Snapshot
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_DEFAULT, -1)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12, 0)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_SIZE14, 1)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_BLI, 2)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_6, 3)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT, 4)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7, 5)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PWSTG, 6)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION, 16)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_9, 8)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_10, 9)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_HALLSAFETY_POSITION_MOTOR, 10)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_13, 11)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_14, 12)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_CPUV, 13)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_15, 14)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_16, 15)
            dicFaultGroupDetailElement13.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_18, 16)
            ' Registered under minor version 1. Adding a table under a key that already exists
            ' would make Dictionary.Add throw during setup.
            dicFaultDetailElement.Add(1, dicFaultGroupDetailElement13)

            ' Version 2 adds SNAPSHOT_17 (mapped to 18) and SNAPSHOT_19 (mapped to 23). It also
            ' moves BLI to 17, SNAPSHOT_7 to 19, PWSTG to 20, SNAPSHOT_10 to 21 and SNAPSHOT_18 to
            ' 22. These higher patterns carry the bit-coded collision source, the alternative NTC
            ' polynomial and the starting and reversing positions.
            Dim dicFaultGroupDetailElement14 As New Dictionary(Of [Enum], Integer)
            'Default / Unknown Snapshot
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_DEFAULT, -1)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12, 0)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_SIZE14, 1)
            ' Pattern 17 decodes collision source as bits (CURRENT, STRAINGAUGE, EXT_SENSOR)
            ' instead of the single value read by pattern 2.
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_BLI, 17)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_6, 3)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT, 4)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7, 19)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PWSTG, 20)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION, 16)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_9, 8)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_10, 21)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_HALLSAFETY_POSITION_MOTOR, 10)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_13, 11)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_14, 12)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_CPUV, 13)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_15, 14)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_16, 15)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_17, 18)
            ' Pattern 22 ends with the starting and reversing positions in revolutions. The
            ' version 3 table below sends this group to 24 instead.
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_18, 22)
            dicFaultGroupDetailElement14.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_19, 23)
            ' Registered under minor version 2.
            dicFaultDetailElement.Add(2, dicFaultGroupDetailElement14)

            'dicFaultGroupDetailElement
            Dim dicFaultGroupDetailElement12_4_5_11 As New Dictionary(Of [Enum], Integer)
            'Default / Unknown Snapshot
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_DEFAULT, -1)
            ' Minor version 3, held in dicFaultGroupDetailElement12_4_5_11, equals version 2
            ' except for SNAPSHOT_18. That group goes to 24, the pattern with starting, opening
            ' and motor angles in place of starting and reversing positions.
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_12, 0)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_SIZE14, 1)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_BLI, 17)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_6, 3)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_VDDEXT, 4)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_7, 19)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PWSTG, 20)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_PERSISTENT_STORAGE_VIOLATION, 16)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_9, 8)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_10, 21)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_HALLSAFETY_POSITION_MOTOR, 10)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_13, 11)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_14, 12)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_CPUV, 13)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_15, 14)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_16, 15)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_17, 18)
            ' This entry is the only one that differs from the version 2 table.
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_18, 24)
            dicFaultGroupDetailElement12_4_5_11.Add(GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS.SNAPSHOT_19, 23)
            ' Registered under minor version 3, the highest minor version this class recognises.
            dicFaultDetailElement.Add(3, dicFaultGroupDetailElement12_4_5_11)
        End Sub

        ''' <summary>
        ''' Fills four tables, all keyed by 2: the display pattern of the base element, a shorter
        ''' system-time pattern, the byte position of the system time, and the CSV tuple in
        ''' FaultElementPatternBase. getCSVDataElementPattern returns that tuple for BASE_ELEMENT
        ''' when oVersion.Major is 2. Any other major version gets an empty tuple and is marked
        ''' undefined.
        ''' </summary>
        Protected Overrides Sub createBaseElementPattern()
            'dicVersionAllElement --> dicFaultGroupDateTime from BaseElement
            dicFaultBaseElementPattern = New Dictionary(Of Integer, String)
            ' Holds the system-time formula without the 'System time =' label, for use where only
            ' the value is wanted.
            dictFaultBaseElementPatternSystemTime = New Dictionary(Of Integer, String)
            ' Holds the position of the system time within the base element as a tuple of offset
            ' and length.
            dictFaultBaseElementSystemTime = New Dictionary(Of Integer, Tuple(Of Integer, Integer))
            ' Uses the same tuple shape as FaultElementPatternDetail (column patterns plus an
            ' optional parse delegate), so getCSVDataElementPattern can return either kind through
            ' one return type.
            FaultElementPatternBase = New Dictionary(Of Integer, Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String))))
            'FaultEntryHeader = system time pattern (seconds)
            Dim strPatternBase As String = "System time" & "= {8+3}[[Int(??/86400) & "" days "" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]"
            ' ?? is the seconds counter read from {8+3}, which matches the (8, 4) position
            ' registered below. The formula splits it into days and zero-padded hours, minutes and
            ' seconds. Example: 90061 gives Int(90061/86400) = 1 day and Mod 86400 = 3661, which
            ' is 1 hour. Then 3661 mod 3600 = 61 gives 1 minute and 61 mod 60 = 1 gives 1 second,
            ' shown as '1 days 01:01:01'.
            dicFaultBaseElementPattern.Add(2, strPatternBase)

            ' Uses the same arithmetic with 'd' in place of ' days ' and no label, so 90061
            ' seconds becomes '1d01:01:01'. This string fills the SYSTEM_TIME CSV column.
            Dim strPatternBaseSystemTime As String = "{8+3}[[Int(??/86400) & ""d"" & Text(Int(Mod(??;86400)/3600);""00"") & "":"" & Text(Int(Mod(Mod(??;86400);3600)/60);""00"") & "":"" & Text(Mod(Mod(Mod(??;86400);3600);60);""00"")]]"
            dictFaultBaseElementPatternSystemTime.Add(2, strPatternBaseSystemTime)

            ' Offset 8 and length 4. The field ends at 12, which is the base-element length
            ' registered for key 2 in createFaultEntryGroupAssignment.
            dictFaultBaseElementSystemTime.Add(2, New Tuple(Of Integer, Integer)(8, 4))

            ' SYSTEM_TIME is the only base-element CSV column. Its unit is registered as an empty
            ' string below, because the formatted text already carries days and clock time.
            Dim dicBaseElementColums As New Dictionary(Of [Enum], String) From {
                {EFaultElements.SYSTEM_TIME, strPatternBaseSystemTime}
            }
            ' No parse delegate: the base element is read through its pattern dictionary alone.
            Dim parseSystemTimeCSV As Func(Of Byte(), Dictionary(Of [Enum], String)) = Nothing
            FaultElementPatternBase.Add(2, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicBaseElementColums, parseSystemTimeCSV))

            ' Writes into FaultElementUnit, which createSnapshotPattern replaces with a new
            ' dictionary. The SYSTEM_TIME unit is therefore kept only if this method runs after
            ' createSnapshotPattern, and this call needs FaultElementUnit to exist already.
            If Not FaultElementUnit.ContainsKey(EFaultElements.SYSTEM_TIME) Then FaultElementUnit.Add(EFaultElements.SYSTEM_TIME, "")

        End Sub

        ''' <summary>
        ''' Fills dicFaultSnapshotPattern (display text) and FaultElementPatternDetail (CSV columns
        ''' plus an optional parse delegate) under the same keys 0 to 24. These keys are the
        ''' detail-element numbers chosen in createDetailElementSnapshotAssignment. A display entry
        ''' is either a formula string or, for keys 12 to 14, a Func(Of Byte(), String) that
        ''' getDiagElementPattern passes back as a delegate. Each snapshot's columns also get a unit
        ''' in FaultElementUnit, added only when absent, so shared columns such as DIR are
        ''' registered once.
        ''' </summary>
        Protected Overrides Sub createSnapshotPattern()
            'dicVersionAllElement --> dicFaultGroupDetailElement
            dicFaultSnapshotPattern = New Dictionary(Of Integer, Object)
            ' Each value pairs the column formulas with a parse delegate. Only keys 12 to 14 carry
            ' a delegate; the others carry Nothing.
            FaultElementPatternDetail = New Dictionary(Of Integer, Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String))))

            ' Replaces FaultElementUnit outright, discarding every unit registered before this
            ' call, including the SYSTEM_TIME unit if createBaseElementPattern ran first.
            FaultElementUnit = New Dictionary(Of [Enum], String)

            ' Reassigned before every Add below. Each tuple captures the value current at
            ' construction, so the reset to Nothing for formula-only snapshots keeps them from
            ' inheriting a delegate. Snapshot 15, for example, follows parseSnapshot14CSV.
            Dim parseSnapshotAsCsv As Func(Of Byte(), Dictionary(Of [Enum], String))
            Dim strPattern As String = ""
            Dim dicFaultElementPattern As Dictionary(Of [Enum], String)

            'DetaiElement = -1 - Pattern
            strPattern = " - no further data - "
            ' Key 0 holds plain text with no placeholders. It is reached through detail element 0
            ' (group SNAPSHOT_12), not through -1, which has no key at all.
            dicFaultSnapshotPattern.Add(0, strPattern)
            ' Key 0 gets an empty column dictionary. It contributes no CSV columns, yet
            ' getCSVDataElementPattern still reports it as defined because the key exists.
            dicFaultElementPattern = New Dictionary(Of [Enum], String)
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(0, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))


            'DetaiElement = 0 - Pattern
            strPattern = "Snapshot = 1" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Volt = {16+1}[[ROUND(??*2^(-10);2)]]"

            ' In each line, {a+b} selects raw bytes. {4+3} is followed by {8+1} and then {10+1},
            ' so the second number counts the bytes after offset a. ?? stands for the raw value,
            ' and the part in [[ ]] converts it. MOD(??+2^31;2^32)-2^31 reads 32 bits as signed:
            ' raw 131072 gives 131072·2^-16 = 2 mm, and raw 4294901760 gives -65536, which is -1
            ' mm. Dir prints Up for 1, Down for 2 and None for any other value.
            dicFaultSnapshotPattern.Add(1, strPattern)
            ' The CSV copy of the same fields keeps each formula but drops the label and the
            ' bracketed unit, which come from FaultElementUnit instead. Both copies must change
            ' together when a conversion changes. Example for SPD: raw 65472 gives
            ' MOD(65472+32768;65536)-32768 = -64, and -64·2^-6 = -1 mm/s. For DC_LINK_VOLT, raw
            ' 24576 gives 24576·2^-10 = 24.00 V.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.VOLT, "{16+1}[[ROUND(??*2^(-10);2)]]"}
            }
            parseSnapshotAsCsv = Nothing
            ' Formula-only snapshot: the delegate slot is Nothing, so the CSV side works from the
            ' column dictionary alone.
            FaultElementPatternDetail.Add(1, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' Units are added only when the key is absent. Later snapshots that reuse DIR, POS or
            ' DC_LINK_VOLT therefore keep the unit registered first, and a different unit given
            ' later for the same column is ignored.
            If Not FaultElementUnit.ContainsKey(EFaultElements.DIR) Then FaultElementUnit.Add(EFaultElements.DIR, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.POS) Then FaultElementUnit.Add(EFaultElements.POS, "mm")
            If Not FaultElementUnit.ContainsKey(EFaultElements.SPD) Then FaultElementUnit.Add(EFaultElements.SPD, "mm/s")
            If Not FaultElementUnit.ContainsKey(EFaultElements.DC_LINK_VOLT) Then FaultElementUnit.Add(EFaultElements.DC_LINK_VOLT, "V")
            ' dcLinkCur uses 2^-9 per step after the signed conversion, so raw 1024 gives 2 A and
            ' raw 64512 gives -1024, which is -2 A.
            If Not FaultElementUnit.ContainsKey(EFaultElements.DC_LINK_CUR) Then FaultElementUnit.Add(EFaultElements.DC_LINK_CUR, "A")
            If Not FaultElementUnit.ContainsKey(EFaultElements.POS_ERR) Then FaultElementUnit.Add(EFaultElements.POS_ERR, "mm")
            If Not FaultElementUnit.ContainsKey(EFaultElements.VOLT) Then FaultElementUnit.Add(EFaultElements.VOLT, "V")

            'DetaiElement = 1 - Pattern
            strPattern = "Snapshot = 2" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Collision Det Src  = {16+0}[[IF(??=0;""STRAINGAUGE"";IF(??=1;" &
                """CURRENT"";""UNKNOWN: "" & ??))]]" & vbCr &
                "Time After Start  = {18+1}[[??]]"

            ' Collision source is a single value here: 0 is STRAINGAUGE, 1 is CURRENT, and
            ' anything else prints 'UNKNOWN: ' plus the number. Time after start is printed
            ' unconverted. This pattern is reached through SNAPSHOT_BLI (FT_PLAUSI) in versions 0
            ' and 1.
            dicFaultSnapshotPattern.Add(2, strPattern)
            ' The CSV copy keeps the UNKNOWN text, so the COLLISION_DETECTION_SRC column can hold
            ' either a name or 'UNKNOWN: n'.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.COLLISION_DETECTION_SRC, "{16+0}[[IF(??=0;""STRAINGAUGE"";IF(??=1;" &
                """CURRENT"";""UNKNOWN: "" & ??))]]"},
                {EFaultElements.TIME_AFTER_START, "{18+1}[[??]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(2, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' These units are shared with snapshot 17. Once registered here, the ContainsKey
            ' checks there add nothing.
            If Not FaultElementUnit.ContainsKey(EFaultElements.COLLISION_DETECTION_SRC) Then FaultElementUnit.Add(EFaultElements.COLLISION_DETECTION_SRC, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TIME_AFTER_START) Then FaultElementUnit.Add(EFaultElements.TIME_AFTER_START, "")

            '3
            strPattern = "Snapshot = 3" & vbCr &
                "Task Index  = {0+1}[[??]]" & vbCr &
                "Tast State  = {2+0}[[IF(AND(??>=0;??<=5);CHOOSE(??+1;" &
                """CREATED"";""READY"";""RUNNING"";""WAITING"";""SUSPEND"";""MAX"");""UNKNOWN"")]]" & vbCr &
                "Ticks Last Run  = {4+3}[[??]]" & vbCr &
                "Ticks Next Run  = {8+3}[[??]]" & vbCr &
                "Ticks Delayed  = {12+3}[[??]]" & vbCr &
                "Watch-Dog Counter  = {16+3}[[??]]" & vbCr &
                "OS Counter  = {20+3}[[??]]"
            ' Task state uses CHOOSE on ??+1 for raw 0 to 5, so raw 2 shows RUNNING and raw 6
            ' shows UNKNOWN. The tick and counter fields are four-byte values printed as read.
            ' This pattern is reached through SNAPSHOT_6 (FT_OS_EC_SIZE).
            dicFaultSnapshotPattern.Add(3, strPattern)
            ' Same formulas as the display text. All seven columns have no conversion units, hence
            ' the empty unit strings registered below.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.TASK_INDEX, "{0+1}[[??]]"},
                {EFaultElements.TASK_STATE, "{2+0}[[IF(AND(??>=0;??<=5);CHOOSE(??+1;" &
                """CREATED"";""READY"";""RUNNING"";""WAITING"";""SUSPEND"";""MAX"");""UNKNOWN"")]]"},
                {EFaultElements.TICKS_LAST_RUN, "{4+3}[[??]]"},
                {EFaultElements.TICKS_NEXT_RUN, "{8+3}[[??]]"},
                {EFaultElements.TICKS_DELAYED, "{12+3}[[??]]"},
                {EFaultElements.WATCHDOG_COUNTER, "{16+3}[[??]]"},
                {EFaultElements.OS_COUNTER, "{20+3}[[??]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(3, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' Counters and the task index are plain numbers, so their units stay empty.
            If Not FaultElementUnit.ContainsKey(EFaultElements.TASK_INDEX) Then FaultElementUnit.Add(EFaultElements.TASK_INDEX, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TASK_STATE) Then FaultElementUnit.Add(EFaultElements.TASK_STATE, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TICKS_LAST_RUN) Then FaultElementUnit.Add(EFaultElements.TICKS_LAST_RUN, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TICKS_NEXT_RUN) Then FaultElementUnit.Add(EFaultElements.TICKS_NEXT_RUN, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TICKS_DELAYED) Then FaultElementUnit.Add(EFaultElements.TICKS_DELAYED, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.WATCHDOG_COUNTER) Then FaultElementUnit.Add(EFaultElements.WATCHDOG_COUNTER, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.OS_COUNTER) Then FaultElementUnit.Add(EFaultElements.OS_COUNTER, "")

            '4
            strPattern = "Snapshot = 4" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]"
            ' Contains only the six motion fields shared with snapshot 1, without Volt. It is the
            ' pattern reached through SNAPSHOT_VDDEXT, the group of seven fault numbers in
            ' createBaseElementSize.
            dicFaultSnapshotPattern.Add(4, strPattern)
            ' No new columns appear here, so no units are registered; all six already have units
            ' from snapshot 1.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(4, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            '5
            strPattern = "Snapshot = 5" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "MCU Temp   = {16+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231;0) & "" [°C] (RAW: ??)""]]" & vbCr &
                "NTC Temp   = {18+1}[[ROUND((-4,2792*10^(-7)*??^3+0,00063902*??^2-0,41899*??+168);0)" &
                "+IF(AND(??>=492;??<=588);-1;0)+IF(AND(??>=292;??<=381);1;0)+IF(AND(??>=144;??<=218);-1;0)" &
                " & "" [°C] (RAW: ??)""]]"

            ' MCU and NTC temperatures are rounded to whole degrees and followed by the raw
            ' reading as '(RAW: ??)'. The NTC line evaluates a cubic in the raw value and then
            ' adds a correction: -1 for raw 492 to 588, +1 for 292 to 381, -1 for 144 to 218, and
            ' 0 elsewhere. Numbers use decimal commas and semicolon argument separators like every
            ' formula here. This pattern is reached through SNAPSHOT_7 in versions 0 and 1.
            dicFaultSnapshotPattern.Add(5, strPattern)
            ' The CSV copies drop ' [°C]' because the unit comes from FaultElementUnit, but they
            ' keep the raw suffix. These columns therefore hold text such as a temperature
            ' followed by ' (RAW: n)' rather than a bare number.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.MCU_TEMP, "{16+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231" &
                ";0) & "" (RAW: ??)""]]"},
                {EFaultElements.NTC_TEMP, "{18+1}[[ROUND((-4,2792*10^(-7)*??^3+0,00063902*??^2-0,41899" &
                "*??+168);0)+IF(AND(??>=492;??<=588);-1;0)+IF(AND(??>=292;??<=381);1;0)+IF(AND(??>=144" &
                ";??<=218);-1;0) & "" (RAW: ??)""]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(5, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' The same temperature units are registered again by snapshots 6, 9 and 19 to 21. Only
            ' the first registration takes effect.
            If Not FaultElementUnit.ContainsKey(EFaultElements.MCU_TEMP) Then FaultElementUnit.Add(EFaultElements.MCU_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NTC_TEMP) Then FaultElementUnit.Add(EFaultElements.NTC_TEMP, "°C")

            '6
            strPattern = "Snapshot = 6" & vbCr &
                "NTC Temp  = {0+1}[[ROUND((-4,2792*10^(-7)*??^3+0,00063902*??^2-0,41899*??+168);0)" &
                "+IF(AND(??>=492;??<=588);-1;0)+IF(AND(??>=292;??<=381);1;0)+IF(AND(??>=144;??<=218)" &
                ";-1;0) & "" [°C] (RAW: ??)""]]" & vbCr &
                "MCU Temp  = {2+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231;0) & "" [°C]" &
                " (RAW: ??)""]]" & vbCr &
                "DutyCycle Counter  = {4+1}[[??]] [s]" & vbCr &
                "Dir  = {6+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"
            ' Uses the snapshot 5 temperature formulas at offsets 0 and 2, in reverse order,
            ' followed by the duty-cycle counter and the direction byte at 6. This pattern is
            ' reached through SNAPSHOT_PWSTG (FT_HOT_SLICE, FT_POSRESET_WDT) in versions 0 and 1.
            dicFaultSnapshotPattern.Add(6, strPattern)
            ' Dictionary order follows the byte order of the snapshot, NTC first, unlike snapshot
            ' 5.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.NTC_TEMP, "{0+1}[[ROUND((-4,2792*10^(-7)*??^3+0,00063902*??^2-0,41899" &
                "*??+168);0)+IF(AND(??>=492;??<=588);-1;0)+IF(AND(??>=292;??<=381);1;0)+IF(AND(??>=144" &
                ";??<=218);-1;0) & "" (RAW: ??)""]]"},
                {EFaultElements.MCU_TEMP, "{2+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231" &
                ";0) & "" (RAW: ??)""]]"},
                {EFaultElements.DUTYCYCLE_COUNTER, "{4+1}[[??]]"},
                {EFaultElements.DIR, "{6+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(6, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.MCU_TEMP) Then FaultElementUnit.Add(EFaultElements.MCU_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NTC_TEMP) Then FaultElementUnit.Add(EFaultElements.NTC_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.DUTYCYCLE_COUNTER) Then FaultElementUnit.Add(EFaultElements.DUTYCYCLE_COUNTER, "")
            ' DIR is already registered by snapshot 1, so this check adds nothing. It keeps the
            ' block complete if earlier snapshots change.
            If Not FaultElementUnit.ContainsKey(EFaultElements.DIR) Then FaultElementUnit.Add(EFaultElements.DIR, "")

            '7
            strPattern = "Snapshot = 7" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Mosfet     = {16+0}[[""RAW: ??"" & Char(10) & ""                   " &
                "Res:"" & If(Mod(??;256)>=128;""1"";""0"") & ""/"" & If(Mod(??;128)>=64;""1"";""0"") & " &
                """   Chan 3: "" & If(Mod(??;64)>=32;""1"";""0"") & ""/"" & If(Mod(??;32)>=16;""1"";""0"") & " &
                """   Chan 2: "" & If(Mod(??;16)>=8;""1"";""0"") & ""/"" & If(Mod(??;8)>=4;""1"";""0"") & " &
                """   Chan 1: "" & If(Mod(??;4)>=2;""1"";""0"") & ""/"" & If(Mod(??;2)>=1;""1"";""0"") & " &
                """    (HS/LS) ""]]"

            ' The Mosfet line tests one bit per Mod pair, from bit 7 down to bit 0, and prints the
            ' bits as HS/LS pairs for Res and channels 3 to 1. Example: raw 5 gives Mod(5;8)=5 ≥ 4
            ' and Mod(5;2)=1 ≥ 1, so Chan 2 and Chan 1 read 0/1 and the others 0/0. Char(10) moves
            ' the bits onto a second line in the display text.
            dicFaultSnapshotPattern.Add(7, strPattern)
            ' The CSV copy has no Char(10), so the MOSFET cell holds one line of text: the raw
            ' value followed by the bit pairs.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.MOSFET, "{16+0}[[""RAW: ??"" & " &
                """ Res:"" & If(Mod(??;256)>=128;""1"";""0"") & ""/"" & If(Mod(??;128)>=64;""1"";""0"") & " &
                """   Chan 3: "" & If(Mod(??;64)>=32;""1"";""0"") & ""/"" & If(Mod(??;32)>=16;""1"";""0"") & " &
                """   Chan 2: "" & If(Mod(??;16)>=8;""1"";""0"") & ""/"" & If(Mod(??;8)>=4;""1"";""0"") & " &
                """   Chan 1: "" & If(Mod(??;4)>=2;""1"";""0"") & ""/"" & If(Mod(??;2)>=1;""1"";""0"") & " &
                """    (HS/LS) ""]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(7, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' MOSFET has no physical unit; the value is a text rendering of the bit pairs.
            If Not FaultElementUnit.ContainsKey(EFaultElements.MOSFET) Then FaultElementUnit.Add(EFaultElements.MOSFET, "")

            '8
            strPattern = "Snapshot = 8" & vbCr &
                "Cond  = {0+0R16}[[CHAR(??)]]" & vbCr &
                "Line  = {17+0R80}[[CHAR(??)]]"
            ' {0+0R16} and {17+0R80} read runs of single bytes starting at 0 and at 17, and each
            ' byte is turned into a character with CHAR, giving two text fields. This pattern is
            ' reached through SNAPSHOT_9 (FT_HARD_FAULT) in every version.
            dicFaultSnapshotPattern.Add(8, strPattern)
            ' The CSV columns CONDITION and LINE use the same character runs as the display text.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.CONDITION, "{0+0R16}[[CHAR(??)]]"},
                {EFaultElements.LINE, "{17+0R80}[[CHAR(??)]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(8, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.CONDITION) Then FaultElementUnit.Add(EFaultElements.CONDITION, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.LINE) Then FaultElementUnit.Add(EFaultElements.LINE, "")

            '9
            strPattern = "Snapshot = 9" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Supply Volt  = {16+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [V]" & vbCr &
                "Cur  = {18+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "MCU Temp = {20+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231;0)" &
                " & "" [°C] (RAW: ??)""]]" & vbCr &
                "NTC Temp = {22+1}[[ROUND((-4,2792*10^(-7)*??^3+0,00063902*??^2-0,41899*??+168);0)" &
                "+IF(AND(??>=492;??<=588);-1;0)+IF(AND(??>=292;??<=381);1;0)+IF(AND(??>=144;??<=218);-1;0)" &
                " & "" [°C] (RAW: ??)""]]"

            ' Adds supply voltage and current as signed 16-bit values at 2^-10 V and 2^-9 A per
            ' step. For example, current raw 65024 gives -512, which is -1 A. The temperatures
            ' move to offsets 20 and 22 with the snapshot 5 formulas.
            dicFaultSnapshotPattern.Add(9, strPattern)
            ' SUPPLY_VOLT and CUR reuse the signed 16-bit conversion of dcLinkCur, each with its
            ' own scale.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.SUPPLY_VOLT, "{16+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.CUR, "{18+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.MCU_TEMP, "{20+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)" &
                "*1/0,00231;0) & "" (RAW: ??)""]]"},
                {EFaultElements.NTC_TEMP, "{22+1}[[ROUND((-4,2792*10^(-7)*??^3+0,00063902*??^2-0,41899" &
                "*??+168);0)+IF(AND(??>=492;??<=588);-1;0)+IF(AND(??>=292;??<=381);1;0)+IF(AND(??>=144" &
                ";??<=218);-1;0) & "" (RAW: ??)""]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(9, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' SUPPLY_VOLT and CUR are first registered here; snapshot 21 reuses them.
            If Not FaultElementUnit.ContainsKey(EFaultElements.SUPPLY_VOLT) Then FaultElementUnit.Add(EFaultElements.SUPPLY_VOLT, "V")
            If Not FaultElementUnit.ContainsKey(EFaultElements.CUR) Then FaultElementUnit.Add(EFaultElements.CUR, "A")
            If Not FaultElementUnit.ContainsKey(EFaultElements.MCU_TEMP) Then FaultElementUnit.Add(EFaultElements.MCU_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NTC_TEMP) Then FaultElementUnit.Add(EFaultElements.NTC_TEMP, "°C")

            '10
            strPattern = "Snapshot = 10" & vbCr &
                "Master  = {0+0}[[IF(??=0;""FALSE"";""TRUE"")]]" & vbCr &
                "PID  = {1+0}" & vbCr &
                "ErrState  = {4+3}[[Dec2Bin(??)]]" & vbCr &
                "dcLinkVolt  = {8+1}[[ROUND(??*2^(-10);2)]] [V]"

            ' Master prints FALSE for 0 and TRUE for any other byte. PID at byte 1 has no [[ ]]
            ' formula. ErrState (bytes 4 to 7) becomes a binary digit string through Dec2Bin, so 5
            ' becomes '101'. This pattern is reached through SNAPSHOT_HALLSAFETY_POSITION_MOTOR
            ' (FT_LIN, FT_DEVCONFIG).
            dicFaultSnapshotPattern.Add(10, strPattern)
            ' DC_LINK_VOLT sits at offset 8 here instead of 10, so this column reads different
            ' bytes than in the motion snapshots despite the shared name.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.MASTER, "{0+0}[[IF(??=0;""FALSE"";""TRUE"")]]"},
                {EFaultElements.PID, "{1+0}"},
                {EFaultElements.ERR_STATE, "{4+3}[[Dec2Bin(??)]]"},
                {EFaultElements.DC_LINK_VOLT, "{8+1}[[ROUND(??*2^(-10);2)]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(10, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.MASTER) Then FaultElementUnit.Add(EFaultElements.MASTER, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.PID) Then FaultElementUnit.Add(EFaultElements.PID, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.ERR_STATE) Then FaultElementUnit.Add(EFaultElements.ERR_STATE, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.DC_LINK_VOLT) Then FaultElementUnit.Add(EFaultElements.DC_LINK_VOLT, "V")

            '11
            strPattern = "Snapshot = 11" & vbCr &
                "Channel Open  = {0+0}[[Dec2Bin(??)]]" & vbCr &
                "Channel SC  = {1+0}[[Dec2Bin(??)]]"
            ' Each bit-field byte is shown as binary through Dec2Bin. Example: channel-open raw 6
            ' prints '110'. This pattern is reached through SNAPSHOT_13 (FT_POWERSTAGE_ERROR).
            dicFaultSnapshotPattern.Add(11, strPattern)
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.CHANNEL_OPEN, "{0+0}[[Dec2Bin(??)]]"},
                {EFaultElements.CHANNEL_SC, "{1+0}[[Dec2Bin(??)]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(11, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.CHANNEL_OPEN) Then FaultElementUnit.Add(EFaultElements.CHANNEL_OPEN, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.CHANNEL_SC) Then FaultElementUnit.Add(EFaultElements.CHANNEL_SC, "")

            '12
            dicFaultSnapshotPattern.Add(12, New Func(Of Byte(), String)(AddressOf parseSnapshot12))
            ' No formula columns: the display entry is a delegate, and the CSV columns come only
            ' from the parse delegate at run time. getCSVDataElementPattern still reports key 12
            ' as defined.
            dicFaultElementPattern = New Dictionary(Of [Enum], String)
            ' parseSnapshot12CSV registers its own column units when it runs, which is why no
            ' units are added here.
            parseSnapshotAsCsv = AddressOf parseSnapshot12CSV
            FaultElementPatternDetail.Add(12, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            '13
            dicFaultSnapshotPattern.Add(13, New Func(Of Byte(), String)(AddressOf parseSnapshot13))
            ' Key 13 serves FT_SYST_TIMEOUT through SNAPSHOT_CPUV. Its delegates name the first
            ' byte through ESubTypeDevFault.
            dicFaultElementPattern = New Dictionary(Of [Enum], String)
            parseSnapshotAsCsv = AddressOf parseSnapshot13CSV
            FaultElementPatternDetail.Add(13, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            '14
            dicFaultSnapshotPattern.Add(14, New Func(Of Byte(), String)(AddressOf parseSnapshot14))
            ' Key 14 serves FT_NETWORK_ERROR through SNAPSHOT_15. Its delegates split the first
            ' byte into local and system-wide flags.
            dicFaultElementPattern = New Dictionary(Of [Enum], String)
            parseSnapshotAsCsv = AddressOf parseSnapshot14CSV
            FaultElementPatternDetail.Add(14, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            '15
            strPattern = "Snapshot = 15" & vbCr &
                "Sensor Flag  = {0+0}[[IF(??=0;""NONE"";IF(MOD(??;2^1)>=(2^(1-1));""ABS_LIMIT"";"""")&" &
                            "IF(MOD(??;2^2)>=(2^(2-1));"" DELTA_LIMIT"";"""")&" &
                            "IF(MOD(??;2^3)>=(2^(3-1));"" HIGHPASS_LIMIT"";""""))]]" & vbCr &
                "LockInAmpResult Raw  = {2+1}[[MOD(??+2^15;2^16)-2^15]]" & vbCr &
                "HighPassFilteredResult Raw  = {4+1}"

            ' Sensor flags are tested bit by bit: bit 0 is ABS_LIMIT, bit 1 DELTA_LIMIT and bit 2
            ' HIGHPASS_LIMIT, and 0 gives NONE. Raw 5 gives 'ABS_LIMIT HIGHPASS_LIMIT'.
            ' LockInAmpResult is read as signed 16-bit, and HighPassFilteredResult has no formula.
            ' This pattern is reached through SNAPSHOT_16 (FT_BROKEN_SENSOR).
            dicFaultSnapshotPattern.Add(15, strPattern)
            ' A value with only bits above bit 2 set is non-zero but matches no flag, so it
            ' produces an empty string rather than NONE.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.BROKENSENSORFLAGS, "{0+0}[[IF(??=0;""NONE"";" &
                "IF(MOD(??;2^1)>=(2^(1-1));""ABS_LIMIT"";"""")&IF(MOD(??;2^2)>=(2^(2-1));"" DELTA_LIMIT""" &
                ";"""")&IF(MOD(??;2^3)>=(2^(3-1));"" HIGHPASS_LIMIT"";""""))]]"},
                {EFaultElements.LOCKINAMPRESULTRAW, "{2+1}[[MOD(??+2^15;2^16)-2^15]]"},
                {EFaultElements.HIGHPASSFILTEREDRESULTRAW, "{4+1}"}
            }
            ' This reset matters here, because parseSnapshotAsCsv still holds parseSnapshot14CSV
            ' from key 14.
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(15, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.BROKENSENSORFLAGS) Then FaultElementUnit.Add(EFaultElements.BROKENSENSORFLAGS, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.LOCKINAMPRESULTRAW) Then FaultElementUnit.Add(EFaultElements.LOCKINAMPRESULTRAW, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.HIGHPASSFILTEREDRESULTRAW) Then FaultElementUnit.Add(EFaultElements.HIGHPASSFILTEREDRESULTRAW, "")

            '16
            strPattern = "Snapshot = 16" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-8)]] [mm]" & vbCr &
                "Mosfet     = {16+0}[[""RAW: ??"" & Char(10) & ""                   " &
                "EXINT:"" & If(Mod(??;256)>=128;""1"";""0"") & ""/"" & If(Mod(??;128)>=64;""1"";""0"") & " &
                """   Chan 3: "" & If(Mod(??;64)>=32;""1"";""0"") & ""/"" & If(Mod(??;32)>=16;""1"";""0"") & " &
                """   Chan 2: "" & If(Mod(??;16)>=8;""1"";""0"") & ""/"" & If(Mod(??;8)>=4;""1"";""0"") & " &
                """   Chan 1: "" & If(Mod(??;4)>=2;""1"";""0"") & ""/"" & If(Mod(??;2)>=1;""1"";""0"") & " &
                """    (HS/LS) ""]]"

            ' Same layout as snapshot 7, except PosErr uses 2^-8 per step, so raw 256 reads 1 mm
            ' here against 0.25 mm in snapshot 7. This pattern is reached through
            ' SNAPSHOT_PERSISTENT_STORAGE_VIOLATION in versions 1 to 3 and through SNAPSHOT_18 in
            ' version 1.
            dicFaultSnapshotPattern.Add(16, strPattern)
            ' The CSV copy of POS_ERR uses the same 2^-8 scale as the display text.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-8)]]"},
                {EFaultElements.MOSFET, "{16+0}[[""RAW: ??"" & " &
                """ Res:"" & If(Mod(??;256)>=128;""1"";""0"") & ""/"" & If(Mod(??;128)>=64;""1"";""0"") & " &
                """   Chan 3: "" & If(Mod(??;64)>=32;""1"";""0"") & ""/"" & If(Mod(??;32)>=16;""1"";""0"") & " &
                """   Chan 2: "" & If(Mod(??;16)>=8;""1"";""0"") & ""/"" & If(Mod(??;8)>=4;""1"";""0"") & " &
                """   Chan 1: "" & If(Mod(??;4)>=2;""1"";""0"") & ""/"" & If(Mod(??;2)>=1;""1"";""0"") & " &
                """    (HS/LS) ""]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(16, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.MOSFET) Then FaultElementUnit.Add(EFaultElements.MOSFET, "")

            '17
            strPattern = "Snapshot = 17" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Collision Det Src  = {16+0}[[IF(??=0;""NONE"";IF(MOD(??;2^1)>=(2^(1-1));""CURRENT"";" &
                """"")&IF(MOD(??;2^2)>=(2^(2-1));"" STRAINGAUGE"";"""")&IF(MOD(??;2^3)>=(2^(3-1));" &
                """ EXT_SENSOR"";""""))]]" & vbCr &
                "Time After Start  = {18+1}[[??]]"
            ' Collision source is a bit field here: bit 0 is CURRENT, bit 1 STRAINGAUGE and bit 2
            ' EXT_SENSOR, and 0 gives NONE. Raw 3 gives 'CURRENT STRAINGAUGE'. In snapshot 2, by
            ' contrast, a raw 1 alone means CURRENT. This pattern is reached through SNAPSHOT_BLI
            ' (FT_PLAUSI) in versions 2 and 3.
            dicFaultSnapshotPattern.Add(17, strPattern)
            ' Writes into the same COLLISION_DETECTION_SRC column as snapshot 2, so that column
            ' holds single-value names or bit-field names depending on the software version.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.COLLISION_DETECTION_SRC, "{16+0}[[IF(??=0;""NONE"";IF(MOD(??;2^1)" &
                ">=(2^(1-1));""CURRENT"";"""")&IF(MOD(??;2^2)>=(2^(2-1));"" STRAINGAUGE"";"""")&" &
                "IF(MOD(??;2^3)>=(2^(3-1));"" EXT_SENSOR"";""""))]]"},
                {EFaultElements.TIME_AFTER_START, "{18+1}[[??]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(17, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.COLLISION_DETECTION_SRC) Then FaultElementUnit.Add(EFaultElements.COLLISION_DETECTION_SRC, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TIME_AFTER_START) Then FaultElementUnit.Add(EFaultElements.TIME_AFTER_START, "")

            '18
            strPattern = "Snapshot = 18" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Ext. Sensor Error  = {16+0}[[IF(??=0;""NONE"";IF(??=1;""COM_TIMEOUT"";IF(??=2;" &
                """SENSOR_ERROR"";""UNKNOWN: "" & ??)))]]"
            ' The external sensor error is 0 NONE, 1 COM_TIMEOUT or 2 SENSOR_ERROR, and any other
            ' value prints 'UNKNOWN: ' plus the number. This pattern is reached through
            ' SNAPSHOT_17 (FT_EXT_CODER) in versions 2 and 3.
            dicFaultSnapshotPattern.Add(18, strPattern)
            ' The sensor error is stored under the COLLISION_DETECTION_SRC column, so CSV output
            ' puts it beside collision sources from other snapshots.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.COLLISION_DETECTION_SRC, "{16+0}[[IF(??=0;" &
                """NONE"";IF(??=1;""COM_TIMEOUT"";IF(??=2;""SENSOR_ERROR"";""UNKNOWN: "" & ??)))]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(18, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.COLLISION_DETECTION_SRC) Then FaultElementUnit.Add(EFaultElements.COLLISION_DETECTION_SRC, "")

            '19
            strPattern = "Snapshot = 19" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "MCU Temp   = {16+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231;0) & "" [°C] " &
                "(RAW: ??)""]]" & vbCr &
                "NTC Temp   = {18+1}[[ROUND((-2,22847*10^(-7)*??^3+3,816481*10^(-4)*??^2-3,250614*10^(-1)" &
                "*??+1,777767*10^(2));0) & "" [°C] (RAW: ??)""]]"
            ' The temperature pattern of snapshot 5 with a different NTC cubic and without the
            ' range corrections, rounded to whole degrees. This pattern is reached through
            ' SNAPSHOT_7 in versions 2 and 3.
            dicFaultSnapshotPattern.Add(19, strPattern)
            ' NTC_TEMP uses the same column as in snapshots 5, 6 and 9, so the formula behind that
            ' column depends on the version.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.MCU_TEMP, "{16+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231" &
                ";0) & "" (RAW: ??)""]]"},
                {EFaultElements.NTC_TEMP, "{18+1}[[ROUND((-2,22847*10^(-7)*??^3+3,816481*10^(-4)*??^2-" &
                "3,250614*10^(-1)*??+1,777767*10^(2));0) & "" (RAW: ??)""]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(19, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.MCU_TEMP) Then FaultElementUnit.Add(EFaultElements.MCU_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NTC_TEMP) Then FaultElementUnit.Add(EFaultElements.NTC_TEMP, "°C")

            '20
            strPattern = "Snapshot = 20" & vbCr &
                "NTC Temp  = {0+1}[[ROUND((-2,22847*10^(-7)*??^3+3,816481*10^(-4)*??^2-3,250614*10^(-1)*??+" &
                "1,777767*10^(2));0) & "" [°C] (RAW: ??)""]]" & vbCr &
                "MCU Temp  = {2+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231;0) & "" [°C] " &
                "(RAW: ??)""]]" & vbCr &
                "DutyCycle Counter  = {4+1}[[??]] [s]" & vbCr &
                "Dir  = {6+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"

            ' Same layout as snapshot 6, using the NTC cubic of snapshot 19. This pattern is
            ' reached through SNAPSHOT_PWSTG in versions 2 and 3.
            dicFaultSnapshotPattern.Add(20, strPattern)
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.NTC_TEMP, "{0+1}[[ROUND((-2,22847*10^(-7)*??^3+3,816481*10^(-4)*??^2-" &
                "3,250614*10^(-1)*??+1,777767*10^(2));0) & "" (RAW: ??)""]]"},
                {EFaultElements.MCU_TEMP, "{2+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231" &
                ";0) & "" (RAW: ??)""]]"},
                {EFaultElements.DUTYCYCLE_COUNTER, "{4+1}[[??]]"},
                {EFaultElements.DIR, "{6+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(20, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.MCU_TEMP) Then FaultElementUnit.Add(EFaultElements.MCU_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NTC_TEMP) Then FaultElementUnit.Add(EFaultElements.NTC_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.DUTYCYCLE_COUNTER) Then FaultElementUnit.Add(EFaultElements.DUTYCYCLE_COUNTER, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.DIR) Then FaultElementUnit.Add(EFaultElements.DIR, "")

            '21
            strPattern = "Snapshot = 21" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Supply Volt  = {16+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [V]" & vbCr &
                "Cur  = {18+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "MCU Temp = {20+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231;0) & "" [°C]" &
                " (RAW: ??)""]]" & vbCr &
                "NTC Temp = {22+1}[[ROUND((-2,22847*10^(-7)*??^3+3,816481*10^(-4)*??^2-3,250614*10^(-1)*??+" &
                "1,777767*10^(2));0) & "" [°C] (RAW: ??)""]]"
            ' Same layout as snapshot 9, using the NTC cubic of snapshot 19 at offset 22.
            dicFaultSnapshotPattern.Add(21, strPattern)
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.SUPPLY_VOLT, "{16+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.CUR, "{18+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.MCU_TEMP, "{20+1}[[ROUND(((((??/(2^2)-1)*1,211)/(2^8-1))-0,666)*1/0,00231" &
                ";0) & "" (RAW: ??)""]]"},
                {EFaultElements.NTC_TEMP, "{22+1}[[ROUND((-2,22847*10^(-7)*??^3+3,816481*10^(-4)*??^2-" &
                "3,250614*10^(-1)*??+1,777767*10^(2));0) & "" (RAW: ??)""]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(21, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.SUPPLY_VOLT) Then FaultElementUnit.Add(EFaultElements.SUPPLY_VOLT, "V")
            If Not FaultElementUnit.ContainsKey(EFaultElements.CUR) Then FaultElementUnit.Add(EFaultElements.CUR, "A")
            If Not FaultElementUnit.ContainsKey(EFaultElements.MCU_TEMP) Then FaultElementUnit.Add(EFaultElements.MCU_TEMP, "°C")
            If Not FaultElementUnit.ContainsKey(EFaultElements.NTC_TEMP) Then FaultElementUnit.Add(EFaultElements.NTC_TEMP, "°C")

            '22
            strPattern = "Snapshot = 22" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Starting Position  = {16+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [rev]" & vbCr &
                "Reversing Position = {20+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [rev]"
            ' Starting and reversing positions are signed 32-bit values at 2^-16 revolutions per
            ' step, so raw 98304 reads 1.5 rev. This pattern is reached through SNAPSHOT_18 (the
            ' short-circuit guard fault) in version 2.
            dicFaultSnapshotPattern.Add(22, strPattern)
            ' STARTING_POS and REVERSING_POS are new columns. Their unit 'rev' is registered
            ' below.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.STARTING_POS, "{16+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.REVERSING_POS, "{20+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(22, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            If Not FaultElementUnit.ContainsKey(EFaultElements.STARTING_POS) Then FaultElementUnit.Add(EFaultElements.STARTING_POS, "rev")
            If Not FaultElementUnit.ContainsKey(EFaultElements.REVERSING_POS) Then FaultElementUnit.Add(EFaultElements.REVERSING_POS, "rev")

            '23

            strPattern = "Snapshot = 23" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "HalSafety Stop Reason  = {16+0}[[" &
                "IF(??=0;""NONE"";" &
                "IF(??=1;""STOPPING_DISTANCE"";" &
                "IF(??=2;""POSITION_FEEDBACK"";" &
                "IF(??=3;""HANDSET_CHECKSUM"";" &
                "IF(??=4;""HARD_STOP_REQUEST"";" &
                "?? & "" (UNKNOWN)"")))))" &
                "]]"
            ' The stop reason maps 0 to 4 to NONE, STOPPING_DISTANCE, POSITION_FEEDBACK,
            ' HANDSET_CHECKSUM and HARD_STOP_REQUEST. Any other value prints the number with '
            ' (UNKNOWN)', so raw 7 gives '7 (UNKNOWN)'. This pattern is reached through
            ' SNAPSHOT_19 (FT_HALLSAFETY_HARDSTOP_REASON) in versions 2 and 3.
            dicFaultSnapshotPattern.Add(23, strPattern)
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.HALSAFETY_STOP_REASON, "{16+0}[[" &
                "IF(??=0;""NONE"";" &
                "IF(??=1;""STOPPING_DISTANCE"";" &
                "IF(??=2;""POSITION_FEEDBACK"";" &
                "IF(??=3;""HANDSET_CHECKSUM"";" &
                "IF(??=4;""HARD_STOP_REQUEST"";" &
                "?? & "" (UNKNOWN)"")))))" &
                "]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(23, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            '24
            strPattern = "Snapshot = 24" & vbCr &
                "Dir  = {0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]" & vbCr &
                "Pos  = {4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]] [mm]" & vbCr &
                "Spd  = {8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]] [mm/s]" & vbCr &
                "dcLinkVolt = {10+1}[[ROUND(??*2^(-10);2)]] [V]" & vbCr &
                "dcLinkCur  = {12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]] [A]" & vbCr &
                "PosErr     = {14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]] [mm]" & vbCr &
                "Starting Angle  = {16+3}[[ROUND((MOD(INT((MOD((??)+2^31;2^32)-2^31) / 2^16); 2^16));0) & "" [rev] "" & ROUND((MOD(??;2^16))*2^(-16)*360;1) & "" [°]""]]" & vbCr &
                "Opening Angle  = {20+1}[[ROUND(??*360*2^(-16);1)]] [°]" & vbCr &
                "Motor Angle  = {22+1}[[ROUND(??*360*2^(-16);1)]] [°]"
            ' The starting angle splits one four-byte value. Whole revolutions come from the
            ' signed value divided by 2^16, and degrees come from the low 16 bits scaled to 360.
            ' Raw 98304 gives 1 rev and 32768·2^-16·360 = 180.0°. Opening and motor angles are
            ' 16-bit fractions of a turn, so raw 16384 gives 90.0°. This pattern is reached
            ' through SNAPSHOT_18 in version 3.
            dicFaultSnapshotPattern.Add(24, strPattern)
            ' STARTING_ANGLE_FULL and STARTING_ANGLE_FRACT read the same four bytes at offset 16
            ' and keep the two halves of the display value in separate CSV columns.
            dicFaultElementPattern = New Dictionary(Of [Enum], String) From {
                {EFaultElements.DIR, "{0+0}[[IF(??=1;""Up"";IF(??=2;""Down"";""None""))]]"},
                {EFaultElements.POS, "{4+3}[[(MOD(??+2^31;2^32)-2^31)*2^(-16)]]"},
                {EFaultElements.SPD, "{8+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-6)]]"},
                {EFaultElements.DC_LINK_VOLT, "{10+1}[[ROUND(??*2^(-10);2)]]"},
                {EFaultElements.DC_LINK_CUR, "{12+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-9)]]"},
                {EFaultElements.POS_ERR, "{14+1}[[(MOD(??+2^15;2^16)-2^15)*2^(-10)]]"},
                {EFaultElements.STARTING_ANGLE_FULL, "{16+3}[[ROUND((MOD(INT((MOD((??)+2^31;2^32)-2^31) / 2^16); 2^16));0)]]"},
                {EFaultElements.STARTING_ANGLE_FRACT, "{16+3}[[ROUND((MOD(??;2^16))*2^(-16)*360;1)]]"},
                {EFaultElements.OPENING_ANGLE, "{20+1}[[ROUND(??*360*2^(-16);1)]]"},
                {EFaultElements.MOTOR_ANGLE, "{22+1}[[ROUND(??*360*2^(-16);1)]]"}
            }
            parseSnapshotAsCsv = Nothing
            FaultElementPatternDetail.Add(24, New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(dicFaultElementPattern, parseSnapshotAsCsv))

            ' A unit is registered for the combined STARTING_ANGLE column as well, although the
            ' CSV dictionary above fills only the FULL and FRACT columns.
            If Not FaultElementUnit.ContainsKey(EFaultElements.STARTING_ANGLE) Then FaultElementUnit.Add(EFaultElements.STARTING_ANGLE, "rev; °")
            If Not FaultElementUnit.ContainsKey(EFaultElements.STARTING_ANGLE_FULL) Then FaultElementUnit.Add(EFaultElements.STARTING_ANGLE_FULL, "rev")
            If Not FaultElementUnit.ContainsKey(EFaultElements.STARTING_ANGLE_FRACT) Then FaultElementUnit.Add(EFaultElements.STARTING_ANGLE_FRACT, "°")
            If Not FaultElementUnit.ContainsKey(EFaultElements.OPENING_ANGLE) Then FaultElementUnit.Add(EFaultElements.OPENING_ANGLE, "°")
            If Not FaultElementUnit.ContainsKey(EFaultElements.MOTOR_ANGLE) Then FaultElementUnit.Add(EFaultElements.MOTOR_ANGLE, "°")
        End Sub

        ''' <summary>
        ''' This is the CSV delegate stored under key 14 of FaultElementPatternDetail. It splits
        ''' only the first byte into three columns and ignores any further bytes. A null or empty
        ''' array gives an empty dictionary. The units are registered after the Try on every call,
        ''' so the columns exist in FaultElementUnit even when nothing was parsed.
        ''' </summary>
        Public Function parseSnapshot14CSV(btar As Byte()) As Dictionary(Of [Enum], String)
            'needed to get unit
            Dim dicFaultColumnNames As New Dictionary(Of [Enum], String)
            ' The empty Catch swallows any exception and returns whatever columns were added
            ' before it.
            Try
                If btar IsNot Nothing AndAlso btar.Length >= 1 Then
                    ' Bit 0 becomes INITIALIZED_LOCAL, bit 1 DETECTED_LOCAL, and bits 2 to 5
                    ' DETECTED_SYSTEM_WIDE as a number from 0 to 15. Example: byte 45 (binary
                    ' 101101) gives 1, 0 and 11.
                    dicFaultColumnNames.Add(EFaultElements.INITIALIZED_LOCAL, (btar(0) And 1).ToString())
                    dicFaultColumnNames.Add(EFaultElements.DETECTED_LOCAL, ((btar(0) >> 1) And 1).ToString())
                    dicFaultColumnNames.Add(EFaultElements.DETECTED_SYSTEM_WIDE, ((btar(0) >> 2) And &HF).ToString())
                End If
            Catch ex As Exception
            End Try
            ' Registered outside the Try so that a failed or empty parse still defines these
            ' columns and their units.
            If Not FaultElementUnit.ContainsKey(EFaultElements.INITIALIZED_LOCAL) Then FaultElementUnit.Add(EFaultElements.INITIALIZED_LOCAL, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.DETECTED_LOCAL) Then FaultElementUnit.Add(EFaultElements.DETECTED_LOCAL, "")

            If Not FaultElementUnit.ContainsKey(EFaultElements.DETECTED_SYSTEM_WIDE) Then FaultElementUnit.Add(EFaultElements.DETECTED_SYSTEM_WIDE, "")

            ' The dictionary is new on each call, so callers may keep or change it freely.
            Return dicFaultColumnNames
        End Function

        ''' <summary>
        ''' snapshot 14 is used for the software Logic Drive 2
        ''' </summary>
        Public Function parseSnapshot14(btar As Byte()) As String
            'needed to get unit
            Dim strBuild As String = ""
            ' Null or empty input returns the no-further-data text at once, without the Snapshot
            ' header.
            If btar IsNot Nothing AndAlso btar.Length >= 1 Then
                Try
                    strBuild = "Snapshot = 14" & vbCr
                    ' Uses the same bit split as parseSnapshot14CSV, so byte 45 prints
                    ' 'Initialized Local: 1', 'Detected Local: 0' and 'Detected System Wide: 11'.
                    strBuild &= "Initialized Local: " & (btar(0) And 1).ToString()
                    strBuild &= vbCrLf & "Detected Local: " & ((btar(0) >> 1) And 1).ToString()
                    strBuild &= vbCrLf & "Detected System Wide: " & ((btar(0) >> 2) And &HF).ToString()
                Catch ex As Exception
                    ' The fallback text lists the whole array as two-digit hex bytes separated by
                    ' spaces, so {45, 3} becomes 'HEX: 2D 03'.
                    strBuild = "HEX: "
                    For i As Integer = 0 To btar.Length - 1
                        strBuild &= IIf(i > 0, " ", "") & Format(btar(i), "X2")
                    Next
                End Try
            Else
                ' Returned without the hex fallback, because there are no bytes to show.
                Return "  --- NO FURTHER DATA ---   "
            End If
            Return strBuild
        End Function

        ''' <summary>
        ''' This is the CSV delegate for key 13. The first byte becomes the SUBTYPE column, named
        ''' through ESubTypeDevFault when defined and shown as its plain number otherwise: 2 gives
        ''' DEVELOP_HARD_FAULT and 9 gives '9'. Null or empty input returns an empty dictionary.
        ''' </summary>
        Public Function parseSnapshot13CSV(btar As Byte()) As Dictionary(Of [Enum], String)
            'needed to get unit
            Dim dicFaultColumnNames As New Dictionary(Of [Enum], String)
            Try
                If btar IsNot Nothing AndAlso btar.Length >= 1 Then
                    ' IIf evaluates both branches before choosing. Both are valid for any byte,
                    ' because CType to an enum accepts undefined values and only IsDefined decides
                    ' which text is used.
                    dicFaultColumnNames.Add(EFaultElements.SUBTYPE,
                                            IIf(System.Enum.IsDefined(GetType(ESubTypeDevFault), CInt(btar(0))), CType(btar(0), ESubTypeDevFault).ToString(), CInt(btar(0)).ToString()).ToString())
                End If
            Catch ex As Exception
            End Try
            ' Registered after the Try so that the SUBTYPE column is known even when no byte was
            ' read.
            If Not FaultElementUnit.ContainsKey(EFaultElements.SUBTYPE) Then FaultElementUnit.Add(EFaultElements.SUBTYPE, "")
            Return dicFaultColumnNames
        End Function

        ''' <summary>
        ''' This is the display delegate for key 13. It writes the subtype line and then a hex dump
        ''' of every byte, including the subtype byte. Example: {1, 255} gives 'SubType:
        ''' DEVELOP_ASSERT_DEBUG' and then 'HEX: 01 FF'.
        ''' </summary>
        Public Function parseSnapshot13(btar As Byte()) As String
            'needed to get unit
            Dim strBuild As String = ""
            Try
                ' Unlike parseSnapshot12 and parseSnapshot14, the null check sits inside the Try.
                ' Null or empty input still returns the no-data text before any byte is read.
                If btar IsNot Nothing AndAlso btar.Length >= 1 Then

                    strBuild = "Snapshot 13 " & vbCr & "SubType: " & IIf(System.Enum.IsDefined(GetType(ESubTypeDevFault), CInt(btar(0))), CType(btar(0), ESubTypeDevFault).ToString(), CInt(btar(0)).ToString()).ToString() & vbCrLf

                    ' The dump starts at byte 0, so the subtype byte shows up both by name and in
                    ' hex.
                    strBuild &= "HEX: "
                    For i As Integer = 0 To btar.Length - 1
                        strBuild &= IIf(i > 0, " ", "") & Format(btar(i), "X2")
                    Next
                Else
                    Return "  --- NO FURTHER DATA ---   "
                End If
            Catch ex As Exception
                ' Reached only after the null check passed, so btar is non-null here. The text
                ' falls back to a bare hex dump of all bytes.
                strBuild = "HEX: "
                For i As Integer = 0 To btar.Length - 1
                    strBuild &= IIf(i > 0, " ", "") & Format(btar(i), "X2")
                Next
            End Try
            Return strBuild
        End Function

        ''' <summary>
        ''' This is the CSV delegate for key 12. Byte 0 is the reason, and an undefined reason (16
        ''' or more) leaves the dictionary empty. Detail columns are added only for TASKLIFECONTROL
        ''' (bytes 1 and 2, at least 3 bytes), WATCHDOG (bits 0 to 2 of byte 1, at least 2 bytes)
        ''' and INTERNAL_ERROR (byte 1, at least 2 bytes). Any other defined reason yields the
        ''' REASON column alone.
        ''' </summary>
        Public Function parseSnapshot12CSV(btar As Byte()) As Dictionary(Of [Enum], String)
            'needed to get unit
            Dim dicFaultColumnNames As New Dictionary(Of [Enum], String)
            Try
                If btar IsNot Nothing AndAlso btar.Length >= 1 Then
                    ' The cast accepts any byte value, so validity is decided by the IsDefined
                    ' test that follows, not by the cast.
                    Dim reason As ERebootReasonSwitchToSafemode = CType(btar(0), ERebootReasonSwitchToSafemode)
                    If System.Enum.IsDefined(GetType(ERebootReasonSwitchToSafemode), reason) Then
                        dicFaultColumnNames.Add(EFaultElements.REASON, reason.ToString())
                        Select Case reason
                            Case ERebootReasonSwitchToSafemode.TASKLIFECONTROL
                                ' Short arrays keep the REASON column and skip the details instead
                                ' of reading past the end of the array.
                                If btar.Length < 3 Then
                                    Exit Select
                                End If
                                dicFaultColumnNames.Add(EFaultElements.TASK_NUMBER, btar(1).ToString())
                                dicFaultColumnNames.Add(EFaultElements.TASK_DELAY, btar(2).ToString())

                            Case ERebootReasonSwitchToSafemode.WATCHDOG
                                If btar.Length < 2 Then
                                    Exit Select
                                End If
                                'WDT1reset sets if the last reboot was due to the standard Watchdog
                                dicFaultColumnNames.Add(EFaultElements.WDT1RESET, (btar(1) And 1).ToString())
                                ' Bit 0 of byte 1 becomes WDT1RESET, bit 1 CLKWDT and bit 2
                                ' INTWDT. Byte 6 (binary 110) gives 0, 1 and 1.
                                dicFaultColumnNames.Add(EFaultElements.CLKWDT, ((btar(1) >> 1) And 1).ToString())
                                dicFaultColumnNames.Add(EFaultElements.INTWDT, ((btar(1) >> 2) And 1).ToString())

                            Case ERebootReasonSwitchToSafemode.INTERNAL_ERROR
                                'btar(1) should match an enum in ESubTypeRebootReasonInternalError
                                If btar.Length >= 2 Then
                                    ' Example: bytes {5, 4} give REASON INTERNAL_ERROR and
                                    ' REBOOT_REASON NETWORK_PANIC, while {5, 9} give REBOOT_REASON
                                    ' '9'.
                                    dicFaultColumnNames.Add(EFaultElements.REBOOT_REASON, IIf(System.Enum.IsDefined(GetType(ESubTypeRebootReasonInternalError), CInt(btar(1))), CType(btar(1), ESubTypeRebootReasonInternalError).ToString(), CInt(btar(1)).ToString()).ToString())
                                End If
                        End Select
                    End If
                End If
            Catch ex As Exception
            End Try

            'columns with their units
            If Not FaultElementUnit.ContainsKey(EFaultElements.REASON) Then FaultElementUnit.Add(EFaultElements.REASON, "")
            ' Units are registered for all seven possible columns on every call, whatever the
            ' reason, so the full column set is known before a snapshot of each kind has been
            ' seen.
            If Not FaultElementUnit.ContainsKey(EFaultElements.TASK_NUMBER) Then FaultElementUnit.Add(EFaultElements.TASK_NUMBER, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.TASK_DELAY) Then FaultElementUnit.Add(EFaultElements.TASK_DELAY, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.WDT1RESET) Then FaultElementUnit.Add(EFaultElements.WDT1RESET, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.CLKWDT) Then FaultElementUnit.Add(EFaultElements.CLKWDT, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.INTWDT) Then FaultElementUnit.Add(EFaultElements.INTWDT, "")
            If Not FaultElementUnit.ContainsKey(EFaultElements.REBOOT_REASON) Then FaultElementUnit.Add(EFaultElements.REBOOT_REASON, "")
            ' Only the columns that apply to the reason are present, so callers must expect
            ' different keys from one entry to the next.
            Return dicFaultColumnNames
        End Function

        ''' <summary>
        ''' This is the display delegate for key 12, used by FT_SWITCH_TO_SAFEMODE through
        ''' SNAPSHOT_14. Besides the reasons handled by parseSnapshot12CSV, it also decodes
        ''' SWITCHTOSAFEMODE_SAFETY. A defined reason with too few bytes prints only the Reason
        ''' line. An undefined reason prints UNKNOWN with a hex dump, and any exception replaces the
        ''' text with a hex dump of all bytes.
        ''' </summary>
        Public Function parseSnapshot12(btar As Byte()) As String
            'needed to get unit
            Dim strBuild As String = ""
            If btar IsNot Nothing AndAlso btar.Length >= 1 Then
                Try
                    Dim reason As ERebootReasonSwitchToSafemode = CType(btar(0), ERebootReasonSwitchToSafemode)
                    ' Defined reasons get a named header. Those without a Case below (for example
                    ' WATCHDOG's neighbours such as ASSERT) print only 'Reason: ' and the name.
                    If System.Enum.IsDefined(GetType(ERebootReasonSwitchToSafemode), reason) Then
                        strBuild = "Snapshot = 12" & vbCr & "Reason: " & reason.ToString()
                        Select Case reason
                            Case ERebootReasonSwitchToSafemode.TASKLIFECONTROL
                                If btar.Length < 3 Then
                                    Exit Select
                                End If
                                ' Example: bytes {4, 7, 20} give 'Reason: TASKLIFECONTROL',
                                ' 'TaskNumber: 7' and 'TaskDelay: 20'.
                                strBuild &= vbCrLf & "TaskNumber: " & btar(1).ToString()
                                strBuild &= vbCrLf & "TaskDelay: " & btar(2).ToString()
                            Case ERebootReasonSwitchToSafemode.WATCHDOG
                                If btar.Length < 2 Then
                                    Exit Select
                                End If
                                'WDT1reset sets if the last reboot was due to the standard Watchdog
                                strBuild &= vbCrLf & "WDT1reset: " & (btar(1) And 1).ToString()
                                ' Uses the same bits as the CSV columns: byte 6 in position 1
                                ' prints WDT1reset 0, ClkWDT 1 and IntWDT 1.
                                strBuild &= vbCrLf & "ClkWDT: " & ((btar(1) >> 1) And 1).ToString()
                                strBuild &= vbCrLf & "IntWDT: " & ((btar(1) >> 2) And 1).ToString()
                            Case ERebootReasonSwitchToSafemode.INTERNAL_ERROR
                                ' Needs 2 bytes. Example: {5, 1} adds 'Reboot Reason:
                                ' NVM_MAP_FAILURE'.
                                If btar.Length < 2 Then
                                    Exit Select
                                End If
                                'btar(1) should match an enum in ESubTypeRebootReasonInternalError
                                strBuild &= vbCrLf & "Reboot Reason: " & IIf(System.Enum.IsDefined(GetType(ESubTypeRebootReasonInternalError), CInt(btar(1))), CType(btar(1), ESubTypeRebootReasonInternalError).ToString(), CInt(btar(1)).ToString()).ToString()

                            Case ERebootReasonSwitchToSafemode.SWITCHTOSAFEMODE_SAFETY
                                ' Needs 3 bytes: byte 1 is the safety subtype and byte 2 the value
                                ' printed after it.
                                If btar.Length < 3 Then
                                    Exit Select
                                End If
                                strBuild &= vbCrLf & "Safety Reason: " & IIf(System.Enum.IsDefined(GetType(ESubTypeRebootReasonSwitchToSafeModeSafety), CInt(btar(1))), CType(btar(1), ESubTypeRebootReasonSwitchToSafeModeSafety).ToString(), CInt(btar(1)).ToString()).ToString()
                                ' Byte 2 is labelled taskDelta for the two misfire subtypes (3 and
                                ' 4) and err for every other value, including undefined subtypes.
                                ' Example: {12, 3, 9} gives 'Safety Reason: TINYTASK_MISFIRE' and
                                ' 'taskDelta: 9'.
                                Select Case CType(btar(1), ESubTypeRebootReasonSwitchToSafeModeSafety)
                                    Case ESubTypeRebootReasonSwitchToSafeModeSafety.TINYTASK_MISFIRE, ESubTypeRebootReasonSwitchToSafeModeSafety.SHORTTASK_MISFIRE
                                        strBuild &= vbCrLf & "taskDelta" & ": " & btar(2).ToString()
                                    Case Else
                                        strBuild &= vbCrLf & "err" & ": " & btar(2).ToString()
                                End Select
                        End Select

                    Else
                        ' ToString on an undefined enum value gives its number, so reason byte 20
                        ' prints 'Reason: UNKNOWN (20)'. The hex dump that follows starts at byte
                        ' 1, because byte 0 is already shown.
                        strBuild = "Snapshot = 12" & vbCr & "Reason: UNKNOWN (" & reason.ToString() & ")"
                        strBuild &= vbCrLf & "HEX: "
                        For i As Integer = 1 To btar.Length - 1
                            strBuild &= IIf(i > 0, " ", "") & Format(btar(i), "X2")
                        Next
                    End If
                Catch ex As Exception
                    ' On any exception, everything built so far is replaced by a hex dump of the
                    ' whole array.
                    strBuild = "HEX: "
                    For i As Integer = 0 To btar.Length - 1
                        strBuild &= IIf(i > 0, " ", "") & Format(btar(i), "X2")
                    Next
                End Try
            Else
                ' Null or empty input returns the no-data text without the Snapshot header.
                Return "  --- NO FURTHER DATA ---   "
            End If
            Return strBuild
        End Function

        ''' <summary>
        ''' gets fault entry pattern for external fault entry parsing for the ChargeBox
        ''' </summary>
        ''' <param name="oVersion">software version</param>
        ''' <param name="intFaultNumber">fault number</param>
        ''' <param name="intFaultEntryLength">fault entry length</param>
        ''' <returns>read pattern for dynamic fault entry representation in text format (ForControl)</returns>
        ''' <remarks>
        ''' mandatory to implement for each class
        ''' dynamic String generation of fault text directly (not in CVS format) for Controls
        ''' sets bool for undefined fault entrys
        ''' defines snapshot number for new database
        ''' parse function can be used instead of string
        ''' </remarks>
        Protected Overrides Function getDiagElementPattern(oVersion As Version, intFaultNumber As Integer, intFaultEntryLength As Integer, ByRef bFaultEntryDefined As Boolean, ByRef iSnapshotNumber As Integer, Optional ByRef dFullReplaceDelegate As Func(Of Byte(), String) = Nothing) As String
            'add base strings
            Dim strBase As String = ""

            'default
            bFaultEntryDefined = True

            'default = unknown
            iSnapshotNumber = -1

            'flag if snapshot is defined
            Dim bSnapshotDefined As Boolean = False

            'configure specific dictionaries

            If dicFaultDetailElement.ContainsKey(oVersion.Minor) Then
                ' Resolves the pattern in four steps: minor version to group table, fault number
                ' to group, group to detail element, and detail element to pattern key. Example:
                ' FT_NETWORK_ERROR at minor version 1 goes to SNAPSHOT_15, then to 14, then to the
                ' parseSnapshot14 delegate, which is returned through dFullReplaceDelegate
                ' together with the marker text. Casting an unknown number to the enum does not
                ' fail; it simply finds no group.
                Dim eFTDMS As GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS = CType(intFaultNumber, GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS)
                ' Placeholder group 0. It is overwritten before use whenever the fault number has
                ' a group.
                Dim eFGDMS As GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS = CType(0, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS)
                Dim dicFaultGroupDetailElement As Dictionary(Of [Enum], Integer) = dicFaultDetailElement.Item(oVersion.Minor)
                ' A fault number absent from dicFaultNumberGroupNumber leaves iSnapshotNumber at
                ' -1 and the entry undefined.
                If dicFaultNumberGroupNumber.ContainsKey(eFTDMS) Then
                    eFGDMS = CType(dicFaultNumberGroupNumber.Item(eFTDMS), GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS)
                    If dicFaultGroupDetailElement.ContainsKey(eFGDMS) Then
                        ' SNAPSHOT_DEFAULT yields -1 here, so iSnapshotNumber becomes -1, and with
                        ' no pattern under -1 the entry ends undefined.
                        Dim iFaultDetailElement As Integer = dicFaultGroupDetailElement.Item(eFGDMS)

                        'set snapshot number
                        iSnapshotNumber = iFaultDetailElement

                        'check of content of snapshot pattern
                        If dicFaultSnapshotPattern.ContainsKey(iFaultDetailElement) Then
                            ' The entry counts as defined as soon as a pattern key exists, whether
                            ' it holds a string or a delegate.
                            bSnapshotDefined = True
                            ' Keys 12 to 14 hold a Func(Of Byte(), String). Callers must spot the
                            ' ' - USE DELEGATE - ' marker and call dFullReplaceDelegate instead of
                            ' treating strBase as a pattern. For string patterns,
                            ' dFullReplaceDelegate is left as the caller passed it.
                            If TypeOf dicFaultSnapshotPattern.Item(iFaultDetailElement) Is Func(Of Byte(), String) Then
                                'there is a fullPattern
                                'fill replace delegate
                                dFullReplaceDelegate = CType(dicFaultSnapshotPattern.Item(iFaultDetailElement), Func(Of Byte(), String))

                                'fill full text with replacement indicator
                                strBase = " - USE DELEGATE - "
                            Else
                                'fill string
                                strBase = dicFaultSnapshotPattern.Item(iFaultDetailElement).ToString()

                            End If
                        End If
                    End If
                End If
            End If

            ' Reached when the version table, the group, the detail element or the pattern key is
            ' absent. bFaultEntryDefined starts as True and is cleared only here.
            If bSnapshotDefined = False Then
                'unknown snapshot content
                bFaultEntryDefined = False

                ' iSnapshotNumber keeps whatever the lookup reached, so an undefined entry can
                ' still report a detail-element number, such as -1 for SNAPSHOT_DEFAULT.
                strBase = "Unknown fault entry format or no data available:"
            End If

            Return strBase
        End Function

        ''' <summary>
        ''' get detailed fault entry for csv pattern (TypeA and TypeB)
        ''' </summary>
        ''' <param name="oFEET">BaseElement or DetailElement</param>
        ''' <param name="oVersion">software version</param>
        ''' <param name="intFaultNumber">fault number</param>
        ''' <param name="bCSVPatternSupported">indicates wetherer typeB snapshot is specified with additional or other entries.</param>
        ''' <returns>read pattern for more complex fault entrys (ForData)</returns>
        ''' <remarks>
        ''' is mandatory to implement for each class
        ''' includes information about existing snapshot pattern
        ''' parse function can be used instead of string
        ''' returns tuple with a snapshot dictionary and a snapshot parse function
        ''' returns empty Dictionaries and no parse function for undefined fault entries
        ''' does not log any problems; any necesarry logging should happen in the calling VB.Net control
        '''   - VB-control should handle "bCSVPatternSupported" = true and "<CSVPattern> = Nothing" / "<CSVPattern> = Empty-Dictionary" as undefined
        ''' </remarks>
        Public Overrides Function getCSVDataElementPattern(oFEET As Global.GarroVik.Communication.CBCommunicationDataElement.clsFaultEntryAbstractBase.enFaultEntryElementType, oVersion As Version, intFaultNumber As Integer, ByRef bCSVPatternSupported As Boolean, ByRef bFaultEntryDefined As Boolean) As Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))
            ' Every branch assigns tpRetVar and both ByRef flags before the Return. Undefined
            ' cases get a new tuple with an empty dictionary and a Nothing delegate. Found cases
            ' return the stored tuple itself, so a caller that changes its dictionary changes the
            ' pattern for every later lookup.
            Dim tpRetVar As Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))

            Select Case oFEET
                Case GarroVik.Communication.Base.DataTypes.Fault.FaultEntryAbstractBase.EFaultEntryElementType.BASE_ELEMENT
                    bCSVPatternSupported = True

                    ' Base elements are keyed by the major version, and only 2 is registered.
                    ' Detail elements below are keyed by the minor version instead.
                    If FaultElementPatternBase.ContainsKey(oVersion.Major) Then
                        tpRetVar = FaultElementPatternBase.Item(oVersion.Major)
                        bFaultEntryDefined = True
                    Else
                        tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)
                        bFaultEntryDefined = False
                    End If

                Case GarroVik.Communication.Base.DataTypes.Fault.FaultEntryAbstractBase.EFaultEntryElementType.FAULT_ENTRY_DETAIL
                    bCSVPatternSupported = True

                    ' Walks the same chain as getDiagElementPattern but ends in
                    ' FaultElementPatternDetail. Key 0 returns an empty dictionary yet counts as
                    ' defined, while -1 from SNAPSHOT_DEFAULT finds no entry and counts as
                    ' undefined.
                    If dicFaultDetailElement.ContainsKey(oVersion.Minor) Then
                        'same as in "getDiagElementPattern"
                        Dim eFTDMS As GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS = CType(intFaultNumber, GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS)
                        Dim eFGDMS As GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS = CType(0, GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS)
                        Dim dicFaultGroupDetailElement As Dictionary(Of [Enum], Integer) = dicFaultDetailElement.Item(oVersion.Minor)
                        If dicFaultNumberGroupNumber.ContainsKey(eFTDMS) Then
                            eFGDMS = CType(dicFaultNumberGroupNumber.Item(eFTDMS), GarroVik.Communication.LIN.DataTypes.Fault.EFaultGroupNumberDiagDMS)
                            If dicFaultGroupDetailElement.ContainsKey(eFGDMS) Then
                                Dim iFaultDetailElement As Integer = dicFaultGroupDetailElement.Item(eFGDMS)

                                ' For keys 12 to 14 the returned dictionary is empty and the
                                ' columns come from the delegate in the tuple's second item.
                                If FaultElementPatternDetail.ContainsKey(iFaultDetailElement) Then
                                    tpRetVar = FaultElementPatternDetail.Item(iFaultDetailElement)
                                    bFaultEntryDefined = True
                                Else
                                    tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)
                                    bFaultEntryDefined = False
                                End If
                            Else
                                tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)
                                bFaultEntryDefined = False
                            End If
                        Else
                            tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)
                            bFaultEntryDefined = False
                        End If
                    Else
                        tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)
                        bFaultEntryDefined = False
                    End If

                Case GarroVik.Communication.Base.DataTypes.Fault.FaultEntryAbstractBase.EFaultEntryElementType.FAULT_ENTRY_TEXT
                    ' Text entries have no CSV form, so both flags are False and the tuple is
                    ' empty.
                    bCSVPatternSupported = False
                    bFaultEntryDefined = False

                    tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)

                Case Else
                    'other (future) formats
                    bCSVPatternSupported = False
                    ' Any other element type is treated like a text entry: unsupported and
                    ' undefined.
                    bFaultEntryDefined = False

                    tpRetVar = New Tuple(Of Dictionary(Of [Enum], String), Func(Of Byte(), Dictionary(Of [Enum], String)))(New Dictionary(Of [Enum], String), Nothing)
            End Select

            Return tpRetVar
        End Function


        ''' <summary>
        ''' get display text for fault entry
        ''' </summary>
        ''' <param name="oVersion">software version</param>
        ''' <param name="intFaultNumber">fault number</param>
        ''' <returns>string label of fault number</returns>
        ''' <remarks>is mandatory to implement for each class</remarks>
        Public Overrides Function getDisplayText(oVersion As Version, intFaultNumber As Integer) As String
            ' The label depends only on intFaultNumber; oVersion is not read.
            Dim strDisplayText As String = ""
            Dim eFTDMS As GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS = CType(intFaultNumber, GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS)
            ' FT_HOT_SLICE, FT_REVERSED and FT_POSRESET_WDT share 'HOT', and FT_PLAUSI gets 'ISP'.
            ' Every other number, whether or not it has a group, becomes 'C ' plus at least two
            ' digits: 7 gives 'C 07' and 123 gives 'C 123'.
            Select Case eFTDMS
                Case GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_HOT_SLICE
                    strDisplayText = "HOT"
                Case GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_REVERSED
                    strDisplayText = "HOT"
                Case GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_POSRESET_WDT
                    strDisplayText = "HOT"
                Case GarroVik.Communication.LIN.DataTypes.Fault.EFaultNumberDiagDMS.FT_PLAUSI
                    strDisplayText = "ISP"
                Case Else
                    strDisplayText = "C " & intFaultNumber.ToString("D2")
            End Select
            Return strDisplayText
        End Function
    End Class

End Namespace
