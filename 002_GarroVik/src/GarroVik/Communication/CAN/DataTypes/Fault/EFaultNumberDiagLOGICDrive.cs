/*
 * Lists the detailed LOGICDrive diagnosis fault numbers as ints. NONE (-2) and NOT_DEFINED (-1)
 * come first, codes from 0x01 to 0xA8 follow with gaps, and a block from 28672 holds further
 * names. Each trailing comment gives the label of the matching EVisibleFaultsLOGICDrive entry, for
 * example C055 for its "C 55". Many names also appear in EFaultGroupNumberDiagLOGICDrive with
 * other numbers, so converting between the two enums must go by name. The default of this enum is
 * 0, which has no name, so an unset field is neither NONE nor NOT_DEFINED.
 */
#pragma warning disable 1591
namespace GarroVik.Communication.CAN.DataTypes.Fault
{
    /// <summary>
    /// Definition of additional detailed FaultNumber for LOGICDrive DIAG
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EFaultNumberDiagLOGICDrive : int
    {
        //special Fault-State if no Fault occurs, used in Shell after reset (useful for the Database)
        NONE = -2,

        //not known error, useful to recognize in Shell that a Faultnumber is not_defined
        NOT_DEFINED = -1,

        //known Fault-definitions, DO NOT MODIFY IDs as they are also used in external documents!
        FLT_OVERSPEED = 0x01,								   //<== INT!")
        /// <summary>
        /// FLT_ANY_SLAVE_HOT shares its COOL/HOT label with FLT_MOTOR_OVERCURRENT (0x91);
        /// EVisibleFaultsLOGICDrive lists both under FLT_VIS_HOT = 1000.
        /// </summary>
        FLT_ANY_SLAVE_HOT = 0x02,                              //<== COOL/HOT
        FLT_CURRENT_OFFSET_ERROR = 0x03,                       //<== INT
        /// <summary>
        /// Codes 0x04 to 0x07 are the connection faults that EVisibleFaultsLOGICDrive lists under
        /// FLT_VIS_CON (" Con").
        /// </summary>
        FLT_SLAVE_LOST = 0x04,                                 //<== CON
        FLT_MASTER_LOST = 0x05,                                //<== CON
        FLT_ANY_SLAVE_ERROR = 0x06,                            //<== CON
        FLT_BUSOFF_ERROR = 0x07,                               //<== CON
        /// <summary>
        /// Numbering jumps from 0x07 to 0x0C. A device number from 0x08 to 0x0B casts to an unnamed
        /// value: Enum.IsDefined returns false and ToString yields only digits, for example "9".
        /// </summary>
        FLT_ENABLE_TIMEOUT_ERROR = 0x0C,                       //<== INT!")
        FLT_LOW_MOTOR_SUPPLY_VOLTAGE_ERROR = 0x0D,             //<== SPLY UVD
        FLT_I2T_ERROR = 0x0E,                                  //<== I2t (Drive Overload)
        FLT_RUNTIME_ERROR1 = 0x0F,                             //<== Internal DataErr
        FLT_RUNTIME_ERROR2 = 0x10,                             //<== Internal TimeErr
        /// <summary>
        /// The group enum gives FLT_LOW_VOLTAGE_ERROR the number 0x0C, while this enum uses 0x11.
        /// </summary>
        FLT_LOW_VOLTAGE_ERROR = 0x11,                          //<== HSBUS Undervoltage
        FLT_DATA_IMAGE_LOST = 0x12,                            //<== Image Invalid
        FLT_RUNTIME_ERROR3 = 0x13,                             //<== Internal Stack Fault
        FLT_POWER_SUPPLY_COM_ERROR = 0x14,                     //<== SMART Bus Error!")
        FLT_POWER_SUPPLY_OVERLOAD = 0x15,                      //<== SPLY Overload
        FLT_POSITION_DIFFERENCE_ERROR = 0x16,                  //<== POSDIFF
        FLT_DRIVING_RANGE_OVERRUN = 0x17,                      //<== Range Overrun
        FLT_BLOCK_LEFT_ERROR = 0x18,                           //<== TPS Blockleft
        FLT_COLLISION_DETECTED = 0x19,                         //<== ISP!"),
        FLT_POWER_SUPPLY_MISMATCH = 0x1A,                      //<== C063 Topology
        FLT_POWER_SUPPLY_HSBUS_ERROR = 0x1B,                   //<== HSBUS Error
        FLT_SYSTEM_ERROR1 = 0x1C,                              //<== Internal Sys and HW error
        /// <summary>
        /// Both parameter faults carry the PAr label, shown as FLT_VIS_PAR = 1001; the group enum
        /// joins them into FLT_PARAMETER_ERROR = 0x15.
        /// </summary>
        FLT_FACTORY_PARA_ERROR = 0x1D,                         //<== PAr!"),
        FLT_APPLICATION_PARA_ERROR = 0x1E,                     //<== PAr!"),
        /// <summary>
        /// 0x1F has no name; the list continues at 0x20.
        /// </summary>
        FLT_POSITION_ALIGNMENT_ERROR = 0x20,                   //<== C055
        FLT_BUS_ID_COLLISION = 0x21,                           //<== HS Bus
        FLT_WEDDING_SEQUENCE_ERROR = 0x22,                     //<== Wedding
        FLT_POWER_SUPPLY_CHANGE_ERROR = 0x23,                  //<== SPLY
        FLT_POWER_SUPPLY_DUMB_BENCH_ERROR = 0x25,              //<== SPLY
        FLT_POWER_SUPPLY_MULTI_BENCH_ERROR = 0x26,             //<== SPLY
        FLT_POWER_SUPPLY_MULTI_ERROR = 0x27,                   //<== SPLY
        FLT_POSITION_INVALID_ERROR = 0x28,                     //<== C040
        FLT_MISSING_ALIGNMENT_ERROR = 0x29,                    //<== C055
        /// <summary>
        /// 0x2A and 0x2B are unused; the store and cyclic verify faults both map to the single
        /// group value FLT_VERIFY_ERROR = 0x1C.
        /// </summary>
        FLT_STORE_VERIFY_ERROR = 0x2C,                         //<== INT!")
        FLT_CYCLIC_VERIFY_ERROR = 0x2D,                        //<== INT!")
        FLT_RUNAWAY_ERROR = 0x2E,                              //<== INT!")
        FLT_WATCHDOG_ERROR = 0x2F,                             //<== INT!")
        FLT_DOWNLOAD_IN_PROGRESS_ERROR = 0x30,                 //<== BUSY!")
        FLT_TAKE_POSITION_LOST = 0x31,                         //<== INT!")
        /// <summary>
        /// The ramp and quick simulated faults have separate numbers here but share
        /// FLT_SIMULATED_ERROR = 0x21 in the group enum.
        /// </summary>
        FLT_SIMULATED_RAMP_ERROR = 0x32,                       //<== INT!")
        FLT_SIMULATED_QUICK_ERROR = 0x33,                      //<== INT!")

        /// <summary>
        /// Numbering resumes at 0x42 after 0x33, so 0x34 to 0x41 have no name.
        /// </summary>
        FLT_HOTPLUG_ERROR = 0x42,                              //<== C 066")
        FLT_STRAIN_GAUGE_ERROR = 0x46,                         //<== C070
        FLT_CD_SETUP_ERROR = 0x47,                             //<== C069
        FLT_KB_REFERENCE_MOVEMENT_ERROR = 0x48,                //<== C069
        FLT_KB_REFERENCE_MINDISTANCE_ERROR = 0x49,             //<== C069

        FLT_GEAR_OVERLOAD_ERROR = 0x4B,                        //<== INT!")
        FLT_WEDDING_MOTORCOUNT_ERROR = 0x50,                   //<== C080
        /// <summary>
        /// 0x5a is the same value as 0x5A; both wedding faults are shown as FLT_VIS_WEDDING, "C
        /// 80".
        /// </summary>
        FLT_WEDDING_INCOMPATIBLE_ERROR = 0x5a,                 //<== C080
        FLT_MOTION_TIMEOUT = 0x6E,                             //<== Motion Timeout

        /// <summary>
        /// An int cast between the two enums goes wrong here: the group FLT_MOTOR_OVERCURRENT is
        /// 0x01, and (EFaultNumberDiagLOGICDrive)0x01 is FLT_OVERSPEED, not this 0x91.
        /// </summary>
        FLT_MOTOR_OVERCURRENT = 0x91,                          //<== COOL/HOT
        FLT_POWER_SUPPLY_COPY_ERROR = 0xA4,                    //<== C064
        FLT_POWER_SUPPLY_SELV_ERROR = 0xA7,                    //<== C067
        /// <summary>
        /// FLT_POWER_SUPPLY_OVERCURRENT (0xA8) is the highest device code; the names below start
        /// far above it, so no device code shares a value with them.
        /// </summary>
        FLT_POWER_SUPPLY_OVERCURRENT = 0xA8, //<== C068

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        ADDITIONAL_INFO = 28672,
        /// <summary>
        /// From 28672 (0x7000), each name is one higher than the one before. The group enum has the
        /// same names but lacks ADDITIONAL_INFO and the numbered variants, so the numbers drift
        /// apart: ASSEMBLY_LOSS_DECREMENT is 28675 here but 28673 there.
        /// </summary>
        ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE = 28673,
        ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE_2 = 28674,
        ASSEMBLY_LOSS_DECREMENT = 28675,
        ASSEMBLY_LOSS_INCREMENT = 28676,
        ASSEMBLY_LOSS_RESET = 28677,
        ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND = 28678,
        ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND_2 = 28679,
        ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND_3 = 28680,
        CALIBATION_COUNTER_IS_TOO_HIGH = 28681,
        CONTROL_WORD_POSITION_PROTECTED_IGNORED = 28682,
        CONTROL_WORD_REALIGNMENT_IGNORED = 28683,
        CONTROL_WORD_SET_TIMER_EXPIRED = 28684,
        CONTROL_WORD_SET_TIMER_EXPIRED_2 = 28685,
        CONTROL_WORD_START_DRIVE_IGNORED = 28686,
        CONTROL_WORD_START_DRIVE_IGNORED_2 = 28687,
        CONTROL_WORD_START_DRIVE_IGNORED_3 = 28688,
        CONTROL_WORD_START_DRIVE_IGNORED_4 = 28689,
        CONTROL_WORD_START_DRIVE_IGNORED_5 = 28690,
        CONTROL_WORD_START_DRIVE_IGNORED_6 = 28691,
        CONTROL_WORD_START_DRIVE_IGNORED_7 = 28692,
        CONTROL_WORD_START_DRIVE_IGNORED_8 = 28693,
        DRIVE_OPERABILITY_ERROR = 28694,
        DRIVE_OPERABILITY_ERROR_2 = 28695,
        DRIVE_OPERABILITY_ERROR_INCREMENT = 28696,
        DRIVE_OPERABILITY_ERROR_SKIP_FAULTY_COMMAND = 28697,
        DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED = 28698,
        DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED_2 = 28699,
        /// <summary>
        /// EMERGENCY_STOP is 28700 here and 28686 in the group enum.
        /// </summary>
        EMERGENCY_STOP = 28700,
        EVALUATE_LOST_TELEGRAMS = 28701,
        FINAL_DRIVE_ALERT_MODE_ACTIVATED = 28702,
        FINAL_DRIVE_ALERT_MODE_DEACTIVATED = 28703,
        HANDLING_UNIT_LEVEL_BEGIN = 28704,
        HANDLING_UNIT_LEVEL_DECREMENT = 28705,
        HANDLING_UNIT_LEVEL_INCREMENT = 28706,
        HANDLING_UNIT_LEVEL_RESET = 28707,
        MAGNET_BACK_PANEL_MALFUNCTION = 28708,
        MAGNET_FRONT_PANEL_MALFUNCTION = 28709,
        PROCEED_TO_OPERATIONAL_DISABLE = 28710,
        PROCEED_TO_OPERATIONAL_DISABLE_2 = 28711,
        PROCEED_TO_READY_TO_OPERATE_DISABLE = 28712,
        READY_SIGNAL_MISSING = 28713,
        REALIGNMENT_OUT_OF_RANGE_MOVE_IGNORED = 28714,
        REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND = 28715,
        REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND_2 = 28716,
        RECOVERY_EXECUTE_LOST_COMMANDS = 28717,
        /// <summary>
        /// RESERVED has no counterpart by name in the group enum, so Enum.TryParse of this name
        /// into that enum returns false.
        /// </summary>
        RESERVED = 28718,
        S7CAN_CHANNEL_INCONSISTENT_ADDRESSES = 28719,
        S7CAN_INTERFACE_LONG_OPERATION_TIME = 28720,
        S7CAN_INTERFACE_NODESTATE_NOT_OPERATIONAL = 28721,
        SHORTCUT_OR_DEFECTIVE_ASSEMBLY_IS_APPARENT = 28722,
        SHORT_CIRCUIT_GET_LATCH_STATE = 28723,
        SHORT_CIRCUIT_IN_SENSOR_CABLE = 28724,
        SHORT_CIRCUIT_IN_SENSOR_CABLE_2 = 28725,
        SHORT_CIRCUIT_SWITCH_OFF = 28726,
        STOP_TO_READY_TO_OPERATE_DISABLE = 28727,
        WITHOUT_MESSAGES_MESSAGE_BUFFER_NOT_FREE = 28728,
        /// <summary>
        /// The last value, 28729, closes a run of 58 consecutive numbers starting at 28672.
        /// </summary>
        WITHOUT_MESSAGES_TRANSMIT_INDEX_INVALID = 28729,
    }
}
#pragma warning restore 1591
