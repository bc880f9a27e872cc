/*
 * Handset model codes 0 to 12, then a second block of names placed far above that range. Codes 0
 * to 11 are the range that EHandsetProtocolFamily's comments name for PARALLEL, and 12 is the one
 * they name for SERIAL_115K.
 */
using System.ComponentModel;

namespace GarroVik.Communication.UART.Accessory.DataTypes;

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EHandsetType
{
    HSTYPE_4M2 = 0,
    HSTYPE_4M4 = 1,
    HSTYPE_6M2 = 2,
    HSTYPE_6M4 = 3,
    HSTYPE_HSF_4M2 = 4,
    HSTYPE_HSF_4M4 = 5,
    HSTYPE_HSCW_4M2 = 6,
    HSTYPE_HSCW_4M4 = 7,
    HSTYPE_HSC_LAZ = 8,
    HSTYPE_PROTOUCH_RF = 9,
    HSTYPE_PROTOUCH_CABLE = 10,
    HSTYPE_HSCKB_KI = 11,
    HSTYPE_SERIAL_115KB = 12,

    // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
    eHSCA2LL_16 = 28672,
    /// <summary>
    /// The second block counts up by one per member from 28672.
    /// </summary>
    eHSCA2LL_17 = 28673,
    eHSCA2_old = 28674,
    eHSCAL = 28675,
    eHSDiVA_BL = 28676,
    eHSDiVA_LL_10 = 28677,
    eHSDiVA_LL_10_A1 = 28678,
    eHSDiVA_LL_35 = 28679,
    eHSDiVA_LL_35_A1 = 28680,
    eHSMCL_L = 28681,
    eHSMCL_U = 28682,
    eOff = 28683,
    /// <summary>
    /// eUnknown is 28684, so a zero default reads as HSTYPE_4M2, not as eUnknown.
    /// </summary>
    eUnknown = 28684,
}
