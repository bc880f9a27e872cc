using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes.Fault;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EFaultNumber
{
    /// <summary>
    ///     It is assumed that there is no fault.
    /// </summary>
    NONE = -2,

    /// <summary>
    ///     This error appears when a new fault number receives a seemingly wrong occurance count.
    ///     If the number is a unsupported ID or a new group bit index then this is because the linked
    ///     library could not be accessed.
    /// </summary>
    NOT_DEFINED = -1,

    /// <summary>
    /// Channel faults come in blocks of five, CH1 to CH5. The channel number equals the value minus
    /// the block base; for example, MOSFET_DEFECT_CH3 = 8 is base 6 plus 2.
    /// </summary>
    RELAY_STICK_CH1 = 1,
    RELAY_STICK_CH2,
    RELAY_STICK_CH3,
    RELAY_STICK_CH4,
    RELAY_STICK_CH5,

    MOSFET_DEFECT_CH1 = 6,
    MOSFET_DEFECT_CH2,
    MOSFET_DEFECT_CH3,
    MOSFET_DEFECT_CH4,
    MOSFET_DEFECT_CH5,

    SHORTCIRCUIT_CH1 = 11,
    SHORTCIRCUIT_CH2,
    SHORTCIRCUIT_CH3,
    SHORTCIRCUIT_CH4,
    SHORTCIRCUIT_CH5,

    PLUGDETECTION_CH1 = 16,
    PLUGDETECTION_CH2,
    PLUGDETECTION_CH3,
    PLUGDETECTION_CH4,
    PLUGDETECTION_CH5,

    /// <summary>
    /// Implicit value 21, following PLUGDETECTION_CH5 = 20.
    /// </summary>
    EXTERNAL_OSCILLATOR_FAULT,

    SHORTCIRCUIT_MOTORWIRE_CH1,
    SHORTCIRCUIT_MOTORWIRE_CH2,
    SHORTCIRCUIT_MOTORWIRE_CH3,
    SHORTCIRCUIT_MOTORWIRE_CH4,
    SHORTCIRCUIT_MOTORWIRE_CH5,

    /// <summary>
    /// OPERATING_VOLTAGE_LOW is 27 and HIGH is 28. HALL_TIMEOUT_CH1 to CH5 follow as 29 to 33.
    /// </summary>
    OPERATING_VOLTAGE_LOW,
    OPERATING_VOLTAGE_HIGH,

    HALL_TIMEOUT_CH1,

    HALL_TIMEOUT_CH2,

    HALL_TIMEOUT_CH3,

    HALL_TIMEOUT_CH4,

    HALL_TIMEOUT_CH5,

    /// <summary>
    /// Pinned to 39, which leaves 34 to 38 without a member.
    /// </summary>
    ISP_CUTOFF_CH1 = 39,
    ISP_CUTOFF_CH2,
    ISP_CUTOFF_CH3,
    ISP_CUTOFF_CH4,
    ISP_CUTOFF_CH5,

    OVERCURRENT_CH1,
    OVERCURRENT_CH2,
    OVERCURRENT_CH3,
    OVERCURRENT_CH4,
    OVERCURRENT_CH5,

    ACTUATOR_CHANGED_CH1,
    ACTUATOR_CHANGED_CH2,
    ACTUATOR_CHANGED_CH3,
    ACTUATOR_CHANGED_CH4,
    ACTUATOR_CHANGED_CH5,

    /// <summary>
    /// Implicit value 54, after ACTUATOR_CHANGED_CH5 = 53.
    /// </summary>
    OVERCURRENT_SUM,

    ACTUATOR_NOTCONNECTED_CH1,
    ACTUATOR_NOTCONNECTED_CH2,
    ACTUATOR_NOTCONNECTED_CH3,
    ACTUATOR_NOTCONNECTED_CH4,
    ACTUATOR_NOTCONNECTED_CH5,

    SQUEEZELINE_FAULT,

    AUTHENTICATION_FAILED,

    DRIVE_SYNCHRONISATION_FAULT,

    FLASH_CRC_FAULT,

    /// <summary>
    /// Pinned to 65, while the implicit sequence before it ends with FLASH_CRC_FAULT = 64. A change
    /// above must keep FLASH_CRC_FAULT below 65 to avoid a duplicate value.
    /// </summary>
    OC_SC_DRIVING_ANY_CH = 65,

    EEPROM_CRC_FAULT,

    MOSFET_OVERTEMP, // register Temp fault of motor control unit
    RECTIFIER_OVERTEMP, // register Temp fault of motor control unit

    /// <summary>
    /// Pinned to 69, right after RECTIFIER_OVERTEMP = 68.
    /// </summary>
    CONTROLBOX_INTERNAL_FAULT = 69, // register internal fault of control unit

    /// <summary>
    /// OVERCURRENT_MG1 to MG5 are 70 to 74, and 75 has no member.
    /// </summary>
    OVERCURRENT_MG1,
    OVERCURRENT_MG2,
    OVERCURRENT_MG3,
    OVERCURRENT_MG4,
    OVERCURRENT_MG5,

    /// <summary>
    /// The lower and upper end switches alternate per channel. For channel n, lower = 76 + 2(n − 1)
    /// and upper is one more.
    /// </summary>
    ENDSWTCH_LOWER_CH1 = 76,
    ENDSWTCH_UPPER_CH1,

    ENDSWTCH_LOWER_CH2,
    ENDSWTCH_UPPER_CH2,

    ENDSWTCH_LOWER_CH3,
    ENDSWTCH_UPPER_CH3,

    ENDSWTCH_LOWER_CH4,
    ENDSWTCH_UPPER_CH4,

    ENDSWTCH_LOWER_CH5,
    ENDSWTCH_UPPER_CH5,

    MOTOR_OVERTEMP,
    POWERSUPPLY_OVERTEMP,

    SELV_LEVEL_EXCEEDED,
    DUTYCYCLE_FAULT,

    /// <summary>
    /// Implicit value 90, the highest fault number: MOTOR_OVERTEMP 86, POWERSUPPLY_OVERTEMP 87,
    /// SELV_LEVEL_EXCEEDED 88, DUTYCYCLE_FAULT 89.
    /// </summary>
    POWERFAIL_SAVEDATA_FAULT,
}
