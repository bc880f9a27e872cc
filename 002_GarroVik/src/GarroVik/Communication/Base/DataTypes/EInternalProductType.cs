/*
 * Internal product codes: members up to 0x18 have a zero high byte, while the Flex, LIBERTY,
 * SIMPLICITYframe and VICI_ABF members use 0x01xx.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes; 

[EditorBrowsable(EditorBrowsableState.Always)]
public enum EInternalProductType
{
    NotDefined = -1,
    UNKNOWN = 0x00,
    BasicS = 0x01,
    CBCSUSPA = 0x02,
    COMPACT_3 = 0x03,
    COMPACT_2 = 0x04,
    CBCKB = 0x05,
    SMART_2 = 0x06,
    LOGICDRIVE = 0x07,
    LOGICDRIVE_KB = 0x08,
    SMART_NEO = 0x09,
    SMART_NEO_PRO = 0x0A,
    SMART_NEO_2G = 0x0B,
    SMART_NEO_PRO_2G = 0x0C,
    /// <summary>
    /// DMS_GENERIC, DM_INLINE_GENERIC and DM_INLINE_LV_GENERIC are the only members marked with the
    /// GenericProductType attribute, which reflection over the enum's fields can find.
    /// </summary>
    [GenericProductType] DMS_GENERIC = 0x0D,
    DMS_DMD500 = 0x0E,
    DMS_DMD660 = 0x0F,
    DMS_DMG90 = 0x10,
    [GenericProductType] DM_INLINE_GENERIC = 0x11,
    DM_INLINE_SINGLESTAGE = 0x12,
    DM_INLINE_DUALSTAGE = 0x13,
    SMART_NEO_3G = 0x14,
    COMPACT_NEO = 0x15,
    [GenericProductType] DM_INLINE_LV_GENERIC = 0x16,
    DM_INLINE_LV_SINGLESTAGE = 0x17,
    DM_INLINE_LV_DUALSTAGE = 0x18,
    Flex_C = 0x0101,
    Flex_LAZ = 0x0102,
    Flex_B = 0x0103,
    LIBERTY = 0x0106,
    SIMPLICITYframe = 0x0107,
    VICI_ABF = 0x0108
}
