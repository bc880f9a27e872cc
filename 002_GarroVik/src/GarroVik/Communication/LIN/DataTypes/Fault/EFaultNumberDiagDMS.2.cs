using System.ComponentModel;

namespace GarroVik.Communication.LIN.DataTypes.Fault;

/// <summary>
///     This enumeration contains all ever existing fault numbers for DRIVE MOTOR SERVICE.
/// </summary>
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EFaultNumberDiagDMS
{
    /// <summary>
    ///     It is assumed that there is no fault.
    /// </summary>
    NONE = -2,
    /// <summary>
    ///     This error appears when a new fault number receives a seemingly wrong occurrence count. If the number is an unsupported ID or a new group bit index then this is because the linked library could not be accessed.
    /// </summary>
    NOT_DEFINED = -1,
    /// <summary>
    ///     For development only, not for series.
    /// </summary>
    DEVELOP = 0,
    /// <summary>
    ///     For development only, not for series. A DEV_ASSERT shall shut the driver off for safety.
    /// </summary>
    DEV_ASSERT,
    /// <summary>
    ///     Current at HW- or SW overcurrent-shutdown; DM stops.
    /// </summary>
    OVER_CURRENT,
    /// <summary>
    ///     Drive circuit and power supply: Power supply voltage exceeds bounds.
    /// </summary>
    OVER_VOLTAGE,
    /// <summary>
    ///     LIN transmission error
    /// </summary>
    LIN_ERROR,
    /// <summary>
    ///     Current cut off once for DM overload protection.
    /// </summary>
    ISP,
    /// <summary>
    ///     Too many calls from performance sensitive Interrupt Service Routines (ISRs) were allowed or a clock speed out of specification was allowed to cause a runaway motor / system timing out of control.
    /// </summary>
    OS_ERROR,
    /// <summary>
    ///     DM overtemperature shutdown. Caused by drive circuit overheating or by operation after having reached the maximum operation time. Test device with a motor tester before declaring to be defect.
    /// </summary>
    PWSUP_TEMPERATURE,
    /// <summary>
    /// Has the implicit value 9 because it follows PWSUP_TEMPERATURE with no initializer. Inserting
    /// a member above shifts this and every later value.
    /// </summary>
    IMPULSE_TIMEOUT,
    /// <summary>
    ///     DM overload protection tripped, current cut off for an extended time. DC is too high.
    /// </summary>
    DUTY_CYCLE_EXHAUSTED,
    /// <summary>
    ///     Internal temperature reached a critical level.
    /// </summary>
    TEMPERATURE,
    /// <summary>
    /// Implicit value 12. Values are positional from DEVELOP = 0, so existing members must keep
    /// their order.
    /// </summary>
    CAN_NOT_FOLLOW,
    /// <summary>
    ///     Current overshoot.
    /// </summary>
    POWSTAGE_OVERCURRENT,
    /// <summary>
    ///     Drive circuit and power supply: Power supply voltage below bounds
    /// </summary>
    UNDER_VOLTAGE,
    /// <summary>
    ///     Within this state machine there came in invalid events that were skipped. The driver has travelled a step with limited current and is now in SAFE STATE.
    /// </summary>
    OUT_OF_SYNC,
    /// <summary>
    ///     Ohms law; voltage out of bounds; can appear also because of a wrong parameter for strain gauge count.
    /// </summary>
    STRAIN_GAUGE,
    /// <summary>
    ///     DM state not in accordance with driving action
    /// </summary>
    DRIVE_STATE_MISMATCH,
    /// <summary>
    ///     There are multiple errors.
    /// </summary>
    COMPOUND_ERROR,
    /// <summary>
    ///     MOTION parameters do not match passenger restrictions NODE parameter.
    ///     <para>Put the correct PRODUCT CONFIG value whilst parameterizing.</para>
    ///     <para>Old value of this: 7</para>
    /// </summary>
    PARAMETER_INCOMPATIBLE,
    /// <summary>
    ///     Too many instances for open-loop control of motors. Only one DM in a product allowed.
    /// </summary>
    NUM_OF_DRIVES,
    /// <summary>
    ///     The stored and the measured motor parameters do not match, or a motor was connected without having it parameterized before.
    /// </summary>
    MOTOR,
    /// <summary>
    /// Implicit value 21, counted on from DEVELOP = 0 through the unassigned members above.
    /// </summary>
    SAFE_STATE,
    /// <summary>
    ///     Power supply overload. Pin V_EXT is shortened to GND or the currend draw is too high.
    /// </summary>
    PWSUP_OVERLOAD,
    /// <summary>
    ///     Drive circuit is too weak to drive the motor, voltage is lowered and so on.
    /// </summary>
    DMOTOR_UNDER_VOLTAGE,
    /// <summary>
    /// Implicit value 24. New fault numbers belong at the end so that stored or received numbers
    /// keep their meaning.
    /// </summary>
    ROTOR_SPEED_HIGH,
    /// <summary>
    ///     The application checked the strain gauge parameters and came to the conclusion that the settings are unusable.
    /// </summary>
    STRAIN_GAUGE_COUNT_INVALID,
    /// <summary>
    ///     The system's duty cycle calculation was exhausted from outside.
    /// </summary>
    LOAD_DUTY_CYCLE_EXHAUSTED,
    /// <summary>
    ///     DM sends a tick, but does not detect its own result. Measured speed constantly remains at zero.
    /// </summary>
    SENSOR_CHECK,
    /// <summary>
    /// Implicit value 28. These last three members carry no description, so a caller that looks one
    /// up gets nothing for them.
    /// </summary>
    EXTERNAL_COLLISION_SENSOR,
    DRIVE_SLIPPING_ERROR,
    /// <summary>
    /// Implicit value 30, the highest defined number. A received number above it does not match any
    /// named member.
    /// </summary>
    STOP_MOVEMENT_HANDLER,

    // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
    FT_BL_IMAGE_ABORT = 28672,
    FT_BROKEN_SENSOR = 28673,
    FT_CHARGING_PUMP_UNDERVOLTAGE = 28674,
    FT_DEVCONFIG = 28675,
    FT_DRIVER = 28676,
    FT_EXT_CODER = 28677,
    FT_HALLSAFETY_HARDSTOP = 28678,
    FT_HALLSAFETY_HARDSTOP_REASON = 28679,
    FT_HALLSAFETY_POSITION_OUT_OF_RANGE = 28680,
    FT_HALLSAFETY_UNEXPECTED_DIRECTION_CHANGE = 28681,
    FT_HALLSAFETY_UNEXPECTED_STANDSTILL = 28682,
    FT_HARD_FAULT = 28683,
    FT_HOTRESET_WDT = 28684,
    FT_HOT_SLICE = 28685,
    FT_LIMIT_INCORRECT = 28686,
    FT_LIN = 28687,
    FT_MOSFET_GUARD_ERROR_OPEN_FAULT = 28688,
    FT_MOSFET_GUARD_ERROR_SHORTCIRCUIT = 28689,
    FT_MOSFET_GUARD_ERROR_WRONGSTATUS = 28690,
    FT_NETWORK_ERROR = 28691,
    FT_NONE = 28692,
    FT_OS_EC_SIZE = 28693,
    FT_PERSISTENT_STORAGE_VIOLATION = 28694,
    FT_PLAUSI = 28695,
    FT_POSRESET_WDT = 28696,
    FT_POWERSTAGE_ERROR = 28697,
    FT_RESET_PIN_SUPERVISION_DETAILED = 28698,
    FT_REVERSED = 28699,
    FT_SILENCE = 28700,
    FT_SWITCH_TO_SAFEMODE = 28701,
    FT_SYST_TIMEOUT = 28702,
    FT_VDD_EXT_LOAD_TOO_HIGH = 28703,
    NO_DATA = 28704,
}
