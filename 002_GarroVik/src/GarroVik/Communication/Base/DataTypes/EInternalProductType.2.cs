/*
 * Gives products internal codes whose numbers are independent of EDevice: COMPACT_3 is 3 here but
 * 13 in EDevice, so names must be mapped, not cast.
 */
using System.ComponentModel;

namespace GarroVik.Communication.Base.DataTypes;
[EditorBrowsable(EditorBrowsableState.Always)]
public enum EInternalProductType {
    NotDefined = -1, // 0xFFFFFFFF
    UNKNOWN = 0,
    BasicS = 1,
    CBCSUSPA = 2,
    COMPACT_3 = 3,
    COMPACT_2 = 4,
    CBCKB = 5,
    SMART_2 = 6,
    LOGICDRIVE = 7,
    LOGICDRIVE_KB = 8,
    SMART_NEO = 9,
    SMART_NEO_PRO = 10, // 0x0000000A
    SMART_NEO_2G = 11, // 0x0000000B
    SMART_NEO_PRO_2G = 12, // 0x0000000C
    /// <summary>
    /// GenericProductType marks 13, 17 and 22, and each is followed by its specific variants (14 to
    /// 16, 18 to 19, 23 to 24). Reading the attribute needs reflection on the enum field.
    /// </summary>
    [GenericProductType] DMS_GENERIC = 13, // 0x0000000D
    DMS_DMD500 = 14, // 0x0000000E
    DMS_DMD660 = 15, // 0x0000000F
    DMS_DMG90 = 16, // 0x00000010
    [GenericProductType] DM_INLINE_GENERIC = 17, // 0x00000011
    DM_INLINE_SINGLESTAGE = 18, // 0x00000012
    DM_INLINE_DUALSTAGE = 19, // 0x00000013
    SMART_NEO_3G = 20, // 0x00000014
    COMPACT_NEO = 21, // 0x00000015
    [GenericProductType] DM_INLINE_LV_GENERIC = 22, // 0x00000016
    DM_INLINE_LV_SINGLESTAGE = 23, // 0x00000017
    DM_INLINE_LV_DUALSTAGE = 24, // 0x00000018
    /// <summary>
    /// A second range starts at 257 (0x101); 260 and 261 have no name.
    /// </summary>
    Flex_C = 257, // 0x00000101
    Flex_LAZ = 258, // 0x00000102
    Flex_B = 259, // 0x00000103
    LIBERTY = 262, // 0x00000106
    SIMPLICITYframe = 263, // 0x00000107
    VICI_ABF = 264, // 0x00000108
}
