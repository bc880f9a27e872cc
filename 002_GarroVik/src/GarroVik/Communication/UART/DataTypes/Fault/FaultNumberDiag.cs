/*
 * Defines two fault numberings. EFaultGroupNumberDiag is a contiguous list of fault groups;
 * EFaultNumber lists individual faults, most of them in blocks of five consecutive per-channel
 * members. The two enums declare no link between their values, so a group and a fault with equal
 * numbers are not thereby related. EFaultNumber also has gaps, and casting a raw number that falls
 * in one yields an unnamed value that Enum.IsDefined rejects.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes.Fault
{
    /// <summary>
    /// Group numbers run from 0 to 59 without gaps; the trailing comma after the last member is
    /// legal C# and adds no value.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EFaultGroupNumberDiag
    {
        CTINTERNAL = 0,
        FLT_RELAY_STICKS_MX = 1,
        FLT_MOSFET_DEFECT_MX = 2,
        FLT_RELAY_STICKS_OFF_OR_NO_CONT_ON_MX = 3,
        FLT_RELAY_OFF_OR_MOSFET_NO_CONT_MX = 4,
        FLT_SC_CH_MX = 5,
        FLT_IMP_TIMEOUT_MX = 6,
        FLT_POTENTIAL_SC_CH_MX = 7,
        FLT_OVERCURRENT_MX = 8,
        FLT_UNDERCURRENT_MX = 9,
        FLT_ENDSWTCH_LOWER_MX = 10,
        FLT_ENDSWTCH_UPPER_MX = 11,
        FLT_NC_MX = 12,
        FLT_OVERCURRENT_GX = 13, 
        FLT_SYNC_GX = 14,
        FLT_ISP_CUTOFF_MX = 15, // FLT_HALL_TIMEOUT_MX
        FLT_ISP_CUTOFF_GX = 16, // FLT_HALL_TIMEOUT_GX
        FLT_ISP_CUTOFF_LCDATA_ANX = 17, // FLT_HALL_TIMEOUT_LCDATA_ANX
        FLT_SFTYSWITCH_LOWER_MX = 18,
        FLT_RESDET_MX = 19,
        FLT_TOTCURRENT_CUTOFF = 20,
        FLT_MOTMGMT_POCTL = 21,
        FLT_SQUEEZELINE = 22,
        FLT_DEVICE_NC_LOGIC_CONNECTOR_DATA = 23,
        FLT_AUTHENTICATION = 24,
        FLT_OCSC_DRIVING_ANY = 25,
        FLT_VOLTAGE_TOO_LOW = 26,
        FLT_SELV = 27,
        FLT_BATTERY_LOW = 28,
        FLT_BATTERY_NC = 29,
        FLT_ACTUATOR_CONFIG_CHANGED_GX = 30,
        FLT_ISP_CONFIG_MX = 31,
        FLT_ISP_CONFIG_GX = 32,
        FLT_ISP_CONFIG_LCDATA_ANX = 33,
        FLT_ISP_CONFIG_GYRO = 34,
        FLT_RST_SWITCH_OR_POS_GX = 35,
        FLT_RST_SWITCH_GX = 36,
        FLT_CRC_FLASH = 37,
        FLT_CRC_EEPROM = 38,
        FLT_POWERFAIL_SAVEDATA_ERR = 39,
        FLT_HWINIT = 40,
        FLT_HANDSETDRV_HWINIT = 41,
        FLT_IMPDETDRV_HWINIT = 42,
        FLT_MOTDRV_HWINIT = 43,
        FLT_WATCHDOG_RESET = 44,
        FLT_TASK_LIFE_CONTROL_RESET = 45,
        FLT_VCC_LOW = 46,
        FLT_OSCILLATION_STOP = 47,
        FLT_CHARGE_PUMP_VOLT = 48,
        FLT_ASSERT = 49,
        FLT_SAFETY_STOPCND = 50,
        FLT_DEFECT_CB_X = 51,
        FLT_TOO_MANY_SLAVES = 52,
        FLT_COMLOST = 53,
        FLT_CAS_PARAM_CHECK = 54,
        FLT_OVERTEMP_MOSFET = 55,
        FLT_OVERTEMP_RECTIFIER = 56,
        FLT_OVERTEMP_MOTOR = 57,
        FLT_OVERTEMP_POWERSUPPLY = 58,
        FLT_DUTYCYCLE = 59,
    }

    /// <summary>
    /// NONE and NOT_DEFINED are negative markers. No member has value 0, and the gaps at 34 to 38,
    /// 64 and 75 also leave numbers unnamed.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EFaultNumber
    {
        NONE = -2,
        NOT_DEFINED = -1,
        
        //Channel Fault
        RELAY_STICK_CH1 = 1,
        /// <summary>
        /// In each five-member channel block, the value is the block base plus the channel number
        /// minus one: MOSFET_DEFECT starts at 6, so CH3 is 6 + 3 − 1 = 8.
        /// </summary>
        RELAY_STICK_CH2 = 2,
        RELAY_STICK_CH3 = 3,
        RELAY_STICK_CH4 = 4,
        RELAY_STICK_CH5 = 5,
        MOSFET_DEFECT_CH1 = 6,
        MOSFET_DEFECT_CH2 = 7,
        MOSFET_DEFECT_CH3 = 8,
        MOSFET_DEFECT_CH4 = 9,
        MOSFET_DEFECT_CH5 = 10,
        SHORTCIRCUIT_CH1 = 11,
        SHORTCIRCUIT_CH2 = 12,
        SHORTCIRCUIT_CH3 = 13,
        SHORTCIRCUIT_CH4 = 14,
        SHORTCIRCUIT_CH5 = 15,
        PLUGDETECTION_CH1 = 16,
        PLUGDETECTION_CH2 = 17,
        PLUGDETECTION_CH3 = 18,
        PLUGDETECTION_CH4 = 19,
        PLUGDETECTION_CH5 = 20,
        EXTERNAL_OSCILLATOR_FAULT = 21,
        SHORTCIRCUIT_MOTORWIRE_CH1 = 22,
        SHORTCIRCUIT_MOTORWIRE_CH2 = 23,
        SHORTCIRCUIT_MOTORWIRE_CH3 = 24,
        SHORTCIRCUIT_MOTORWIRE_CH4 = 25,
        SHORTCIRCUIT_MOTORWIRE_CH5 = 26,
        OPERATING_VOLTAGE_LOW  = 27,
        OPERATING_VOLTAGE_HIGH = 28,
        /// <summary>
        /// The hall timeout block ends at 33 and ISP_CUTOFF resumes at 39, so no fault uses 34 to
        /// 38.
        /// </summary>
        HALL_TIMEOUT_CH1 =29,
        HALL_TIMEOUT_CH2 = 30,
        HALL_TIMEOUT_CH3 = 31,
        HALL_TIMEOUT_CH4 = 32,
        HALL_TIMEOUT_CH5 = 33,
        ISP_CUTOFF_CH1 = 39,
        ISP_CUTOFF_CH2 = 40,
        ISP_CUTOFF_CH3 = 41,
        ISP_CUTOFF_CH4 = 42,
        ISP_CUTOFF_CH5 = 43,
        OVERCURRENT_CH1 = 44,
        OVERCURRENT_CH2 = 45,
        OVERCURRENT_CH3 = 46,
        OVERCURRENT_CH4 = 47,
        OVERCURRENT_CH5 = 48,
        ACTUATOR_CHANGED_CH1 = 49,
        ACTUATOR_CHANGED_CH2 = 50,
        ACTUATOR_CHANGED_CH3 = 51, 
        ACTUATOR_CHANGED_CH4 = 52,
        ACTUATOR_CHANGED_CH5 = 53,

        //Main Fault
        OVERCURRENT_SUM = 54,
        /// <summary>
        /// These per-channel members, 55 to 59, fall in the main fault group yet follow the same
        /// five-channel layout.
        /// </summary>
        ACTUATOR_NOTCONNECTED_CH1 = 55,
        ACTUATOR_NOTCONNECTED_CH2 = 56,
        ACTUATOR_NOTCONNECTED_CH3 = 57,
        ACTUATOR_NOTCONNECTED_CH4 = 58,
        ACTUATOR_NOTCONNECTED_CH5 = 59,
        SQUEEZELINE_FAULT = 60,
        AUTHENTICATION_FAILED = 61,
        DRIVE_SYNCHRONISATION_FAULT = 62,
        FLASH_CRC_FAULT = 63,
        /// <summary>
        /// Value 64 is skipped between the flash CRC fault and this one.
        /// </summary>
        OC_SC_DRIVING_ANY_CH = 65,
        EEPROM_CRC_FAULT = 66,
        MOSFET_OVERTEMP = 67,
        RECTIFIER_OVERTEMP = 68,
        CONTROLBOX_INTERNAL_FAULT = 69,
        /// <summary>
        /// MG1 to MG5 take 70 to 74; the next block starts at 76, so 75 is unnamed.
        /// </summary>
        OVERCURRENT_MG1 = 70,
        OVERCURRENT_MG2 = 71,
        OVERCURRENT_MG3 = 72,
        OVERCURRENT_MG4 = 73,
        OVERCURRENT_MG5 = 74,
        
        //Gearunit Fault
        ENDSWTCH_LOWER_CH1 = 76,
        /// <summary>
        /// End switch members interleave lower and upper per channel: lower CHn is 74 + 2n and
        /// upper CHn is 75 + 2n, so lower CH3 is 74 + 6 = 80.
        /// </summary>
        ENDSWTCH_UPPER_CH1 = 77,
        ENDSWTCH_LOWER_CH2 = 78,
        ENDSWTCH_UPPER_CH2 = 79,
        ENDSWTCH_LOWER_CH3 = 80,
        ENDSWTCH_UPPER_CH3 = 81,
        ENDSWTCH_LOWER_CH4 = 82,
        ENDSWTCH_UPPER_CH4 = 83,
        ENDSWTCH_LOWER_CH5 = 84,
        ENDSWTCH_UPPER_CH5 = 85,

        /// <summary>
        /// Numbering continues contiguously from 86 to 90, and 90 is the highest fault number.
        /// </summary>
        MOTOR_OVERTEMP = 86,
        POWERSUPPLY_OVERTEMP = 87,
        SELV_LEVEL_EXCEEDED = 88,
        DUTYCYCLE_FAULT = 89,
        POWERFAIL_SAVEDATA_FAULT = 90
    }
}
