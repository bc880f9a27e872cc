' Defines the numeric identifiers used for ControlBox communication: the IDs of firmware data
' values, the EEPROM type, three separate fault group tables, the individual fault numbers, and
' the connection and display types of a connected device. The file holds only enumerations, with
' no methods or shared state. Every member is given an explicit value, so a member's number does
' not depend on its position, and the same name can carry different numbers in different
' enumerations. Per-ID metadata is attached to the data IDs through the IDDefaultIgnore and
' DynamicLengthField attributes.
#Region " Imports "

#End Region

#Region " Interface "

Namespace GarroVik.Communication

    ' <summary>
    ' This enumeration defines the ID of each data value, that can be accessed in the ControlBox firmware.
    ' 
    ' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum enCBIDData
        ''' <summary>
        ''' No underlying type is given, so the enum is Integer-based. Values mix decimal and hex
        ''' and leave gaps (12–15, 35–37, 43–46, 87–95, &amp;H81, &amp;H83, &amp;H89–&amp;HDF). VB
        ''' accepts duplicate values in an enum, so the compiler will not catch a new member that
        ''' reuses a number already taken here; check the full list before adding one.
        ''' </summary>
        APP_VERSION = 0
        ''' <summary>
        ''' &amp;H1000000 is 16,777,216, with only bit 24 set. It is the only member above &amp;HFF,
        ''' since the next highest is DRIVETEST_ISP_CH2_BORDERMAX at &amp;HEA (234). It still fits
        ''' easily in Integer.
        ''' </summary>
        APP_VERSION_PATCHLEVEL = &H1000000
        ''' <summary>
        ''' The first member to carry IDDefaultIgnore with the XCPOnLINDevices device class. Members
        ''' without the attribute, such as APP_VERSION, CONFIG_VERSION or BOOTLOADER_CPU_INFO, carry
        ''' no such marking for any device class.
        ''' </summary>
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> OS_VERSION = 1
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> BOOTLOADERVERSION = 2
        BOOTLOADER_CPU_INFO = 3
        CONFIG_VERSION = 4
        DIAG_VERSION = 5
        ''' <summary>
        ''' BOOTLOADER_VERSION (6) and BOOTLOADERVERSION (2) are two distinct IDs despite their
        ''' near-identical names. Only the one with value 2 carries IDDefaultIgnore, so they cannot
        ''' be merged or swapped without changing both the number and the attribute.
        ''' </summary>
        BOOTLOADER_VERSION = 6
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> GARROVIKPROTOCOL_VERSION = 7
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CAS_VERSION = 8
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> APP_SECRET_PATCH_LEVEL = 9
        FACTORY_CONFIG_VERSION = 10
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> ADAPTIVE_CONFIG_VERION = 11
        ''' <summary>
        ''' Numbering resumes at 16 after ADAPTIVE_CONFIG_VERION at 11, leaving 12 to 15 unassigned.
        ''' </summary>
        PRODUCTION_INFORMATION = 16
        MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM = 17
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> LENGTH_OF_LOCAL_PARAM = 18
        EE_IMAGE_METADATA_OFFSET_AND_LENGTH = 19
        EE_IMAGE_CONFIGBUILD = 20
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> EE_IMAGE_NUMBER_OF_PST_ENTRIES = 21
        EE_IMAGE_CUSTOMER_ID = 22
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> EE_ACTIVE_PARAMETERSET_NUMBER = 23
        DISPLAYED_PRODUCT_NAME = 24
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> INTERNAL_PRODUCT_TYPE = 25
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> IU_CHARACTERISTIC_WORKING_TABLE = 26
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> IU_CHARACTERISTIC_BACKUP_TABLE = 27
        PARAMETRIZATION_USER_INFO = 28
        PARAMETRIZATION_DATE_INFO = 29
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> PCB_HARDWARE_REVISION = 30
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> INTERNAL_PRODUCT_INFO = 31
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_MOTOR_1 = 32
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_MOTOR_2 = 33
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_MOTOR_3 = 34
        ''' <summary>
        ''' CURRENTS_REALTIME sits at 38 after CURRENTS_MOTOR_3 at 34, so 35 to 37 are free.
        ''' CURRENTS_MOTOR at 39 has no IDDefaultIgnore, unlike the three numbered per-motor IDs.
        ''' </summary>
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_REALTIME = 38
        CURRENTS_MOTOR = 39
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_LIFETIME_MOTOR_1 = 40
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_LIFETIME_MOTOR_2 = 41
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CURRENTS_LIFETIME_MOTOR_3 = 42
        ''' <summary>
        ''' The lifetime group repeats the current group's layout with an offset of 8: numbered
        ''' motors at 40–42 versus 32–34, and the combined ID at 47 versus 39. Here too only the
        ''' combined ID lacks the attribute.
        ''' </summary>
        CURRENTS_LIFETIME_MOTOR = 47
        SYSTEM_STATE = 48
        SYSTEM_NUMBER_OF_POWEROFFS = 49
        SYSTEM_NUMBER_OF_POWERFAIL_ERRORS = 50
        FAULT_ENTRY_LENGTH = 51
        MAX_FAULT_LIST_ENTRIES = 52
        CURRENT_NUMBER_OF_FAULTS = 53
        TOTAL_FAULTS_SINCE_CLEAR = 54
        OPERATION_TIME = 55
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVING_TIME = 56
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> RECTIFIER_TEMPERATURE = 57
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MOSFET_TEMP = 58
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> POWER_VOLTAGE = 59
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> NUM_OF_MOVES = 60
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> NUM_OF_DRIVE_ALIGNMENTS = 61
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> LOW_TEMP_STATS = 62
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> LAST_RESET_CAUSE = 63
        ''' <summary>
        ''' Several similarly named IDs exist twice with different numbers. DRIVING_TIME is 56 and
        ''' DRIVING_TIME_TOTAL is 64. NUM_OF_MOVES is 60 and NUMBER_OF_MOVES is 67.
        ''' NUM_OF_DRIVE_ALIGNMENTS is 61 and NUMBER_OF_DRIVE_ALIGNMENTS is 68. MOSFET_TEMP is 58
        ''' and MOSFET_TEMPERATURE is 66. In the first three pairs only the lower number carries
        ''' IDDefaultIgnore, while both MOSFET IDs carry it.
        ''' </summary>
        DRIVING_TIME_TOTAL = 64
        DRIVING_TIME_LASTRUN = 65
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MOSFET_TEMPERATURE = 66
        NUMBER_OF_MOVES = 67
        NUMBER_OF_DRIVE_ALIGNMENTS = 68
        ACTUATOR_POSITION = 69
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> ACTUATOR_SPEED = 70
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> ENDSWITCH_LEVEL = 71
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HALLSIGNAL_LEVEL = 72
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> PLUGDETECTIONPIN_LEVEL = 73
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> BATTERY_VOLTAGE = 74
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH = 75
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HWTESTING_DIGIODRV_VALLONG = 76
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HWTESTING_LC_DATA_ANALOG_INPUT_5V_REFERENCE = 77
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> INTERNAL_SYSTEM_ERRORS = 78
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> EEPROM_TYPE = 79
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DAQ_EVENT_LIST_3_TIME = 80
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DONGLE_CONNECTION_STATE = 81
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DONGLE_HEADER_VERSION = 82
        ''' <summary>
        ''' The only member whose IDDefaultIgnore is applied without a device class argument. Every
        ''' other use in this enum passes XCPOnLINDevices.
        ''' </summary>
        <ControlBox.IDDefaultIgnore> DONGLE_METADATABLOCK = 83
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CB_DONGLE_PROGRAMMED = 84
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CB_DONGLE_PROGRAMMING_TIME = 85
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DONGLE_SUPPORTED_HEADER_REVISION = 86
        ''' <summary>
        ''' From here the values are written in hex, starting at &amp;H60 (96). The decimal IDs end
        ''' at 86, so 87 to 95 are unassigned.
        ''' </summary>
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> LOWER_SW_LIMIT = &H60
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> UPPER_SW_LIMIT = &H61
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> CONTAINER_SHELF_STOP = &H62
        ''' <summary>
        ''' MEMOPOS_MFGROUP1 to MEMOPOS_MFGROUP5 take &amp;H63 to &amp;H67, so group n sits at
        ''' &amp;H62 + n; for example, group 4 is &amp;H66. Only group 1 lacks IDDefaultIgnore.
        ''' </summary>
        MEMOPOS_MFGROUP1 = &H63
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MEMOPOS_MFGROUP2 = &H64
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MEMOPOS_MFGROUP3 = &H65
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MEMOPOS_MFGROUP4 = &H66
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MEMOPOS_MFGROUP5 = &H67
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HANDSET_TYPE = &H68
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DISPLAYED_POS_INFO = &H69
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DISPLAYED_NUMBER_FORMAT = &H6A
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DISPLAYED_ERROR = &H6B
        ISP_CHANNEL_INFO = &H6C
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MOTGRP_ASSIGNMENT = &H6D
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> OEM_INFORMATION = &H6E
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DORTERIO_AND_LEGACY_HANDSET_SUPPORT = &H6F
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> LAST_RELAY_CLICK_INFO = &H70
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> SMPS_TEMPERATURE_ADC = &H71
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HW_CALIBRATION_DATA_TABLE = &H72
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> PRODUCT_VARIANT = &H73
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> RAW_ADC = &H74
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> GPIO_STATE = &H75
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVING_DATA = &H76
        MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM = &H77
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM = &H78
        ''' <summary>
        ''' The first member with DynamicLengthField, which takes two integer arguments. The pairs
        ''' used in this enum are (24,2), (12,2), (4,2), (4,1), (3,1), (2,1) and (3,2).
        ''' FIRMWARE_IDENTITY at &amp;H7B has no DynamicLengthField, although its neighbours do.
        ''' </summary>
        <ControlBox.DynamicLengthField(24, 2)> NETWORK_NODE_ID = &H79
        <ControlBox.DynamicLengthField(12, 2)> APPLICATION_INFO_BLOCK_HINTS = &H7A
        FIRMWARE_IDENTITY = &H7B
        <ControlBox.DynamicLengthField(4, 2)> MEMORY_DIAGNOSTICS_NONVOLATILE = &H7C
        ''' <summary>
        ''' Members from &amp;H7D to &amp;H80 carry both DynamicLengthField and IDDefaultIgnore. The
        ''' attributes are stacked on one line and apply independently of each other.
        ''' </summary>
        <ControlBox.DynamicLengthField(4, 1)> <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HANDSET_STATUS_INFO = &H7D
        <ControlBox.DynamicLengthField(3, 1)> <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> HANDSET_MENU_CONFIGURATION = &H7E
        <ControlBox.DynamicLengthField(2, 1)> <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> EXTERNAL_DEVICE_LIST = &H7F
        <ControlBox.DynamicLengthField(4, 1)> <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> BLE_PARAM_INFO = &H80
        ''' <summary>
        ''' &amp;H81 and &amp;H83 are skipped, so the dynamic-length block is not contiguous:
        ''' &amp;H82, then &amp;H84 to &amp;H88.
        ''' </summary>
        <ControlBox.DynamicLengthField(4, 2)> ACTUATOR_DIAG_TUNING = &H82
        <ControlBox.DynamicLengthField(4, 2)> PROTECTION_STATUS = &H84
        <ControlBox.DynamicLengthField(4, 2)> EXTENDED_BOOTLOADER_INFO = &H85
        <ControlBox.DynamicLengthField(4, 2)> ISP_COLLISION_STATISTICS = &H86
        <ControlBox.DynamicLengthField(3, 2)> ISP_COLLISION_DETECTION_CHANNEL_STATE = &H87
        <ControlBox.DynamicLengthField(3, 2)> ACTIVE_HOLDING_STATUS = &H88
        ''' <summary>
        ''' The DRIVETEST block runs contiguously from &amp;HE0 (224) to &amp;HEA (234), and every
        ''' member carries IDDefaultIgnore. The ISP channel IDs come in triples of signal, upper
        ''' border and lower border, so channel n's signal is at &amp;HE2 + 3n. For example, channel
        ''' 1 is at &amp;HE5 and channel 2 is at &amp;HE8.
        ''' </summary>
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ACTIVE_ERROR = &HE0
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_CURRENT = &HE1
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_PWM = &HE2
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_SPEED = &HE3
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_POSITION = &HE4
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ISP_CH1_SIGNAL = &HE5
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ISP_CH1_BORDERMAX = &HE6
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ISP_CH1_BORDERMIN = &HE7
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ISP_CH2_SIGNAL = &HE8
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ISP_CH2_BORDERMAX = &HE9
        <ControlBox.IDDefaultIgnore(Communication.EnumDeviceClass.XCPOnLINDevices)> DRIVETEST_ISP_CH2_BORDERMIN = &HEA

    End Enum

    ' <summary>
    ' This enumeration defines the EEPROM type
    ' 
    ' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum enEEPROMType
        ''' <summary>
        ''' The unknown type is 0, which is also the default value of any enEEPROMType variable that
        ''' is never assigned. An uninitialised field therefore reads as I2C_EEPROM_UNKNOWN rather
        ''' than as a real part.
        ''' </summary>
        I2C_EEPROM_UNKNOWN = 0
        I2C_EEPROM_24LC16 = 1
        I2C_EEPROM_24LC32 = 2

    End Enum

    ' <summary>
    ' This enumeration defines the assignment between faultnumbers and FaultTextdescriptorIDs ( see LGDescriptorHandler)
    ' This assignment is necessary because the controlbox does not have all strings of the LGDescriptorHandler
    ' 
    ' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum enFaultGroupNumberDiag
        ''' <summary>
        ''' Values run without gaps from 0 to 58, so any integer in that range maps to a named
        ''' member. CTINTERNAL at 0 is also the value an unassigned variable of this type holds.
        ''' </summary>
        CTINTERNAL = 0
        FLT_RELAY_STICKS_MX = 1
        FLT_MOSFET_DEFECT_MX = 2
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_MX = 3
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_MX = 4
        FLT_SC_CH_MX = 5
        FLT_IMP_TIMEOUT_MX = 6
        FLT_POTENTIAL_SC_CH_MX = 7
        FLT_OVERCURRENT_MX = 8
        FLT_UNDERCURRENT_MX = 9
        FLT_ENDSWTCH_LOWER_MX = 10
        FLT_ENDSWTCH_UPPER_MX = 11
        FLT_NC_MX = 12
        FLT_OVERCURRENT_GX = 13
        FLT_SYNC_GX = 14
        FLT_ISP_CUTOFF_MX = 15
        FLT_ISP_CUTOFF_GX = 16
        FLT_ISP_CUTOFF_LCDATA_ANX = 17
        FLT_SFTYSWITCH_LOWER_MX = 18
        FLT_RESDET_MX = 19
        FLT_TOTCURRENT_CUTOFF = 20
        FLT_MOTMGMT_POCTL = 21
        FLT_SQUEEZELINE = 22
        FLT_DEVICE_NC_LOGIC_CONNECTOR_DATA = 23
        FLT_AUTHENTICATION = 24
        FLT_OCSC_DRIVING_ANY = 25
        FLT_VOLTAGE_TOO_LOW = 26
        FLT_SELV = 27
        FLT_BATTERY_LOW = 28
        FLT_BATTERY_NC = 29
        FLT_ACTUATOR_CONFIG_CHANGED_GX = 30
        FLT_ISP_CONFIG_MX = 31
        FLT_ISP_CONFIG_GX = 32
        FLT_ISP_CONFIG_LCDATA_ANX = 33
        FLT_ISP_CONFIG_GYRO = 34
        FLT_RST_SWITCH_OR_POS_GX = 35
        FLT_RST_SWITCH_GX = 36
        FLT_CRC_FLASH = 37
        FLT_CRC_EEPROM = 38
        FLT_POWERFAIL_SAVEDATA_ERR = 39
        FLT_HWINIT = 40
        FLT_HANDSETDRV_HWINIT = 41
        FLT_IMPDETDRV_HWINIT = 42
        FLT_MOTDRV_HWINIT = 43
        FLT_WATCHDOG_RESET = 44
        FLT_TASK_LIFE_CONTROL_RESET = 45
        FLT_VCC_LOW = 46
        FLT_OSCILLATION_STOP = 47
        FLT_CHARGE_PUMP_VOLT = 48
        FLT_ASSERT = 49
        FLT_DEFECT_CB_X = 50
        FLT_TOO_MANY_SLAVES = 51
        ''' <summary>
        ''' Names here do not line up with the other fault group tables. FLT_COMLOST is 52 in this
        ''' enum but 5 in enFaultGroupNumberDiagLOGICDrive. Casting 52 directly to that enum
        ''' therefore gives an unnamed value, because its highest member is 40. Convert between the
        ''' tables by name, not by number.
        ''' </summary>
        FLT_COMLOST = 52
        FLT_CAS_PARAM_CHECK = 53
        FLT_OVERTEMP_MOSFET = 54
        FLT_OVERTEMP_RECTIFIER = 55
        FLT_OVERTEMP_MOTOR = 56
        FLT_OVERTEMP_POWERSUPPLY = 57
        FLT_DUTYCYCLE = 58
    End Enum

    ' <summary>
    ' This enumeration defines the assignment between faultnumbers and FaultTextdescriptorIDs ( see LGDescriptorHandler)
    ' This assignment is necessary because the controlbox does not have all strings of the LGDescriptorHandler
    ' 
    ' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum enFaultGroupNumberDiagLOGICDrive
        ''' <summary>
        ''' This is a separate numbering from enFaultGroupNumberDiag and runs without gaps from 0 to
        ''' 40. Only CTINTERNAL = 0 has the same name and value in both tables.
        ''' </summary>
        CTINTERNAL = 0
        FLT_MOTOR_OVERCURRENT = 1
        FLT_OVERSPEED = 2
        FLT_ANY_SLAVE_HOT = 3
        FLT_OFFSET_ERROR = 4
        FLT_COMLOST = 5
        FLT_ANY_SLAVE_ERROR = 6
        FLT_BUS_ERROR = 7
        FLT_POWER_SUPPLY = 8
        FLT_I2T_ERROR = 9
        FLT_RUNTIME_ERRORX = 10
        FLT_ENABLE_TIMEOUT_ERROR = 11
        FLT_LOW_VOLTAGE_ERROR = 12
        FLT_DATA_IMAGE_LOST = 13
        FLT_POWER_SUPPLY_OVERLOAD = 14
        FLT_POSITION_DIFFERENCE_ERROR = 15
        FLT_BLOCK_LEFT_ERROR = 16
        FLT_DRIVING_RANGE_OVERRUN = 17
        FLT_STRAIN_GAUGE_ERROR = 18
        FLT_COLLISION_DETECTED = 19
        FLT_SYSTEM_ERRORX = 20
        FLT_PARAMETER_ERROR = 21
        FLT_POSITION_ALIGNMENT_ERROR = 22
        FLT_WEDDING_SEQUENCE_ERROR = 23
        FLT_POWER_SUPPLY_SELV_ERROR = 24
        FLT_POWER_SUPPLY_OVERCURRENT = 25
        FLT_POSITION_INVALID_ERROR = 26
        FLT_MISSING_ALIGNMENT_ERROR = 27
        FLT_VERIFY_ERROR = 28
        FLT_RUNAWAY_ERROR = 29
        FLT_WATCHDOG_ERROR = 30
        FLT_DOWNLOAD_IN_PROGRESS_ERROR = 31
        FLT_TAKE_POSITION_LOST = 32
        FLT_SIMULATED_ERROR = 33
        FLT_KB_REFERENCE_MOVEMENT_ERROR = 34
        FLT_HOTPLUG_ERROR = 35
        FLT_GEAR_OVERLOAD_ERROR = 36
        FLT_CD_SETUP_ERROR = 37
        FLT_WEDDING_MOTORCOUNT_ERROR = 38
        FLT_WEDDING_INCOMPATIBLE_ERROR = 39
        FLT_MOTION_TIMEOUT = 40
    End Enum
    ''' <summary>
    ''' A third fault group table, with members 0 to 18 and no gaps. It follows the same CTINTERNAL
    ''' = 0 convention as the other two. Its names overlap only loosely with theirs: FLT_OVERCURRENT
    ''' is 9 here, which is not the value of any same-named member elsewhere.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum enFaultGroupNumberDiagLOGICDrive2_0

        ' <summary>
        ' Internal ControlBox Test Fault Mode
        ' 
        '</summary>
        CTINTERNAL = 0

        '-------------------------------------------------------------------------
        ' Faults not requiring diag - diag bit not set in faultcode
        ' See Fault group range ( n * faultcodedivisor)
        '-------------------------------------------------------------------------
        FLT_NO_SNAPSHOT_DETAILS = 1
        FLT_DEV_RAW_DATA = 2
        FLT_VOLTAGE = 3
        FLT_ISP = 4
        FLT_OS = 5
        FLT_BASIC_DRIVE_DATA = 6
        FLT_DUTY_CYCLE = 7
        FLT_TEMP_MON = 8
        FLT_OVERCURRENT = 9
        FLT_GLOBAL_ASSERT = 10
        FLT_POWERSUPPLY_OVERLOAD = 11
        FLT_LIN = 12
        FLT_POWERSTAGE_TEST = 13
        FLT_SAFEMODE = 14
        FLT_STRAIN_GAUGE_COUNT_INVALID = 15
        FLT_LOCKINAMP_SENSOR_CHECK = 16
        FLT_EXT_COLLISION_SENSOR = 17
        FLT_CAN_NOT_FOLLOW = 18

        '-------------------------------------------------------------------------
        ' Faults requiring Fault Diagnosis - diag bit set in faultcode
        ' currently not used (No faults defined to request diag)
        '-------------------------------------------------------------------------
    End Enum
    ''' <summary>
    ''' No member has the value 0. A variable of this type that is never assigned therefore holds a
    ''' value with no name, and Enum.IsDefined returns False for it. Use NONE or NOT_DEFINED
    ''' explicitly when a "no fault" value is needed.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Always)>
    Public Enum enFaultNumber
        ''' <summary>
        ''' Both sentinels are negative, so they cannot collide with the positive fault numbers.
        ''' They are also distinct from each other: -2 for NONE and -1 for NOT_DEFINED.
        ''' </summary>
        NONE = -2
        NOT_DEFINED = -1
        ''' <summary>
        ''' Per-channel faults come in blocks of five consecutive values, so a member's value equals
        ''' the block base plus the channel number. For example, MOSFET_DEFECT_CHn is 5 + n, giving
        ''' 9 for channel 4, and SHORTCIRCUIT_CHn is 10 + n.
        ''' </summary>
        RELAY_STICK_CH1 = 1
        RELAY_STICK_CH2 = 2
        RELAY_STICK_CH3 = 3
        RELAY_STICK_CH4 = 4
        RELAY_STICK_CH5 = 5
        MOSFET_DEFECT_CH1 = 6
        MOSFET_DEFECT_CH2 = 7
        MOSFET_DEFECT_CH3 = 8
        MOSFET_DEFECT_CH4 = 9
        MOSFET_DEFECT_CH5 = 10
        SHORTCIRCUIT_CH1 = 11
        SHORTCIRCUIT_CH2 = 12
        SHORTCIRCUIT_CH3 = 13
        SHORTCIRCUIT_CH4 = 14
        SHORTCIRCUIT_CH5 = 15
        PLUGDETECTION_CH1 = 16
        PLUGDETECTION_CH2 = 17
        PLUGDETECTION_CH3 = 18
        PLUGDETECTION_CH4 = 19
        PLUGDETECTION_CH5 = 20
        EXTERNAL_OSCILLATOR_FAULT = 21
        SHORTCIRCUIT_MOTORWIRE_CH1 = 22
        SHORTCIRCUIT_MOTORWIRE_CH2 = 23
        SHORTCIRCUIT_MOTORWIRE_CH3 = 24
        SHORTCIRCUIT_MOTORWIRE_CH4 = 25
        SHORTCIRCUIT_MOTORWIRE_CH5 = 26
        OPERATING_VOLTAGE_LOW = 27
        OPERATING_VOLTAGE_HIGH = 28
        ''' <summary>
        ''' HALL_TIMEOUT occupies 29 to 33, and the next block starts at 39. Values 34 to 38 are
        ''' unassigned, so the channel arithmetic does not carry across this gap.
        ''' </summary>
        HALL_TIMEOUT_CH1 = 29
        HALL_TIMEOUT_CH2 = 30
        HALL_TIMEOUT_CH3 = 31
        HALL_TIMEOUT_CH4 = 32
        HALL_TIMEOUT_CH5 = 33
        ISP_CUTOFF_CH1 = 39
        ISP_CUTOFF_CH2 = 40
        ISP_CUTOFF_CH3 = 41
        ISP_CUTOFF_CH4 = 42
        ISP_CUTOFF_CH5 = 43
        OVERCURRENT_CH1 = 44
        OVERCURRENT_CH2 = 45
        OVERCURRENT_CH3 = 46
        OVERCURRENT_CH4 = 47
        OVERCURRENT_CH5 = 48
        ACTUATOR_CHANGED_CH1 = 49
        ACTUATOR_CHANGED_CH2 = 50
        ACTUATOR_CHANGED_CH3 = 51
        ACTUATOR_CHANGED_CH4 = 52
        ACTUATOR_CHANGED_CH5 = 53
        ''' <summary>
        ''' OVERCURRENT_SUM (54) sits between the ACTUATOR_CHANGED block (49–53) and the
        ''' ACTUATOR_NOTCONNECTED block (55–59). Its value is a single number, not a channel offset.
        ''' </summary>
        OVERCURRENT_SUM = 54
        ACTUATOR_NOTCONNECTED_CH1 = 55
        ACTUATOR_NOTCONNECTED_CH2 = 56
        ACTUATOR_NOTCONNECTED_CH3 = 57
        ACTUATOR_NOTCONNECTED_CH4 = 58
        ACTUATOR_NOTCONNECTED_CH5 = 59
        SQUEEZELINE_FAULT = 60
        AUTHENTICATION_FAILED = 61
        DRIVE_SYNCHRONISATION_FAULT = 62
        FLASH_CRC_FAULT = 63

        ''' <summary>
        ''' Value 64 is unassigned between FLASH_CRC_FAULT (63) and OC_SC_DRIVING_ANY_CH (65).
        ''' </summary>
        OC_SC_DRIVING_ANY_CH = 65
        EEPROM_CRC_FAULT = 66
        MOSFET_OVERTEMP = 67
        RECTIFIER_OVERTEMP = 68
        CONTROLBOX_INTERNAL_FAULT = 69
        ''' <summary>
        ''' OVERCURRENT_MGn is 69 + n, so MG1 is 70 and MG5 is 74. Value 75 is then left unassigned
        ''' before the end switch block.
        ''' </summary>
        OVERCURRENT_MG1 = 70
        OVERCURRENT_MG2 = 71
        OVERCURRENT_MG3 = 72
        OVERCURRENT_MG4 = 73
        OVERCURRENT_MG5 = 74
        ''' <summary>
        ''' The end switch faults interleave lower and upper switches per channel. Lower is 74 + 2n
        ''' and upper is 75 + 2n, so channel 3 gives 80 and 81.
        ''' </summary>
        ENDSWTCH_LOWER_CH1 = 76
        ENDSWTCH_UPPER_CH1 = 77
        ENDSWTCH_LOWER_CH2 = 78
        ENDSWTCH_UPPER_CH2 = 79
        ENDSWTCH_LOWER_CH3 = 80
        ENDSWTCH_UPPER_CH3 = 81
        ENDSWTCH_LOWER_CH4 = 82
        ENDSWTCH_UPPER_CH4 = 83
        ENDSWTCH_LOWER_CH5 = 84
        ENDSWTCH_UPPER_CH5 = 85
        MOTOR_OVERTEMP = 86
        POWERSUPPLY_OVERTEMP = 87
        SELV_LEVEL_EXCEEDED = 88
        DUTYCYCLE_FAULT = 89
        POWERFAIL_SAVEDATA_FAULT = 90
    End Enum

    ' <summary>
    ' This enumeration defines the device connection types
    ' 
    ' </summary>
    Public Enum enDeviceConnectionType
        ''' <summary>
        ''' NONE at 0 is the default value of an unassigned variable of this type.
        ''' </summary>
        NONE = 0
        BOOTLOADER = 1
        ''' <summary>
        ''' Deprecated - not used anymore
        ''' </summary>
        TESTDEVICE = 2
        ''' <summary>
        ''' TESTDEVICE keeps value 2 between BOOTLOADER and CONTROLBOX. Because every value is
        ''' explicit, removing it would not shift CONTROLBOX or DONGLE, but 2 would then have no
        ''' name.
        ''' </summary>
        CONTROLBOX = 3
        DONGLE = 4
    End Enum

    ' <summary>
    ' This enumeration defines the device connection displaytype
    ' 
    '</summary>
    Public Enum enDeviceConnectionDisplayType
        ''' <summary>
        ''' NONE at 0 is the default value. BOOTLOADER and FIRMWARE use the same small numbers as
        ''' the single-device states of enDeviceConnectionType.
        ''' </summary>
        NONE = 0
        BOOTLOADER = 1
        FIRMWARE = 2
        ''' <summary>
        ''' The mixed-connection states start at 101, well apart from the single-state values 0 to
        ''' 2. Each of the four covers a different kind of mismatch among connected devices:
        ''' firmware revision, device type, device variant, or firmware mixed with bootloader.
        ''' </summary>
        MIXED_FW_REVISION_CONNECTED = 101
        MIXED_DEVICE_TYPE_CONNECTED = 102
        MIXED_DEVICE_VARIANT_CONNECTED = 103
        MIXED_FW_BL_CONNECTED = 104
    End Enum

End Namespace

#End Region
