namespace GarroVik.Communication.CAN.DataTypes.Fault
{
    /// <summary>
    /// Definition of FaultGroupNumber for LOGICDrive DIAG
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EFaultGroupNumberDiagLOGICDrive : int
    {
        /// <summary>
        /// Group numbers follow the firmware fault masks named on each line; 0x00 is the internal
        /// group with no mask.
        /// </summary>
        CTINTERNAL = 0x00,
        FLT_MOTOR_OVERCURRENT = 0x01,             //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_OVERCURRENT
        FLT_OVERSPEED = 0x02,                     //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_OVERSPEED
        FLT_ANY_SLAVE_HOT = 0x03,                 //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SLAVE_HOT
        FLT_OFFSET_ERROR = 0x04,                  //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_OFFSETERROR
        FLT_COMLOST = 0x05,                       //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_COMLOST
        FLT_ANY_SLAVE_ERROR = 0x06,               //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SLAVE
        FLT_BUS_ERROR = 0x07,                     //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_BUS_ERROR
        FLT_POWER_SUPPLY = 0x08,                  //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SPLY_ERROR
        FLT_I2T_ERROR = 0x09,                     //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_I2T_ERROR
        FLT_RUNTIME_ERRORX = 0x0A,                //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_RUNTIME_ERRORx
        FLT_ENABLE_TIMEOUT_ERROR = 0x0B,          //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_TIMEOUT_ERROR
        FLT_LOW_VOLTAGE_ERROR = 0x0C,             //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_LOW_MOTOR_VOLTAGE
        FLT_DATA_IMAGE_LOST = 0x0D,               //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_IMAGE_LOST
        FLT_POWER_SUPPLY_OVERLOAD = 0x0E,         //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SPLY_OVERLOAD
        FLT_POSITION_DIFFERENCE_ERROR = 0x0F,     //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_POSDIFF
        FLT_BLOCK_LEFT_ERROR = 0x10,              //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_BLOCK_LEFT
        FLT_DRIVING_RANGE_OVERRUN = 0x11,         //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_RANGE_OVERRUN
        FLT_STRAIN_GAUGE_ERROR = 0x12,            //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_STRAINGAUGE_ERROR
        FLT_COLLISION_DETECTED = 0x13,            //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_COLLISION
        FLT_SYSTEM_ERRORX = 0x14,                 //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SYSTEM_ERRORx
        FLT_PARAMETER_ERROR = 0x15,               //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_PARAMETER_ERROR
        /// <summary>
        /// This entry names the same mask as FLT_WEDDING_SEQUENCE_ERROR below, so two group numbers
        /// trace back to one mask name.
        /// </summary>
        FLT_POSITION_ALIGNMENT_ERROR = 0x16,      //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_WEDDING_SEQUENCE_ERROR
        FLT_WEDDING_SEQUENCE_ERROR = 0x17,        //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_WEDDING_SEQUENCE_ERROR
        FLT_POWER_SUPPLY_SELV_ERROR = 0x18,       //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SPLY_SELV_ERROR
        FLT_POWER_SUPPLY_OVERCURRENT = 0x19,      //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SPLY_OVERCURRENT
        FLT_POSITION_INVALID_ERROR = 0x1A,        //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_POSITION_INVALID_ERROR
        FLT_MISSING_ALIGNMENT_ERROR = 0x1B,       //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_MISSING_ALIGNMENT_ERROR
        FLT_VERIFY_ERROR = 0x1C,                  //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_VERIFY_ERROR
        FLT_RUNAWAY_ERROR = 0x1D,                 //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_RUNAWAY_ERROR
        FLT_WATCHDOG_ERROR = 0x1E,                //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_WATCHDOG_ERROR
        FLT_DOWNLOAD_IN_PROGRESS_ERROR = 0x1F,    //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_DOWNLOAD_IN_PROGRESS_ERROR
        FLT_TAKE_POSITION_LOST = 0x20,            //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_TAKE_POSITION_LOST
        FLT_SIMULATED_ERROR = 0x21,               //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_SIMULATED_ERROR
        FLT_KB_REFERENCE_MOVEMENT_ERROR = 0x22,   //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_KB_REFERENCE_MOVEMENT_ERROR
        FLT_HOTPLUG_ERROR = 0x23,                 //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_HOTPLUG_ERROR
        FLT_GEAR_OVERLOAD_ERROR = 0x24,           //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_GEAR_OVERLOAD_ERROR
        FLT_CD_SETUP_ERROR = 0x25,				  //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_CD_SETUP_ERROR
        FLT_WEDDING_MOTORCOUNT_ERROR = 0x26,	  //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_WEDDING_MOTORCOUNT_ERROR
        FLT_WEDDING_INCOMPATIBLE_ERROR = 0x27,    //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_WEDDING_INCOMPATIBLE_ERROR
        FLT_MOTION_TIMEOUT = 0x28, //from liblogiclibEvent.cpp file, case LIBFAULT_MASK_MOTION_TIMEOUT

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        ASSEMBLY_LOSS_CONTINUE_WITH_MOVABLE = 28672,
        ASSEMBLY_LOSS_DECREMENT = 28673,
        ASSEMBLY_LOSS_INCREMENT = 28674,
        ASSEMBLY_LOSS_RESET = 28675,
        ASSEMBLY_LOSS_SKIP_FAULTY_COMMAND = 28676,
        CALIBATION_COUNTER_IS_TOO_HIGH = 28677,
        CONTROL_WORD_POSITION_PROTECTED_IGNORED = 28678,
        CONTROL_WORD_REALIGNMENT_IGNORED = 28679,
        CONTROL_WORD_SET_TIMER_EXPIRED = 28680,
        CONTROL_WORD_START_DRIVE_IGNORED = 28681,
        DRIVE_OPERABILITY_ERROR = 28682,
        DRIVE_OPERABILITY_ERROR_INCREMENT = 28683,
        DRIVE_OPERABILITY_ERROR_SKIP_FAULTY_COMMAND = 28684,
        DRIVE_OPERABILITY_ERROR_THIS_DIRECTION_DISABLED = 28685,
        EMERGENCY_STOP = 28686,
        EVALUATE_LOST_TELEGRAMS = 28687,
        FINAL_DRIVE_ALERT_MODE_ACTIVATED = 28688,
        FINAL_DRIVE_ALERT_MODE_DEACTIVATED = 28689,
        HANDLING_UNIT_LEVEL_BEGIN = 28690,
        HANDLING_UNIT_LEVEL_DECREMENT = 28691,
        HANDLING_UNIT_LEVEL_INCREMENT = 28692,
        HANDLING_UNIT_LEVEL_RESET = 28693,
        MAGNET_BACK_PANEL_MALFUNCTION = 28694,
        MAGNET_FRONT_PANEL_MALFUNCTION = 28695,
        NONE = 28696,
        PROCEED_TO_OPERATIONAL_DISABLE = 28697,
        PROCEED_TO_READY_TO_OPERATE_DISABLE = 28698,
        READY_SIGNAL_MISSING = 28699,
        REALIGNMENT_OUT_OF_RANGE_MOVE_IGNORED = 28700,
        REALIGNMENT_OUT_OF_RANGE_SKIP_FAULTY_COMMAND = 28701,
        RECOVERY_EXECUTE_LOST_COMMANDS = 28702,
        S7CAN_CHANNEL_INCONSISTENT_ADDRESSES = 28703,
        S7CAN_INTERFACE_LONG_OPERATION_TIME = 28704,
        S7CAN_INTERFACE_NODESTATE_NOT_OPERATIONAL = 28705,
        SHORTCUT_OR_DEFECTIVE_ASSEMBLY_IS_APPARENT = 28706,
        SHORT_CIRCUIT_GET_LATCH_STATE = 28707,
        SHORT_CIRCUIT_IN_SENSOR_CABLE = 28708,
        SHORT_CIRCUIT_SWITCH_OFF = 28709,
        STOP_TO_READY_TO_OPERATE_DISABLE = 28710,
        WITHOUT_MESSAGES_MESSAGE_BUFFER_NOT_FREE = 28711,
        WITHOUT_MESSAGES_TRANSMIT_INDEX_INVALID = 28712,
    } //EFaultGroupNumberDiag

    /// <summary>
    /// definition of additional Fault number only for output of OTHER in CAN-Control GUI
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EVisibleFaultsLOGICDrive
    {
        /// <summary>
        /// Values at 1000 and above are outside the two-digit C-code range used below, so they
        /// cannot clash with a displayed C number.
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("cool/hot")]
        FLT_VIS_HOT = 1000,        //0x03E8 FLT_ANY_SLAVE_HOT, FLT_MOTOR_OVERCURRENT

        /// <summary>
        /// The trailing comments on each member list the detailed fault numbers that map to this
        /// visible fault.
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" PAr")]
        FLT_VIS_PAR = 1001,        //0x03E9 FLT_PARAMETER_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("SPLY")]
        FLT_VIS_SPLY_UNDERVOLTAGE = 1002,      //0x03EA FLT_LOW_MOTOR_SUPPLY_VOLTAGE_ERROR, FLT_POWER_SUPPLY_OVERLOAD, FLT_POWER_SUPPLY_COM_ERROR, 
        //			FLT_POWER_SUPPLY_HSBUS_ERROR, FLT_FACTORY_PARA_ERROR, FLT_POWER_SUPPLY_CHANGE_ERROR, FLT_POWER_SUPPLY_DUMB_BENCH_ERROR,
        //			FLT_POWER_SUPPLY_MULTI_BENCH_ERROR, FLT_POWER_SUPPLY_MULTI_ERROR, FLT_POWER_SUPPLY_COPY_ERROR, 
        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 67")]
        FLT_VIS_SPLY_OVERVOLTAGE = 67,  //FLT_POWER_SUPPLY_SELV_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 63")]
        FLT_VIS_SPLY_TOPOLOGY = 63, //FLT_POWER_SUPPLY_MISMATCH

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 64")]
        FLT_VIS_SPLY_COPYPROT = 64, //FLT_POWER_SUPPLY_COPY_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 66")]
        FLT_VIS_HOTPLUG = 66,       //FLT_HOTPLUG_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 80")]
        FLT_VIS_WEDDING = 80,       //FLT_WEDDING_MOTORCOUNT_ERROR, FLT_WEDDING_INCOMPATIBLE_ERROR, 

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" Con")]
        FLT_VIS_CON = 1003,        //0x03EB FLT_ANY_SLAVE_ERROR, FLT_BUS_ERROR, FLT_COMLOST, FLT_SLAVE_LOST, FLT_MASTER_LOST, 
        //			FLT_POWER_SUPPLY_COM_ERROR, FLT_POWER_SUPPLY_HSBUS_ERROR, FLT_BUS_ID_COLLISION

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" buSY")]
        FLT_VIS_BUSY = 1004,      //0x03EC FLT_DOWNLOAD_IN_PROGRESS_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" ISP")]
        FLT_VIS_ISP = 1005,        //0x03ED FLT_COLLISION_DETECTED

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 70")]
        FLT_VIS_ANTIPINCH = 70,     //FLT_STRAIN_GAUGE_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 10")]
        FLT_VIS_MOTION_TIMEOUT = 10,//FLT_MOTION_TIMEOUT

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 15")]
        FLT_VIS_MOTSAFETY_SPEED = 15,//FLT_OVERSPEED

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 40")]
        FLT_VIS_POSITION_INVALID = 40,//FLT_POSITION_INVALID_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 45")]
        FLT_VIS_MOTSAFETY_CURRENT = 45,//FLT_I2T_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 55")]
        FLT_VIS_MOTSAFETY_POSITION = 55,//FLT_POSITION_DIFFERENCE_ERROR, FLT_POSITION_ALIGNMENT_ERROR, FLT_MISSING_ALIGNMENT_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 68")]
        FLT_VIS_SPLY_OVERCURRENT = 68,//FLT_POWER_SUPPLY_OVERCURRENT

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute("C 69")]
        FLT_VIS_KB_REF = 69, //FLT_KB_REFERENCE_MOVEMENT_ERROR, FLT_KB_REFERENCE_MINDISTANCE_ERROR

        /// <summary>
        /// Several members share the text " Int" but keep distinct values, so the display text
        /// alone does not identify the member.
        /// </summary>
        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" Int")]
        FLT_VIS_INT = 1006,        //0x03EE FLT_CURRENT_OFFSET_ERROR, FLT_OFFSET_ERROR, FLT_RUNTIME_ERROR1, 
        //			FLT_RUNTIME_ERROR2, FLT_RUNTIME_ERROR3, FLT_DATA_IMAGE_LOST, FLT_SYSTEM_ERROR1, FLT_KB_REFERENCE_MINDISTANCE_ERROR, 
        //			FLT_CD_SETUP_ERROR, FLT_GEAR_OVERLOAD_ERROR, FLT_KB_REFERENCE_MOVEMENT_ERROR, FLT_CYCLIC_VERIFY_ERROR, FLT_STORE_VERIFY_ERROR,
        //			FLT_RUNAWAY_ERROR, FLT_SIMULATED_QUICK_ERROR, FLT_SIMULATED_RAMP_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" Int")]
        FLT_VIS_DRIVING_RANGE_OVERRUN = 1007, //0x03EF FLT_DRIVING_RANGE_OVERRUN, FLT_BLOCK_LEFT_ERROR, FLT_POSITION_ALIGNMENT_ERROR
        //			FLT_TAKE_POSITION_LOST, FLT_MISSING_ALIGNMENT_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" Int")]
        FLT_VIS_WATCHDOG = 1008,  //0x03F0 FLT_WATCHDOG_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" Int")]
        FLT_VIS_ENABLE_TIMEOUT = 1009, //0x03F1 FLT_ENABLE_TIMEOUT_ERROR

        [GarroVik.Communication.Base.DataTypes.Fault.FaultDescriptionAttribute(" Int")]
        FLT_VIS_INT_TAKE_POS_LOST = 1010,  //0x03F2 FLT_TAKE_POSITION_LOST
    }
}
#pragma warning restore 1591
