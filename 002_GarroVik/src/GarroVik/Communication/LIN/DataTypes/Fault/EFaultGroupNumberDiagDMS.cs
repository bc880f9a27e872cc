/*
 * Numbers the DMS diagnosis fault groups: device codes run without gaps from CTINTERNAL = 0x00 to
 * FLT_HALSAFETY_STOP_MOVEMENT = 0x13, and further names follow from 28672.
 */
namespace GarroVik.Communication.LIN.DataTypes.Fault
{
    /// <summary>
    /// Definition of FaultGroupNumber for DMS DIAG
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EFaultGroupNumberDiagDMS
    {
        CTINTERNAL = 0x00,
        FLT_NO_SNAPSHOT_DETAILS = 0x01,
        FLT_DEV_RAW_DATA = 0x02,
        FLT_VOLTAGE = 0x03,
        FLT_ISP = 0x04,
        FLT_OS = 0x05,
        FLT_BASIC_DRIVE_DATA = 0x06,
        FLT_DUTY_CYCLE = 0x07,
        FLT_TEMP_MON = 0x08,
        FLT_OVERCURRENT = 0x09,
        FLT_GLOBAL_ASSERT = 0x0a,
        FLT_POWERSUPPLY_OVERLOAD = 0x0b,
        FLT_LIN = 0x0c,
        FLT_POWERSTAGE_TEST = 0x0d,
        FLT_SAFEMODE = 0x0e,
        FLT_STRAIN_GAUGE_COUNT_INVALID = 0x0f,
        FLT_LOCKINAMP_SENSOR_CHECK = 0x10,

        /// <summary>
        /// FLT_EXT_COLLISION_SENSOR continues directly at 0x11 after 0x10; the blank line above it
        /// does not mark a gap in the numbers.
        /// </summary>
        FLT_EXT_COLLISION_SENSOR = 0x11,
        FLT_CAN_NOT_FOLLOW = 0x12,
        FLT_HALSAFETY_STOP_MOVEMENT = 0x13,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        SNAPSHOT_10 = 28672,
        /// <summary>
        /// The snapshot names count up by one from 28672 in alphabetical order of their names, not
        /// by numeric suffix: SNAPSHOT_10 is 28672 and SNAPSHOT_6 is 28681, so the suffix gives
        /// neither the value nor the order.
        /// </summary>
        SNAPSHOT_12 = 28673,
        SNAPSHOT_13 = 28674,
        SNAPSHOT_14 = 28675,
        SNAPSHOT_15 = 28676,
        SNAPSHOT_16 = 28677,
        SNAPSHOT_17 = 28678,
        SNAPSHOT_18 = 28679,
        SNAPSHOT_19 = 28680,
        SNAPSHOT_6 = 28681,
        SNAPSHOT_7 = 28682,
        SNAPSHOT_9 = 28683,
        SNAPSHOT_BLI = 28684,
        SNAPSHOT_CPUV = 28685,
        SNAPSHOT_DEFAULT = 28686,
        SNAPSHOT_HALLSAFETY_POSITION_MOTOR = 28687,
        SNAPSHOT_PERSISTENT_STORAGE_VIOLATION = 28688,
        SNAPSHOT_PWSTG = 28689,
        SNAPSHOT_SIZE14 = 28690,
        /// <summary>
        /// SNAPSHOT_VDDEXT = 28691 is the last of 20 consecutive values.
        /// </summary>
        SNAPSHOT_VDDEXT = 28691,
    }
}
