/*
 * Maps product variant names to small codes. In the general enum, several family names share each
 * code from 0 to 3, and separate enums give each family its own names for the same codes. Because
 * members share values, comparing or casting treats aliases as equal, and Enum.ToString on such a
 * value may return any one of its names. EInternalProductVariantCombined keeps one name per code,
 * and a family enum converts to the general one only through an int cast.
 */
#pragma warning disable 1591
namespace GarroVik.Communication.Base.DataTypes
{
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant
    {
        /// <summary>
        /// All names down to PERSONAL equal 0, so SMART_STANDARD == LIBERTYCONTROL_BASIC is true,
        /// and a switch cannot use two of them as separate case labels.
        /// </summary>
        STANDARD = 0,
        COMPACT_STANDARD = 0,
        CBCSUSPA_STANDARD = 0,
        SMART_STANDARD = 0,
        LIBERTYCONTROL_BASIC = 0,
        SMART_NEO_STANDARD = 0,
        OFFICE_STANDARD__LIBERTYCONTROL_BASIC = 0,
        /// <summary>
        /// PERSONAL is defined through the joined name rather than a literal, so it always carries
        /// that member's value, here 0.
        /// </summary>
        PERSONAL = OFFICE_STANDARD__LIBERTYCONTROL_BASIC,

        COMPACT_ECO = 1,
        CBCKB_ECO = 1,
        FLEXC_TP = 1,
        SMART_PLUS = 1,
        LIBERTYCONTROL_HM = 1,
        SMART_NEO_OV = 1,
        COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV = 1,
        /// <summary>
        /// CORPORATE and TOUCH_UI both take the joined value 1, so TOUCH_UI matches
        /// EInternalProductVariant_HSTouch.TOUCH_UI = 1.
        /// </summary>
        CORPORATE = COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV,
        TOUCH_UI = COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV,

        COMPACT_ECO_PLUS = 2,
        CBCKB_ECO_PLUS = 2,
        SMART_KB = 2,
        FLEXC_MERCURY = 2,
        LIBERTYCONTROL_PLUS = 2,
        SMART_NEO_KB = 2,
        COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB = 2,

        COMPACT_SINGLE_HALL = 3,
        SMART_KB_PLUS = 3,
        SMART_NEO_SGA = 3,
        COMPACT_SINGLE_HALL__SMART_KB_PLUS__SMART_NEO_SGA = 3,

        // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
        BASIS = 28672,
        /// <summary>
        /// These six names count up by one from BASIS, so each has its own value, unlike the shared
        /// codes 0 to 3.
        /// </summary>
        BASIS_WITH_WIFI = 28673,
        NOT_DEFINED = 28674,
        NO_DEFINITION = 28675,
        PART_1 = 28676,
        PERFORMANCE_0 = 28677,
    }

    /// <summary>
    /// Holds only the four joined names, one per code from 0 to 3, so casting a code to this enum
    /// gives a single readable name.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariantCombined
    {
        OFFICE_STANDARD__LIBERTYCONTROL_BASIC = (int)EInternalProductVariant.OFFICE_STANDARD__LIBERTYCONTROL_BASIC,
        COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV = (int)EInternalProductVariant.COMPACT_ECO__CBCKB_ECO__FLEXC_TP__SMART_PLUS__SMART_NEO_OV,
        COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB = (int)EInternalProductVariant.COMPACT_ECO_PLUS__CBCKB_ECO_PLUS__SMART_KB__FLEXC_MERCURY__SMART_NEO_KB,
        COMPACT_SINGLE_HALL__SMART_KB_PLUS__SMART_NEO_SGA = (int)EInternalProductVariant.COMPACT_SINGLE_HALL__SMART_KB_PLUS__SMART_NEO_SGA,
    };

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_CBCKB
    {
        STANDARD = 0,
        CBCKB_ECO = 1,
        CBCKB_ECO_PLUS = 2
    };

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_COMPACT
    {
        STANDARD = 0,
        COMPACT_ECO = 1,
        COMPACT_ECO_PLUS = 2,
        COMPACT_SINGLE_HALL = 3
    }

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_Flex_C
    {
        STANDARD = 0,
        FLEXC_TP = 1,
        FLEXC_MERCURY = 2
    }

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_HSTouch
    {
        STANDARD = 0,
        TOUCH_UI = 1
    };

    /// <summary>
    /// The Liberty family has no STANDARD member; its code 0 is LIBERTYCONTROL_BASIC.
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_Liberty
    {
        LIBERTYCONTROL_BASIC = 0,
        LIBERTYCONTROL_HM = 1,
        LIBERTYCONTROL_PLUS = 2
    }

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_SMART
    {
        STANDARD = 0,
        SMART_PLUS = 1,
        SMART_KB = 2,
        SMART_KB_PLUS = 3
    };

    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public enum EInternalProductVariant_SMARTneo
    {
        STANDARD = 0,
        SMART_NEO_OV = 1,
        SMART_NEO_KB = 2,
        SMART_NEO_SGA = 3
    };
}
#pragma warning restore 1591
