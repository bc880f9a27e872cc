/*
 * Display fault codes, mostly numbered implicitly from 0, so each member's value depends on its
 * position. Blocks of twelve CHAN entries come first, then GRP entries and single codes, with
 * explicit anchors at 81, 90, 100 and 128.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.DataTypes.Fault
{
    //! All Visible Fault Numbers
    [EditorBrowsable(EditorBrowsableState.Always)]
    public enum EVisibleFaults
    {
        /// <summary>
        /// Each CHAN block spans twelve values: INTERNAL_ERROR 0–11, DEFECT 12–23, OVERCURRENT
        /// 24–35 and ACT_NC 36–47. So DEFECT_CHAN3 is 12 + 2 = 14.
        /// </summary>
        FLT_VIS_INTERNAL_ERROR_CHAN1 = 0,
        FLT_VIS_INTERNAL_ERROR_CHAN2,
        FLT_VIS_INTERNAL_ERROR_CHAN3,
        FLT_VIS_INTERNAL_ERROR_CHAN4,
        FLT_VIS_INTERNAL_ERROR_CHAN5,
        FLT_VIS_INTERNAL_ERROR_CHAN6,
        FLT_VIS_INTERNAL_ERROR_CHAN7,
        FLT_VIS_INTERNAL_ERROR_CHAN8,
        FLT_VIS_INTERNAL_ERROR_CHAN9,
        FLT_VIS_INTERNAL_ERROR_CHAN10,
        FLT_VIS_INTERNAL_ERROR_CHAN11,
        FLT_VIS_INTERNAL_ERROR_CHAN12,
        FLT_VIS_DEFECT_CHAN1,
        FLT_VIS_DEFECT_CHAN2,
        FLT_VIS_DEFECT_CHAN3,
        FLT_VIS_DEFECT_CHAN4,
        FLT_VIS_DEFECT_CHAN5,
        FLT_VIS_DEFECT_CHAN6,
        FLT_VIS_DEFECT_CHAN7,
        FLT_VIS_DEFECT_CHAN8,
        FLT_VIS_DEFECT_CHAN9,
        FLT_VIS_DEFECT_CHAN10,
        FLT_VIS_DEFECT_CHAN11,
        FLT_VIS_DEFECT_CHAN12,
        FLT_VIS_OVERCURRENT_CHAN1,
        FLT_VIS_OVERCURRENT_CHAN2,
        FLT_VIS_OVERCURRENT_CHAN3,
        FLT_VIS_OVERCURRENT_CHAN4,
        FLT_VIS_OVERCURRENT_CHAN5,
        FLT_VIS_OVERCURRENT_CHAN6,
        FLT_VIS_OVERCURRENT_CHAN7,
        FLT_VIS_OVERCURRENT_CHAN8,
        FLT_VIS_OVERCURRENT_CHAN9,
        FLT_VIS_OVERCURRENT_CHAN10,
        FLT_VIS_OVERCURRENT_CHAN11,
        FLT_VIS_OVERCURRENT_CHAN12,

        FLT_VIS_ACT_NC_CHAN1,
        FLT_VIS_ACT_NC_CHAN2,
        FLT_VIS_ACT_NC_CHAN3,
        FLT_VIS_ACT_NC_CHAN4,
        FLT_VIS_ACT_NC_CHAN5,
        FLT_VIS_ACT_NC_CHAN6,
        FLT_VIS_ACT_NC_CHAN7,
        FLT_VIS_ACT_NC_CHAN8,
        FLT_VIS_ACT_NC_CHAN9,
        FLT_VIS_ACT_NC_CHAN10,
        FLT_VIS_ACT_NC_CHAN11,
        FLT_VIS_ACT_NC_CHAN12,

        /// <summary>
        /// GRP overcurrent takes 48–54, SYNC_GRP 55–59, and COLLISION_PROTECTION follows at 60.
        /// </summary>
        FLT_VIS_OVERCURRENT_GRP1,
        FLT_VIS_OVERCURRENT_GRP2,
        FLT_VIS_OVERCURRENT_GRP3,
        FLT_VIS_OVERCURRENT_GRP4,
        FLT_VIS_OVERCURRENT_GRP5,
        FLT_VIS_OVERCURRENT_GRP6,
        FLT_VIS_OVERCURRENT_GRP7,

        FLT_VIS_SYNC_GRP1,
        FLT_VIS_SYNC_GRP2,
        FLT_VIS_SYNC_GRP3,
        FLT_VIS_SYNC_GRP4,
        FLT_VIS_SYNC_GRP5,

        FLT_VIS_COLLISION_PROTECTION,

        FLT_VIS_ACT_CHG,
        FLT_VIS_OVERCURRENT,
        FLT_VIS_DEVICE_OR_CABLE_NC,
        // Added for General Access Controller
        FLT_VIS_AUTHENTICATION_FAILED,
        FLT_VIS_OVERCURRENT_OR_SHORT_CIRCUIT,
        FLT_VIS_VOLTAGE_TOO_LOW,
        FLT_VIS_VOLTAGE_TOO_HIGH,
        
        FLT_VIS_BATTERY_LOW,
        FLT_VIS_BATTERY_NOT_CONNECTED,

        FLT_VIS_ACTUATOR_CONFIG_CHANGED,
        FLT_VIS_COLLISION_PROTECTION_CONFIG,

        /// <summary>
        /// Implicit numbering ends at 73, leaving 74–80 unused. Inserting more than seven members
        /// above would push this run onto 81 and give two names one value.
        /// </summary>
        FLT_VIS_RST_SWITCH_OR_POS,
        FLT_VIS_RST_SWITCH,

        FLT_VIS_INTERNAL_ERROR = 81,

        /// <summary>
        /// From 90 numbering resumes implicitly: CB3 is 91, CB4 is 92 and CAS_ERROR is 93.
        /// </summary>
        FLT_VIS_DEFECT_CB2 = 90,
        FLT_VIS_DEFECT_CB3,
        FLT_VIS_DEFECT_CB4,
        FLT_VIS_CAS_ERROR,
        FLT_VIS_HOT = 100,

        /// <summary>
        /// NOT_DISPLAYED2 follows implicitly at 129.
        /// </summary>
        FLT_VIS_NOT_DISPLAYED1 = 128,
        FLT_VIS_NOT_DISPLAYED2
    }
}
