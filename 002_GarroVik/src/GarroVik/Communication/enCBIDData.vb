' Names the data IDs that can be read from a control box. Most members have no explicit value, so
' each takes the previous value plus one, and a few explicit values start new blocks at 16, 32,
' 38, 47, 48, 96 and 224. The number is fixed by position, so inserting, removing or moving a
' member without a value renumbers every later member up to the next explicit one.
Namespace Garrovik.Communication

<System.ComponentModel.EditorBrowsableAttribute>
Public Enum enCBIDData
    ''' <summary>
    ''' The implicit run starts at 0, so APP_VERSION = 0, OS_VERSION = 1 and so on up to
    ''' ADAPTIVE_CONFIG_VERION = 11; values 12 to 15 have no member.
    ''' </summary>
    APP_VERSION                                             '1.0.6.9
    OS_VERSION                                              '1.0.6.9
    BOOTLOADERVERSION                                       '1.0.6.9
    BOOTLOADER_CPU_INFO                                     '1.0.6.9
    CONFIG_VERSION                                          '1.0.6.9
    DIAG_VERSION                                            '1.0.6.9
    BOOTLOADER_VERSION                                      '1.0.6.9
    GARROVIKPROTOCOL_VERSION                               '1.0.6.9
    CAS_VERSION                                             '1.0.6.9
    APP_SECRET_PATCH_LEVEL                                  '1.0.6.9
    FACTORY_CONFIG_VERSION                                  '1.0.6.9
    ADAPTIVE_CONFIG_VERION                                  '1.0.6.9
    ''' <summary>
    ''' The block from 16 to 31 is exactly full: INTERNAL_PRODUCT_INFO lands on 31. Adding one
    ''' implicit member anywhere here pushes INTERNAL_PRODUCT_INFO to 32, the same value as
    ''' CURRENTS_MOTOR_1. VB accepts duplicate enum values without error, so this would go
    ''' unnoticed.
    ''' </summary>
    PRODUCTION_INFORMATION = 16                             '1.0.6.9
    MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM                   '1.0.6.9
    LENGTH_OF_LOCAL_PARAM                                   '1.0.6.9
    EE_IMAGE_METADATA_OFFSET_AND_LENGTH                     '1.0.6.9
    EE_IMAGE_CONFIGBUILD                                    '1.0.6.9
    EE_IMAGE_NUMBER_OF_PST_ENTRIES                          '1.0.6.9
    EE_IMAGE_CUSTOMER_ID                                    '1.0.6.9
    EE_ACTIVE_PARAMETERSET_NUMBER                           '1.0.6.9
    DISPLAYED_PRODUCT_NAME                                  '1.0.6.9
    INTERNAL_PRODUCT_TYPE                                   '1.0.6.9
    IU_CHARACTERISTIC_WORKING_TABLE                         '1.0.6.9
    IU_CHARACTERISTIC_BACKUP_TABLE                          '1.0.6.9
    PARAMETRIZATION_USER_INFO                               '1.0.6.9
    PARAMETRIZATION_DATE_INFO                               '1.0.6.9
    PCB_HARDWARE_REVISION                                   '1.0.6.9
    INTERNAL_PRODUCT_INFO                                   '1.0.6.9
    ''' <summary>
    ''' CURRENTS_MOTOR_1 to CURRENTS_MOTOR_3 are 32 to 34, which leaves 35 to 37 free before the
    ''' explicit 38.
    ''' </summary>
    CURRENTS_MOTOR_1 = 32                                   '1.0.6.9
    CURRENTS_MOTOR_2                                        '1.0.6.9
    CURRENTS_MOTOR_3                                        '1.0.6.9
    ''' <summary>
    ''' CURRENTS_REALTIME = 38 and the following members run to CURRENTS_LIFETIME_MOTOR_3 = 42, so
    ''' up to four members can be added before the explicit 47.
    ''' </summary>
    CURRENTS_REALTIME = 38                                  '1.0.6.9
    CURRENTS_MOTOR                                          '1.0.6.9
    CURRENTS_LIFETIME_MOTOR_1                               '1.0.6.9
    CURRENTS_LIFETIME_MOTOR_2                               '1.0.6.9
    CURRENTS_LIFETIME_MOTOR_3                               '1.0.6.9
    CURRENTS_LIFETIME_MOTOR = 47                            '1.0.6.9
    ''' <summary>
    ''' From SYSTEM_STATE = 48 the implicit run ends with DONGLE_SUPPORTED_HEADER_REVISION = 86,
    ''' which leaves 87 to 95 free before LOWER_SW_LIMIT = 96.
    ''' </summary>
    SYSTEM_STATE = 48                                       '1.0.6.9
    SYSTEM_NUMBER_OF_POWEROFFS                              '1.0.6.9
    SYSTEM_NUMBER_OF_POWERFAIL_ERRORS                       '1.0.6.9
    FAULT_ENTRY_LENGTH                                      '1.0.6.9
    MAX_FAULT_LIST_ENTRIES                                  '1.0.6.9
    CURRENT_FAULT_ENTRY                                     '1.0.6.9
    TOTAL_FAULTS_SINCE_CLEAR                                '1.0.6.9
    OPERATION_TIME                                          '1.0.6.9
    DRIVING_TIME                                            '1.0.6.9
    RECTIFIER_TEMPERATURE                                   '1.0.6.9
    MOSFET_TEMP                                             '1.0.6.9
    POWER_VOLTAGE                                           '1.0.6.9
    NUM_OF_MOVES                                            '1.0.6.9
    NUM_OF_DRIVE_ALIGNMENTS                                 '1.0.6.9
    LOW_TEMP_STATS                                          '1.0.6.9
    LAST_RESET_CAUSE                                        '1.0.6.9
    DRIVING_TIME_TOTAL                                      '1.0.6.9
    DRIVING_TIME_LASTRUN                                    '1.0.6.9
    ''' <summary>
    ''' MOSFET_TEMPERATURE (66) is a different ID from MOSFET_TEMP (58). The same holds for
    ''' NUMBER_OF_MOVES (67) against NUM_OF_MOVES (60), and BOOTLOADER_VERSION (6) against
    ''' BOOTLOADERVERSION (2). Pick the member by value, not by the name that looks right.
    ''' </summary>
    MOSFET_TEMPERATURE                                      '1.0.6.9
    NUMBER_OF_MOVES                                         '1.0.6.9
    NUMBER_OF_DRIVE_ALIGNMENTS                              '1.0.6.9
    ACTUATOR_POSITION                                       '1.0.6.9
    ACTUATOR_SPEED                                          '1.0.6.9
    ENDSWITCH_LEVEL                                         '1.0.6.9
    HALLSIGNAL_LEVEL                                        '1.0.6.9
    PLUGDETECTIONPIN_LEVEL                                  '1.0.6.9
    BATTERY_VOLTAGE                                         '1.0.6.9
    EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH             '1.0.6.9
    HWTESTING_DIGIODRV_VALLONG                              '1.0.6.9
    HWTESTING_LC_DATA_ANALOG_INPUT_5V_REFERENCE             '1.0.6.9
    INTERNAL_SYSTEM_ERRORS                                  '1.0.6.9
    EEPROM_TYPE                                             '1.0.6.9
    DAQ_EVENT_LIST_3_TIME                                   '1.0.6.9
    DONGLE_CONNECTION_STATE                                 '1.0.6.9
    DONGLE_HEADER_VERSION                                   '1.0.6.9
    ''' <summary>
    ''' DONGLE_METADATABLOCK is 83 and is the only member from 0 to 234 marked IDDefaultIgnore. Its
    ''' attribute moves with it, and it still takes up a number in the implicit run.
    ''' </summary>
    <Base.DataTypes.IDDefaultIgnore()>
    DONGLE_METADATABLOCK                                    '1.0.6.9
    CB_DONGLE_PROGRAMMED                                    '1.0.6.9
    CB_DONGLE_PROGRAMMING_TIME                              '1.0.6.9
    DONGLE_SUPPORTED_HEADER_REVISION
    ''' <summary>
    ''' This run fills 96 up to EXTERNAL_DEVICE_LIST = 127, and there are no explicit values again
    ''' until 224, so new members can be appended after 127.
    ''' </summary>
    LOWER_SW_LIMIT = 96                                     '1.0.6.9
    UPPER_SW_LIMIT                                          '1.0.6.9
    CONTAINER_SHELF_STOP                                    '1.0.6.9
    MEMOPOS_MFGROUP1                                        '1.0.6.9
    MEMOPOS_MFGROUP2                                        '1.0.6.9
    MEMOPOS_MFGROUP3                                        '1.0.6.9 
    MEMOPOS_MFGROUP4                                        '1.0.6.9 
    MEMOPOS_MFGROUP5                                        '1.0.6.9 
    HANDSET_TYPE                                            '1.0.6.9 
    DISPLAYED_POS_INFO                                      '1.0.6.9
    DISPLAYED_NUMBER_FORMAT                                 '1.0.6.9
    DISPLAYED_ERROR                                         '1.0.6.9
    ISP_CHANNEL_INFO                                        '1.0.6.9
    MOTGRP_ASSIGNMENT                                       '1.0.6.9
    OEM_INFORMATION                                         '1.0.6.9
    DORTERIO_AND_LEGACY_HANDSET_SUPPORT                          '1.0.6.9
    LAST_RELAY_CLICK_INFO                                   '1.0.6.9
    SMPS_TEMPERATURE_ADC                                    '1.0.6.9   
    HW_CALIBRATION_DATA_TABLE                               '1.0.6.9
    PRODUCT_VARIANT                                         '1.0.6.9
    RAW_ADC                                                 '1.0.6.9
    GPIO_STATE                                              '1.0.6.9
    DRIVING_DATA                                            '1.0.6.9
    MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM                   '1.0.7.6
    MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM                  '1.0.7.9
    ''' <summary>
    ''' NETWORK_NODE_ID = 121. When a member with DynamicLengthFieldsAttribute is moved, its
    ''' arguments must move with it, because they belong to that member and differ from one member
    ''' to the next.
    ''' </summary>
    <Base.DataTypes.DynamicLengthFieldsAttribute(24, 2)>
    NETWORK_NODE_ID                                         '1.0.8.4
    <Base.DataTypes.DynamicLengthFieldsAttribute(12, 2)>
    APPLICATION_INFO_BLOCK_HINTS                            '1.0.9.0
    FIRMWARE_IDENTITY                                       '1.3.1.0
    <Base.DataTypes.DynamicLengthFieldsAttribute(4, 2)>
    MEMORY_DIAGNOSTICS_NONVOLATILE                          '1.3.1.4
    <Base.DataTypes.DynamicLengthFieldsAttribute(4, 1)>
    HANDSET_STATUS_INFO                                     '1.3.1.4
    <Base.DataTypes.DynamicLengthFieldsAttribute(3, 1)>
    HANDSET_MENU_CONFIGURATION                              '1.3.1.13
    <Base.DataTypes.DynamicLengthFieldsAttribute(2, 1)>
    EXTERNAL_DEVICE_LIST                                    '1.3.1.21, obsolete with 1.3.4.4
    ''' <summary>
    ''' DRIVETEST_ACTIVE_ERROR = 224 and the run ends at DRIVETEST_ISP_CH2_BORDERMIN = 234, so a
    ''' member appended there without a value becomes 235.
    ''' </summary>
    DRIVETEST_ACTIVE_ERROR = 224                            '1.0.6.9
    DRIVETEST_CURRENT                                       '1.0.6.9
    DRIVETEST_PWM                                           '1.0.6.9
    DRIVETEST_SPEED                                         '1.0.6.9
    DRIVETEST_POSITION                                      '1.0.6.9
    DRIVETEST_ISP_CH1_SIGNAL                                '1.0.6.9
    DRIVETEST_ISP_CH1_BORDERMAX                             '1.0.6.9
    DRIVETEST_ISP_CH1_BORDERMIN                             '1.0.6.9 
    DRIVETEST_ISP_CH2_SIGNAL                                '1.0.6.9
    DRIVETEST_ISP_CH2_BORDERMAX                             '1.0.6.9
    DRIVETEST_ISP_CH2_BORDERMIN                             '1.0.6.9
    ''' <summary>Names 012 (GarroVik.Core) reads; not in any 002 source, so the values are chosen above the
    ''' ID range and carry no device meaning; IDDefaultIgnore keeps them out of the ID reads.</summary>
    <Base.DataTypes.IDDefaultIgnore()> Undefined = 9130
    ''' <summary>
    ''' Each of these four has an explicit value, and they are not listed in numeric order. A member
    ''' appended after Device_LoggedFaultsSinceClear without a value would become 9108 and clash
    ''' with Device_OperationTimeInSeconds, so any new member there needs its own explicit value.
    ''' </summary>
    <Base.DataTypes.IDDefaultIgnore()> HWIdentNr = 9115
    <Base.DataTypes.IDDefaultIgnore()> Device_OperationTimeInSeconds = 9108
    <Base.DataTypes.IDDefaultIgnore()> Device_LoggedFaultsSinceClear = 9107
End Enum
End Namespace
