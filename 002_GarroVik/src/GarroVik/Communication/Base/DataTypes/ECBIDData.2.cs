/*
 * Gives each ECBIDData identifier a fixed integer code, partly by explicit assignment and partly
 * by the C# rule that an unassigned member takes the previous value plus one. Inserting, deleting
 * or reordering a member without an initializer therefore renumbers every implicit member after
 * it, up to the next explicit value. Many members carry IDDefaultIgnore, most with
 * EDeviceClasses.XCPOnLINDevices. From NETWORK_NODE_ID onward, several also carry
 * DynamicLengthFields with two numeric arguments. The explicit values leave gaps in the numbering,
 * and no two members share a value.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes
{
    /// <summary>
    /// EditorBrowsableState.Always keeps the enum offered in editor completion lists.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum ECBIDData
    {
        /// <summary>
        /// As the first member with no initializer, APP_VERSION is 0.
        /// </summary>
        APP_VERSION,
        /// <summary>
        /// This value follows 0 only in declaration order; the underlying type is the default int,
        /// which holds 0x01000000 (16777216).
        /// </summary>
        APP_VERSION_PATCHLEVEL = 0x01000000, 
        /// <summary>
        /// The explicit 1 restarts the low range; without it OS_VERSION would be 0x01000001 and
        /// each implicit member after it would shift by the same amount. With it, BOOTLOADERVERSION
        /// is 2 and ADAPTIVE_CONFIG_VERION is 11.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        OS_VERSION = 1,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        BOOTLOADERVERSION,
        BOOTLOADER_CPU_INFO,
        CONFIG_VERSION,
        DIAG_VERSION,
        /// <summary>
        /// BOOTLOADER_VERSION is 6, a separate code from BOOTLOADERVERSION at 2, so the two names
        /// are not aliases.
        /// </summary>
        BOOTLOADER_VERSION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        GARROVIKPROTOCOL_VERSION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CAS_VERSION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        APP_SECRET_PATCH_LEVEL,
        FACTORY_CONFIG_VERSION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        ADAPTIVE_CONFIG_VERION,

        /// <summary>
        /// Jumps to 16, leaving 12 to 15 unassigned; counting then reaches INTERNAL_PRODUCT_INFO at
        /// 31, directly below the explicit CURRENTS_MOTOR_1 = 32.
        /// </summary>
        PRODUCTION_INFORMATION =    0x10,
        MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        LENGTH_OF_LOCAL_PARAM,

        EE_IMAGE_METADATA_OFFSET_AND_LENGTH,
        EE_IMAGE_CONFIGBUILD,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        EE_IMAGE_NUMBER_OF_PST_ENTRIES,
        EE_IMAGE_CUSTOMER_ID,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        EE_ACTIVE_PARAMETERSET_NUMBER,
        DISPLAYED_PRODUCT_NAME,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        INTERNAL_PRODUCT_TYPE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        IU_CHARACTERISTIC_WORKING_TABLE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        IU_CHARACTERISTIC_BACKUP_TABLE,
        PARAMETRIZATION_USER_INFO,
        PARAMETRIZATION_DATE_INFO,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        PCB_HARDWARE_REVISION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        INTERNAL_PRODUCT_INFO,
        /// <summary>
        /// The three motor entries take 32 to 34, and CURRENTS_REALTIME = 38 leaves 35 to 37
        /// unassigned.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_MOTOR_1 = 32,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_MOTOR_2,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_MOTOR_3,
        /// <summary>
        /// CURRENTS_REALTIME is 38 and CURRENTS_MOTOR 39, then the lifetime entries count 40 to 42.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_REALTIME = 38,
        CURRENTS_MOTOR,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_LIFETIME_MOTOR_1,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_LIFETIME_MOTOR_2,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CURRENTS_LIFETIME_MOTOR_3,
        /// <summary>
        /// Set to 47, leaving 43 to 46 unassigned; the implicit run from here reaches
        /// DONGLE_SUPPORTED_HEADER_REVISION at 86, e.g. SYSTEM_STATE is 48 and OPERATION_TIME is
        /// 55.
        /// </summary>
        CURRENTS_LIFETIME_MOTOR = 47,
        SYSTEM_STATE,
        SYSTEM_NUMBER_OF_POWEROFFS,
        SYSTEM_NUMBER_OF_POWERFAIL_ERRORS,
        FAULT_ENTRY_LENGTH,
        MAX_FAULT_LIST_ENTRIES,
        CURRENT_NUMBER_OF_FAULTS,
        TOTAL_FAULTS_SINCE_CLEAR,
        OPERATION_TIME,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVING_TIME,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        RECTIFIER_TEMPERATURE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MOSFET_TEMP,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        POWER_VOLTAGE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        NUM_OF_MOVES,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        NUM_OF_DRIVE_ALIGNMENTS,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        LOW_TEMP_STATS,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        LAST_RESET_CAUSE,
        DRIVING_TIME_TOTAL,
        DRIVING_TIME_LASTRUN,
        /// <summary>
        /// MOSFET_TEMPERATURE is 66 while MOSFET_TEMP is 58, and NUMBER_OF_MOVES (67) and
        /// NUMBER_OF_DRIVE_ALIGNMENTS (68) differ from NUM_OF_MOVES (60) and
        /// NUM_OF_DRIVE_ALIGNMENTS (61), so each pair is two distinct codes.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MOSFET_TEMPERATURE,
        NUMBER_OF_MOVES,
        NUMBER_OF_DRIVE_ALIGNMENTS,
        ACTUATOR_POSITION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        ACTUATOR_SPEED,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        ENDSWITCH_LEVEL,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HALLSIGNAL_LEVEL,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        PLUGDETECTIONPIN_LEVEL,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        BATTERY_VOLTAGE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HWTESTING_DIGIODRV_VALLONG,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HWTESTING_LC_DATA_ANALOG_INPUT_5V_REFERENCE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        INTERNAL_SYSTEM_ERRORS,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        EEPROM_TYPE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DAQ_EVENT_LIST_3_TIME,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DONGLE_CONNECTION_STATE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DONGLE_HEADER_VERSION,
        /// <summary>
        /// Unlike its neighbours, DONGLE_METADATABLOCK carries IDDefaultIgnore with no
        /// EDeviceClasses argument.
        /// </summary>
        [IDDefaultIgnore]
        DONGLE_METADATABLOCK,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CB_DONGLE_PROGRAMMED,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CB_DONGLE_PROGRAMMING_TIME,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DONGLE_SUPPORTED_HEADER_REVISION,
        /// <summary>
        /// Restarts at 0x60 (96), leaving 87 to 95 unassigned; counting continues to
        /// MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM at 120, e.g. MEMOPOS_MFGROUP1 is 99 and
        /// ISP_CHANNEL_INFO is 108.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        LOWER_SW_LIMIT = 0x60,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        UPPER_SW_LIMIT,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        CONTAINER_SHELF_STOP,
        MEMOPOS_MFGROUP1,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MEMOPOS_MFGROUP2,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MEMOPOS_MFGROUP3,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MEMOPOS_MFGROUP4,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MEMOPOS_MFGROUP5,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HANDSET_TYPE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DISPLAYED_POS_INFO,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DISPLAYED_NUMBER_FORMAT,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DISPLAYED_ERROR,

        ISP_CHANNEL_INFO,

        //LinFrames
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MOTGRP_ASSIGNMENT,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        OEM_INFORMATION,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DORTERIO_AND_LEGACY_HANDSET_SUPPORT,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        LAST_RELAY_CLICK_INFO,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        SMPS_TEMPERATURE_ADC,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HW_CALIBRATION_DATA_TABLE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        PRODUCT_VARIANT,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        RAW_ADC,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        GPIO_STATE,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVING_DATA,
        MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM,

        /// <summary>
        /// 121 equals what counting already gives after 120, so it pins NETWORK_NODE_ID and the
        /// members after it; adding a member above would duplicate 121, and removing one would
        /// leave 120 unassigned.
        /// </summary>
        [DynamicLengthFields(24, 0x02)]
        NETWORK_NODE_ID = 121,

        /// <summary>
        /// Attribute arguments are constant expressions, so 3 * 4 is passed as 12;
        /// APPLICATION_INFO_BLOCK_HINTS is 122, and FIRMWARE_IDENTITY, without DynamicLengthFields,
        /// is 123.
        /// </summary>
        [DynamicLengthFields(3 * 4, 0x02)]
        APPLICATION_INFO_BLOCK_HINTS, 
        FIRMWARE_IDENTITY,

        [DynamicLengthFields(4, 0x02)]
        MEMORY_DIAGNOSTICS_NONVOLATILE,
        /// <summary>
        /// From HANDSET_STATUS_INFO (125) to BLE_PARAM_INFO (128), the second DynamicLengthFields
        /// argument is 0x01 rather than 0x02.
        /// </summary>
        [DynamicLengthFields(4, 0x01)]
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HANDSET_STATUS_INFO,
        [DynamicLengthFields(3, 0x01)]
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        HANDSET_MENU_CONFIGURATION,
        [DynamicLengthFields(2, 0x01)]
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        EXTERNAL_DEVICE_LIST,
        [DynamicLengthFields(4, 0x01)]
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        BLE_PARAM_INFO,
        /// <summary>
        /// 0x82 is 130, skipping 129 after BLE_PARAM_INFO; PROTECTION_STATUS = 0x84 then skips 131,
        /// and the members after it count 133 to 137.
        /// </summary>
        [DynamicLengthFields(4, 0x02)]
        ACTUATOR_DIAG_TUNING = 0x82,
        [DynamicLengthFields(4, 0x02)]
        PROTECTION_STATUS = 0x84,
        [DynamicLengthFields(4, 0x02)]
        EXTENDED_BOOTLOADER_INFO,
        [DynamicLengthFields(4, 0x02)]
        ISP_COLLISION_STATISTICS,
        [DynamicLengthFields(3, 0x02)]
        ISP_COLLISION_DETECTION_CHANNEL_STATE,
        [DynamicLengthFields(3, 0x02)]
        ACTIVE_HOLDING_STATUS,
        [DynamicLengthFields(3, 0x02)]
        HALL_DATA_STATISTICS,

        //Linframes, Drive Test
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ACTIVE_ERROR = 0xe0,
        /// <summary>
        /// DRIVETEST_ACTIVE_ERROR above starts this block at 0xe0 (224), leaving 138 to 223
        /// unassigned; every drive test member has an explicit value, so reordering them keeps
        /// their codes.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_CURRENT = 0xe1,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_PWM = 0xe2,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_SPEED = 0xe3,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_POSITION = 0xe4,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ISP_CH1_SIGNAL = 0xe5,
        /// <summary>
        /// Switches from hex to decimal: 230 is 0xe6, continuing straight on from 0xe5, through 234
        /// (0xea) for DRIVETEST_ISP_CH2_BORDERMIN.
        /// </summary>
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ISP_CH1_BORDERMAX = 230,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ISP_CH1_BORDERMIN = 231,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ISP_CH2_SIGNAL = 232,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ISP_CH2_BORDERMAX = 233,
        [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]
        DRIVETEST_ISP_CH2_BORDERMIN = 234
    }
}
