using System.ComponentModel;
using System.Runtime.CompilerServices;
using System.Xml.Serialization;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.Base.DataTypes     
  {
  /// <summary>
  /// The underlying type stays int because APP_VERSION_PATCHLEVEL (0x01000000) does not fit in a
  /// byte, while every other member does. The values are the identifiers the controller answers to,
  /// so a member can be renamed but not renumbered.
  /// </summary>
  [EditorBrowsable(EditorBrowsableState.Always)]
  public enum ECBIDData : int
    {
    APP_VERSION = 0x00,
    /// <summary>
    /// Only bit 24 is set, so the low byte is 0x00, the same as APP_VERSION. Any conversion to byte
    /// turns this member into APP_VERSION.
    /// </summary>
    APP_VERSION_PATCHLEVEL = 0x01000000,
    /// <summary>
    /// Members with this marker are skipped for XCPOnLINDevices. Unmarked members are read for
    /// every class.
    /// </summary>
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  OS_VERSION = 0x01,                      
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  BOOTLOADERVERSION = 0x02,          
    BOOTLOADER_CPU_INFO = 0x03,           
    CONFIG_VERSION = 0x04,      
    DIAG_VERSION = 0x05,                     
    /// <summary>
    /// This is a separate id from BOOTLOADERVERSION (0x02) despite the near-identical name. Only
    /// 0x02 is skipped for XCPOnLINDevices.
    /// </summary>
    BOOTLOADER_VERSION = 0x06,                           
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] GARROVIKPROTOCOL_VERSION = 0x07,                 
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CAS_VERSION = 0x08,                               
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] APP_SECRET_PATCH_LEVEL = 0x09,                   
    FACTORY_CONFIG_VERSION = 0x0A,                       
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] ADAPTIVE_CONFIG_VERION = 0x0B, 
    PRODUCTION_INFORMATION = 0x10,  
    MAX_AVAILABLE_LENGTH_FOR_GLOBAL_PARAM = 0x11,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] LENGTH_OF_LOCAL_PARAM = 0x12, 
    EE_IMAGE_METADATA_OFFSET_AND_LENGTH = 0x13, 
    EE_IMAGE_CONFIGBUILD = 0x14,                   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] EE_IMAGE_NUMBER_OF_PST_ENTRIES = 0x15, 
    EE_IMAGE_CUSTOMER_ID = 0x16,                           
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] EE_ACTIVE_PARAMETERSET_NUMBER = 0x17, 
    DISPLAYED_PRODUCT_NAME = 0x18,               
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] INTERNAL_PRODUCT_TYPE = 0x19,     
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] IU_CHARACTERISTIC_WORKING_TABLE = 0x1a,           
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] IU_CHARACTERISTIC_BACKUP_TABLE = 0x1b, 
    PARAMETRIZATION_USER_INFO = 0x1c,        
    PARAMETRIZATION_DATE_INFO = 0x1d,         
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] PCB_HARDWARE_REVISION = 0x1e,      
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] INTERNAL_PRODUCT_INFO = 0x1f,      
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_MOTOR_1 = 0x20,              
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_MOTOR_2 = 0x21,            
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_MOTOR_3 = 0x22,                         
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_REALTIME = 0x26,              
    /// <summary>
    /// Unlike the per-motor entries 0x20..0x22 and 0x28..0x2a, this member and
    /// CURRENTS_LIFETIME_MOTOR (0x2f) carry no marker, so they are also read from XCPOnLINDevices.
    /// </summary>
    CURRENTS_MOTOR = 0x27,                           
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_LIFETIME_MOTOR_1 = 0x28,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_LIFETIME_MOTOR_2 = 0x29,            
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] CURRENTS_LIFETIME_MOTOR_3 = 0x2a,
    CURRENTS_LIFETIME_MOTOR = 0x2f, 
    SYSTEM_STATE = 0x30,                         
    SYSTEM_NUMBER_OF_POWEROFFS = 0x31,                         
    SYSTEM_NUMBER_OF_POWERFAIL_ERRORS = 0x32,                      
    FAULT_ENTRY_LENGTH = 0x33,                  
    MAX_FAULT_LIST_ENTRIES = 0x34,                 
    CURRENT_NUMBER_OF_FAULTS = 0x35,             
    TOTAL_FAULTS_SINCE_CLEAR = 0x36,             
    OPERATION_TIME = 0x37,               
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVING_TIME = 0x38,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] RECTIFIER_TEMPERATURE = 0x39,
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  MOSFET_TEMP = 0x3A,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] POWER_VOLTAGE = 0x3B,       
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] NUM_OF_MOVES = 0x3c,                       
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] NUM_OF_DRIVE_ALIGNMENTS = 0x3d,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] LOW_TEMP_STATS = 0x3E,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] LAST_RESET_CAUSE = 0x3F,                         
    /// <summary>
    /// Entries 0x40 to 0x44 repeat the names of 0x38, 0x3A, 0x3c and 0x3d in longer form, but they
    /// are distinct ids. Of these, only MOSFET_TEMPERATURE keeps the XCPOnLINDevices marker.
    /// </summary>
    DRIVING_TIME_TOTAL = 0x40,            
    DRIVING_TIME_LASTRUN = 0x41,             
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  MOSFET_TEMPERATURE = 0x42,                         
    NUMBER_OF_MOVES = 0x43,                      
    NUMBER_OF_DRIVE_ALIGNMENTS = 0x44,          
    ACTUATOR_POSITION = 0x45,             
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  ACTUATOR_SPEED = 0x46,       
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  ENDSWITCH_LEVEL = 0x47,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  HALLSIGNAL_LEVEL = 0x48,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  PLUGDETECTIONPIN_LEVEL = 0x49,                   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  BATTERY_VOLTAGE = 0x4a,   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  EEPROM_PROCESSOR_BUG_NOT_ERASABLE_DATAFLASH = 0x4b,                         
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] HWTESTING_DIGIODRV_VALLONG = 0x4c,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  HWTESTING_LC_DATA_ANALOG_INPUT_5V_REFERENCE = 0x4d,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  INTERNAL_SYSTEM_ERRORS = 0x4e,              
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  EEPROM_TYPE = 0x4f,       
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DAQ_EVENT_LIST_3_TIME = 0x50,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DONGLE_CONNECTION_STATE = 0x51,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DONGLE_HEADER_VERSION = 0x52,                
    /// <summary>
    /// This marker names no device class, unlike every other marker in the list. Keep the empty
    /// argument list rather than copying a neighbour's.
    /// </summary>
    [IDDefaultIgnore()]  DONGLE_METADATABLOCK = 0x53,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  CB_DONGLE_PROGRAMMED = 0x54,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  CB_DONGLE_PROGRAMMING_TIME = 0x55,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DONGLE_SUPPORTED_HEADER_REVISION = 0x56,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] LOWER_SW_LIMIT = 0x60,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] UPPER_SW_LIMIT = 0x61,      
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  CONTAINER_SHELF_STOP = 0x62,           
    MEMOPOS_MFGROUP1 = 0x63,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] MEMOPOS_MFGROUP2 = 0x64,   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] MEMOPOS_MFGROUP3 = 0x65,           
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] MEMOPOS_MFGROUP4 = 0x66, 
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] MEMOPOS_MFGROUP5 = 0x67,   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] HANDSET_TYPE = 0x68,         
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DISPLAYED_POS_INFO = 0x69,       
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DISPLAYED_NUMBER_FORMAT = 0x6a,                
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DISPLAYED_ERROR = 0x6b,  
    ISP_CHANNEL_INFO = 0x6c,        
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] MOTGRP_ASSIGNMENT = 0x6d,        
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] OEM_INFORMATION = 0x6e,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DORTERIO_AND_LEGACY_HANDSET_SUPPORT = 0x6f,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] LAST_RELAY_CLICK_INFO = 0x70,   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] SMPS_TEMPERATURE_ADC = 0x71,   
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] HW_CALIBRATION_DATA_TABLE = 0x72,            
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] PRODUCT_VARIANT = 0x73,    
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] RAW_ADC = 0x74,           
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] GPIO_STATE = 0x75,                      
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVING_DATA = 0x76,     
    MAX_AVAILABLE_LENGTH_OF_FACTORY_PARAM = 0x77,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  MAX_AVAILABLE_LENGTH_OF_ADAPTIVE_PARAM = 0x78,
    /// <summary>
    /// From here on, entries carry two numbers for their variable-length fields. The pairs differ
    /// per entry (24,2 here, 4,1 or 3,2 below) and apply to that identifier only.
    /// </summary>
    [DynamicLengthFields(24, 2)]  NETWORK_NODE_ID = 0x79,  
    [DynamicLengthFields(12, 2)] APPLICATION_INFO_BLOCK_HINTS = 0x7A,                      
    /// <summary>
    /// FIRMWARE_IDENTITY sits among the variable-length entries but has no DynamicLengthFields
    /// marker.
    /// </summary>
    FIRMWARE_IDENTITY = 0x7B,  
    [DynamicLengthFields(4, 2)] MEMORY_DIAGNOSTICS_NONVOLATILE = 0x7C,              
    [DynamicLengthFields(4, 1)] [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] HANDSET_STATUS_INFO = 0x7D, 
    [DynamicLengthFields(3, 1)] [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] HANDSET_MENU_CONFIGURATION = 0x7E,                
    [DynamicLengthFields(2, 1)] [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] EXTERNAL_DEVICE_LIST = 0x7F,  
    [DynamicLengthFields(4, 1)] [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] BLE_PARAM_INFO = 0x80,  
    /// <summary>
    /// 0x81 and 0x83 have no member. A value read in that gap has no name here, and Enum.IsDefined
    /// returns false for it.
    /// </summary>
    [DynamicLengthFields(4, 2)] ACTUATOR_DIAG_TUNING = 0x82,  
    [DynamicLengthFields(4, 2)] PROTECTION_STATUS = 0x84,  
    [DynamicLengthFields(4, 2)] EXTENDED_BOOTLOADER_INFO = 0x85,  
    [DynamicLengthFields(4, 2)] ISP_COLLISION_STATISTICS = 0x86,  
    [DynamicLengthFields(3, 2)] ISP_COLLISION_DETECTION_CHANNEL_STATE = 0x87,  
    [DynamicLengthFields(3, 2)] ACTIVE_HOLDING_STATUS = 0x88,          
    [DynamicLengthFields(3, 2)] HALL_DATA_STATISTICS = 0x89,
    /// <summary>
    /// The drive-test block starts at 0xe0, after an unused range beginning at 0x8a. All entries
    /// from 0xe0 to 0xea are skipped for XCPOnLINDevices.
    /// </summary>
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_ACTIVE_ERROR = 0xe0,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_CURRENT = 0xe1,               
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_PWM = 0xe2,              
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_SPEED = 0xe3,             
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DRIVETEST_POSITION = 0xe4,                            
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DRIVETEST_ISP_CH1_SIGNAL = 0xe5,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_ISP_CH1_BORDERMAX = 0xe6,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_ISP_CH1_BORDERMIN = 0xe7,               
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DRIVETEST_ISP_CH2_SIGNAL = 0xe8,               
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)] DRIVETEST_ISP_CH2_BORDERMAX = 0xe9,  
    [IDDefaultIgnore(EDeviceClasses.XCPOnLINDevices)]  DRIVETEST_ISP_CH2_BORDERMIN = 0xea,
    }
  }
