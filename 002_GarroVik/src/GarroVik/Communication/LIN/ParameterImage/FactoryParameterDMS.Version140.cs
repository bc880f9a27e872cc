/*
 * Builds the factory-image parameter layout for firmware 1.4.0 and stores it for later lookups.
 * Each entry gives a field's ID, bit width and offset, sign, limits, scaling, access, GUI control,
 * labels and default value. BuildParameterStructure140 first records the image size for the
 * version and stops there when lazyLoad is set. Otherwise it fills a SortedList keyed by display
 * position, with bit fields nested under COMPLEX entries in their own SortedList. It then fills
 * two current comboboxes from an enum, collects the base parameter IDs, and replaces the tree, its
 * flat form and the ID list in three version-keyed dictionaries.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;

public partial class FactoryParameterDMS
{

    /// <summary>
    /// MethodImplOptions.Synchronized on an instance method makes the runtime lock on this object
    /// for the whole call. Two concurrent builds on the same instance therefore run one after the
    /// other. The ContainsKey, Remove and Add sequences on the shared dictionaries cannot
    /// interleave with another synchronized call on this object. Methods that are not synchronized
    /// get no such protection when they touch the same dictionaries.
    /// </summary>
    [MethodImpl(MethodImplOptions.Synchronized)]
    private void BuildParameterStructure140(bool lazyLoad = false)
    {
        // Most parameter IDs are written as startId plus an offset, so startId + 92 is 7192. The
        // offsets do not follow key order. The four flags at keys 5 to 8 use +151 to +154, while
        // their neighbours at keys 1 to 4 use +1 to +4. The foreach and the base-parameter list
        // near the end use literal IDs such as 7192, not startId + 92. Changing startId moves the
        // definitions but not those literals, so both must be changed together.
        int startId = 7100;

        // This Version is the key into all four dictionaries the method writes. Version compares
        // by value, so any other new Version("1.4.0") finds the same entries. Version("1.4") would
        // not match, because its Build component is undefined while this one is 0. Callers must
        // therefore build the key from exactly three components.
        Version vFirmware = new Version("1.4.0");
        // Figure out how big a factory image for this firmware version is

        if (!dictFactoryImageSizes.ContainsKey(vFirmware))
        {
            // The size is added only when no entry exists yet, so the first registration for 1.4.0
            // wins and a later call never overwrites it. This differs from the three dictionaries
            // at the end, which are cleared and rewritten on every full build. The step runs
            // before the lazyLoad check, so even a lazy call leaves the image size for this
            // version available.
            dictFactoryImageSizes.Add(vFirmware, C_FACTORY_IMAGE_SIZE);
        }

        // A lazy call exists to register the image size without paying for the whole structure.
        // After it returns, oParameterSetDefinitionsDict, oParameterSetDefinitions and
        // ParameterBaseFWCalculation hold no entry for 1.4.0 unless an earlier full build stored
        // one. Code that looks those up must make sure a call with lazyLoad false has happened
        // first.
        if (lazyLoad)
        {
            // Leaving here skips every definition below, including the combobox filling and the
            // limit pass. Nothing about this version changes except the image-size entry made just
            // above.
            return;
        }

        /// List of parameters that are necessary for the calculation base FW parameters. This is now recalculated every time we
        /// build a new firmware parameter structure, which may not be neccessary since they are always the same.
        List<Int32> lstBaseParameterFWCalc = new List<Int32>();

        // oSortedList is the top-level tree that ends up stored for the version. Its key is the
        // entry's display position, equal to PCOrder for most entries, and SortedList keeps keys
        // ascending whatever the insertion order. SortedList.Add throws ArgumentException on a
        // duplicate key. Any copy-paste that reuses a key aborts the build before any dictionary
        // at the end is touched, leaving only the image size registered.
        SortedList<int, SParameterDefinition> oSortedList = new SortedList<int, SParameterDefinition>();

        // Start of parameter structure definition
        SortedList<int, SParameterDefinition> oTmpSortedList = new SortedList<int, SParameterDefinition>();

        // oParameter is reused for every top-level entry. Each block resets it with default before
        // setting fields, then passes it to oSortedList.Add. Blocks for COMPLEX entries set some
        // fields, build their children through oTemp, and only then finish oParameter. The
        // children use a separate variable, so the half-filled parent survives that interruption.
        SParameterDefinition oParameter;
        // oTemp holds one child bit field at a time for whichever COMPLEX parent is being built.
        // It is added to the current oTmpSortedList and then reset for the next child.
        SParameterDefinition oTemp;

        // -----------------------------------------------------------------------------------------
        //                           Start of parameter structure
        // -----------------------------------------------------------------------------------------

        oTmpSortedList = new SortedList<int, SParameterDefinition>();
        {
            // Resetting to default returns every field this block does not set to its default.
            // That covers HelpText fields on the padding entries, EnableComboboxValueEnter and
            // ComboboxTextFormat. Without the reset, values set by the previous child would carry
            // into this one.
            oTemp = default;

            // 7101 is the child's own ID, separate from the parent's ID 7100 (startId, set when
            // the parent is filled further down). Children are looked up by their own IDs, so a
            // child must not reuse its parent's number.
            oTemp.ParameterID = startId + 1;        // The ParameterID of this new parameter
            oTemp.Description = "productVariant";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            // BITELEMENT marks a field that occupies Bitcount bits starting at Bitoffset inside
            // the parent's word. productVariant takes 4 bits from offset 0, so bits 0 to 3, giving
            // raw values 0 to 15. The offsets of all children in one parent must not overlap.
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            oTemp.Bitcount = 4;
            oTemp.Bitoffset = 0;
            // Min and Max are left at 0 here, as on many entries. The whole tree passes through
            // SetMinMaxDataTypeLimits before it is stored. Read that method before assuming what 0
            // means for the range check. Entries that need a narrower range set it explicitly.
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            // ACL governs what the tool may do with the field. CustomerVisibility is NO_ACCESS on
            // every entry in this method, so none of these fields is exposed at customer level.
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            // A null delegate means the value goes between tool and image without a conversion
            // function. Entries that carry Scaling or Multiplier, or that need
            // ScaleToFWFunction/ScaleToPCFunction, assign both delegates explicitly.
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "Product Variant";
            oTemp.TextGerman = "Product Variant";
            oTemp.HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            oTemp.HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.PCOrder = 1;

            // The field is shown as a combobox. Its items come from ComboboxElements, and because
            // direct input is enabled below, a user can still type a value not in the list.
            oTemp.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
            // Only one enum item is offered. The 4-bit field itself can hold 0 to 15, so any other
            // variant can only be entered through the typed-value path enabled on the next line.
            oTemp.ComboboxElements = new List<Enum>() { EInternalProductVariant_Standard.STANDARD };
            oTemp.EnableComboboxValueInput = true;    // activate direct value input in Combobox (false means Combobox only)

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            // DefaultValue is the raw value the field gets in a fresh image.
            oTemp.DefaultValue = 0;

            // Key 1 places productVariant first among the children of app_firmware_identity.
            // Children are ordered by their own list's keys, independent of the top-level keys.
            oTmpSortedList.Add(1, oTemp);
        }


        // 2
        {
            oTemp = default;

            oTemp.ParameterID = startId + 2;        // The ParameterID of this new parameter
            oTemp.Description = "productType";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            // 12 bits starting at bit 4 cover bits 4 to 15 of the identity word, so raw values
            // range 0 to 4095. Together with productVariant this fills the low 16 bits.
            oTemp.Bitcount = 12;
            oTemp.Bitoffset = 4;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "Product Type";
            oTemp.TextGerman = "Product Type";
            oTemp.HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            oTemp.HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.PCOrder = 2;

            oTemp.InputControl = EInputControl.COMBOBOX;          //  Textbox, Combobox, Checkbox
            // The combobox offers five product types. With direct input enabled, any other 12-bit
            // value can still be typed.
            oTemp.ComboboxElements = new List<Enum>() {
                EInternalProductType.UNKNOWN,
                EInternalProductType.DMS_GENERIC,
                EInternalProductType.DMS_DMD500,
                EInternalProductType.DMS_DMD660,
                EInternalProductType.DMS_DMG90
            };
            oTemp.EnableComboboxValueInput = true;    // activate direct value input in Combobox (false means Combobox only)

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            // DefaultValue 13 cannot be an index into the five-item list, so it is the raw number
            // written into bits 4 to 15. Which item, if any, it matches depends on the numeric
            // values of EInternalProductType.
            oTemp.DefaultValue = 13;

            oTmpSortedList.Add(2, oTemp);
        }

        // 3
        {
            oTemp = default;

            oTemp.ParameterID = startId + 3;        // The ParameterID of this new parameter
            oTemp.Description = "firmwareType";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            // 8 bits from offset 16 cover bits 16 to 23, raw range 0 to 255.
            oTemp.Bitcount = 8;
            oTemp.Bitoffset = 16;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "Firmware Type";
            oTemp.TextGerman = "Firmware Type";
            oTemp.HelpTextEnglish = "Firmware Type";
            oTemp.HelpTextGerman = "Firmware Type";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.PCOrder = 3;

            oTemp.InputControl = EInputControl.COMBOBOX;          //  Textbox, Combobox, Checkbox
            oTemp.ComboboxElements = new List<Enum>() {
                EFWPlatformType.UNKNOWN,
                EFWPlatformType.OFFICE_PLATFORM,
                EFWPlatformType.OFFICE_MODULEKIT,
                EFWPlatformType.HOME_CARE_PLATFORM,
                EFWPlatformType.HOME_MODULEKIT,
                EFWPlatformType.HANDSET_PLATFORM
            };

            oTemp.EnableComboboxValueInput = true;    // activate direct value input in Combobox (false means Combobox only)

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            // The default is the raw value 2 in bits 16 to 23. Like the other identity defaults,
            // it is a number, not a list position.
            oTemp.DefaultValue = 2;

            oTmpSortedList.Add(3, oTemp);
        }

        // 4
        {
            oTemp = default;

            oTemp.ParameterID = startId + 4;        // The ParameterID of this new parameter
            oTemp.Description = "productLine";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            // 4 bits from offset 24 cover bits 24 to 27, raw range 0 to 15. That leaves bits 28 to
            // 31 for the four applicability flags that follow.
            oTemp.Bitcount = 4;
            oTemp.Bitoffset = 24;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "Product Line";
            oTemp.TextGerman = "Product Line";
            oTemp.HelpTextEnglish = "Product Line";
            oTemp.HelpTextGerman = "Product Line";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.PCOrder = 4;

            oTemp.InputControl = EInputControl.COMBOBOX;          //  Textbox, Combobox, Checkbox
            oTemp.ComboboxElements = new List<Enum>() {
                EProductLine.UNKNOWN,
                EProductLine.OFFICE,
                EProductLine.HOME_CARE,
                EProductLine.HANDSET
            };
            oTemp.EnableComboboxValueInput = true;    // activate direct value input in Combobox (false means Combobox only)

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            // Raw default 1 for the product line. These four identity fields sit in the same
            // 32-bit word, so their defaults together form the word's initial value.
            oTemp.DefaultValue = 1;

            oTmpSortedList.Add(4, oTemp);
        }

        // 5
        {
            oTemp = default;

            // This ID is startId + 151 = 7251, far from the +1 to +4 used by the four fields it
            // flags. The flags for productVariant, productType, firmwareType and productLine take
            // 7251 to 7254 in the same order as those fields.
            oTemp.ParameterID = startId + 151;        // The ParameterID of this new parameter
            oTemp.Description = "productVariantApplicable";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            // One bit at offset 28. The four flags at bits 28, 29, 30 and 31 complete the word: 4
            // + 12 + 8 + 4 + 4 = 32, matching the parent's Bitcount of 32.
            oTemp.Bitcount = 1;
            oTemp.Bitoffset = 28;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "productVariantApplicable";
            oTemp.TextGerman = "productVariantApplicable";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            oTemp.HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            oTemp.PCOrder = 5;

            // Single-bit fields are edited with a checkbox. ComboboxElements gets an empty list
            // rather than staying null.
            oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
            oTemp.ComboboxElements = new List<Enum>();    // not in use

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            // Default 0 leaves the flag cleared in a new image, so the field it belongs to starts
            // out flagged as not applicable.
            oTemp.DefaultValue = 0;

            oTmpSortedList.Add(5, oTemp);
        }

        // 6
        {
            oTemp = default;

            // ID 7252 pairs with productType (7102), just as 7251 pairs with productVariant.
            oTemp.ParameterID = startId + 152;        // The ParameterID of this new parameter
            oTemp.Description = "productTypeApplicable";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            oTemp.Bitcount = 1;
            // Bit 29, directly above the productVariant flag at bit 28.
            oTemp.Bitoffset = 29;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "productTypeApplicable";
            oTemp.TextGerman = "productTypeApplicable";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks).";
            oTemp.HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks).";
            oTemp.PCOrder = 6;

            oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
            oTemp.ComboboxElements = new List<Enum>();    // not in use

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            oTemp.DefaultValue = 0;

            oTmpSortedList.Add(6, oTemp);
        }

        // 7
        {
            oTemp = default;

            // ID 7253 is the applicability flag for firmwareType (7103).
            oTemp.ParameterID = startId + 153;        // The ParameterID of this new parameter
            oTemp.Description = "firmwareTypeApplicable";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            oTemp.Bitcount = 1;
            // Bit 30 of the identity word.
            oTemp.Bitoffset = 30;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "firmwareTypeApplicable";
            oTemp.TextGerman = "firmwareTypeApplicable";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            oTemp.HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            oTemp.PCOrder = 7;

            oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
            oTemp.ComboboxElements = new List<Enum>();    // not in use

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            oTemp.DefaultValue = 0;

            oTmpSortedList.Add(7, oTemp);
        }

        // 8
        {
            oTemp = default;

            // ID 7254 is the last of the four flags and pairs with productLine (7104).
            oTemp.ParameterID = startId + 154;        // The ParameterID of this new parameter
            oTemp.Description = "productLineApplicable";
            oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
            oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
            oTemp.ParameterList = null;

            oTemp.SignedEn = ESigned.UNSIGNED;
            oTemp.Bitcount = 1;
            // Bit 31 is the highest bit of the 32-bit identity word. No further child can be added
            // to this parent without widening Bitcount or moving other fields.
            oTemp.Bitoffset = 31;
            oTemp.Min = 0;
            oTemp.Max = 0;
            oTemp.Scaling = 0;
            oTemp.Multiplier = 0;
            oTemp.ACL = EAccessControls.READ_WRITE;
            oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
            oTemp.ConvertFunctionToFW = null;
            oTemp.ConvertFunctionToPC = null;

            oTemp.TextEnglish = "productLineApplicable";
            oTemp.TextGerman = "productLineApplicable";
            oTemp.GroupNameEnglish = "";
            oTemp.GroupNameGerman = "";
            oTemp.HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            oTemp.HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            oTemp.PCOrder = 8;

            oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
            oTemp.ComboboxElements = new List<Enum>();    // not in use

            oTemp.Unit = "";
            oTemp.NumericPrecision = 0;
            oTemp.DefaultValue = 0;

            oTmpSortedList.Add(8, oTemp);
        }

        // 0
        oParameter = default;
        // The parent takes startId itself, 7100. Its children use 7101 to 7104 and 7251 to 7254,
        // so none of them collides with it.
        oParameter.ParameterID = startId;        // The ParameterID of this new parameter
        oParameter.Description = "app_firmware_identity";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        // COMPLEX marks an entry whose value is made of the children in ParameterList. Each
        // child's Bitoffset is counted from bit 0 of this entry's 32 bits.
        oParameter.ParameterTypeEn = EFWParameterType.COMPLEX;
        // The parent keeps a reference to oTmpSortedList, not a copy of its contents. Every later
        // group of children therefore starts with a new list, so nothing added afterwards ends up
        // inside this identity word.
        oParameter.ParameterList = oTmpSortedList;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 32 bits equals the sum of the children's widths (4+12+8+4+1+1+1+1). The parent's width
        // and the children's offsets must stay consistent.
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "";
        oParameter.TextGerman = "";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        // PCOrder 0 together with key 0 puts the identity word at the very start of the top-level
        // order.
        oParameter.PCOrder = 0;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        // Key 0 is the lowest key, so this entry stays first in oSortedList whatever is added
        // later.
        oSortedList.Add(0, oParameter);
        // -----------------------------------------------------------------------------------------
        //                           End of parameter structure
        // -----------------------------------------------------------------------------------------

        // 10
        oParameter = default;
        // serial uses ID startId + 6 = 7106, and the top-level keys jump from 0 to 10. Keys only
        // need to be unique and ascending in the intended display order, not contiguous.
        oParameter.ParameterID = startId + 6;        // The ParameterID of this new parameter
        oParameter.Description = "serial";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // A full 32-bit unsigned field, raw range 0 to 4294967295. Bitoffset is 0 because it
        // stands alone rather than inside a COMPLEX word.
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Serial";
        oParameter.TextGerman = "Serial";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
        oParameter.HelpTextGerman = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
        oParameter.PCOrder = 10;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // 0 is the default, which the help text describes as the unused state.
        oParameter.DefaultValue = 0;

        oSortedList.Add(10, oParameter);

        // 11
        oParameter = default;
        // hardwareRevision is startId + 73 = 7173 but sits at key 11. The ID order and the key
        // order are unrelated here too.
        oParameter.ParameterID = startId + 73;        // The ParameterID of this new parameter
        oParameter.Description = "hardwareRevision";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 8 bits, raw 0 to 255. The default set further down is 1.
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Hardware Revision";
        oParameter.TextGerman = "Hardware Revision";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextGerman = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
        oParameter.HelpTextEnglish = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
        oParameter.PCOrder = 11;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 1;

        oSortedList.Add(11, oParameter);

        // 12
        oParameter = default;
        // The first of eight productionInfo words: ID 7107 at key 12. Each following block
        // advances both the key and the ID by 4 (16/7111, 20/7115, up to 40/7135).
        oParameter.ParameterID = startId + 7;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_0-3";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 32 bits per word. The eight words give 8 × 4 = 32 bytes, which the descriptions name as
        // bytes 0-3 through 28-31.
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        // READ only, unlike the READ_WRITE entries around it. All eight productionInfo words carry
        // this access.
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_0-3";
        oParameter.TextGerman = "ProductionInfo_0-3";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.PCOrder = 12;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        // Key 12 is followed by 16, 20 and so on. The gaps of 4 come from the key numbering chosen
        // here, not from any rule SortedList imposes.
        oSortedList.Add(12, oParameter);


        // 16
        oParameter = default;
        // Bytes 4 to 7: key 16 and ID 7111, each 4 above the previous block's 12 and 7107.
        oParameter.ParameterID = startId + 11;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_4-7";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        // Read-only like the first word.
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_4-7";
        oParameter.TextGerman = "ProductionInfo_4-7";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.PCOrder = 16;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(16, oParameter);

        // 20
        oParameter = default;
        // Bytes 8 to 11: key 20, ID 7115.
        oParameter.ParameterID = startId + 15;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_8-11";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_8-11";
        oParameter.TextGerman = "ProductionInfo_8-11";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.PCOrder = 20;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(20, oParameter);

        // 24
        oParameter = default;
        // Bytes 12 to 15: key 24, ID 7119.
        oParameter.ParameterID = startId + 19;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_12-15";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_12-15";
        oParameter.TextGerman = "ProductionInfo_12-15";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.PCOrder = 24;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(24, oParameter);

        // 28
        oParameter = default;
        // Bytes 16 to 19: key 28, ID 7123.
        oParameter.ParameterID = startId + 23;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_16-19";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_16-19";
        oParameter.TextGerman = "ProductionInfo_16-19";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 28;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(28, oParameter);

        // 32
        oParameter = default;
        // Bytes 20 to 23: key 32, ID 7127.
        oParameter.ParameterID = startId + 27;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_20-23";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_20-23";
        oParameter.TextGerman = "ProductionInfo_20-23";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";

        oParameter.PCOrder = 32;
        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(32, oParameter);



        // 36
        oParameter = default;
        // Bytes 24 to 27: key 36, ID 7131.
        oParameter.ParameterID = startId + 31;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_24-27";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_24-27";
        oParameter.TextGerman = "ProductionInfo_24-27";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 36;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(36, oParameter);

        // 40
        oParameter = default;
        // Bytes 28 to 31: key 40, ID 7135. This closes the run of eight read-only words.
        oParameter.ParameterID = startId + 35;        // The ParameterID of this new parameter
        oParameter.Description = "productionInfo_28-31";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "ProductionInfo_28-31";
        oParameter.TextGerman = "ProductionInfo_28-31";
        oParameter.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 40;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(40, oParameter);

        // 41
        oParameter = default;
        // An 8-bit padding entry with ID startId + 78 = 7178, at key 41 between the production
        // words and the BOM revision. Padding entries still need a unique key and ID, because both
        // lists reject duplicate keys.
        oParameter.ParameterID = startId + 78;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 41;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(41, oParameter);

        // 44
        oParameter = default;
        // The BOM revision uses ID 7177, one below the padding entry before it. The IDs are not
        // ascending in key order.
        oParameter.ParameterID = startId + 77;        // The ParameterID of this new parameter
        oParameter.Description = "billOfMaterialRevision";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 16 bits, raw 0 to 65535.
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Bill Of Material Rev";
        oParameter.TextGerman = "Bill Of Material Rev";
        oParameter.HelpTextEnglish = "Bill Of Material (BOM) Number of Product";
        oParameter.HelpTextGerman = "Bill Of Material (BOM) Number of Product";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";

        oParameter.PCOrder = 44;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(44, oParameter);

        // 50
        oParameter = default;
        // ID startId + 74 = 7174 heads the auto-flush word. Its children use 7175 and 7176.
        oParameter.ParameterID = startId + 74;        // The ParameterID of this new parameter
        oParameter.Description = "flashWriteAutoFlushTimeout";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        // The parent is declared COMPLEX here. Its ParameterList and remaining fields are set only
        // after the children block, because oParameter is not touched while oTemp is being filled.
        oParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

        // 51
        {
            // A new list is essential here. Without it the children would be appended to the list
            // already owned by app_firmware_identity, changing that earlier entry.
            oTmpSortedList = new SortedList<int, SParameterDefinition>();
            {
                oTemp=default;

                // ID 7175 at child key 51. Child keys here continue the top-level numbering
                // (parent 50, children 51 and 52), but that is not required.
                oTemp.ParameterID = startId + 75;        // The ParameterID of this new parameter
                oTemp.Description = "AutoFlushTimeout";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 15 bits from offset 0 cover bits 0 to 14, so the timeout can range from 0 to
                // 32767 ms. The help text gives 0 as switching the buffering off.
                oTemp.Bitcount = 15;
                oTemp.Bitoffset = 0;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "AutoFlushTimeout";
                oTemp.TextGerman = "AutoFlushTimeout";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
                oTemp.HelpTextGerman = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
                oTemp.PCOrder = 51;

                oTemp.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use

                // The unit label is for display only. No conversion delegate is set, so the stored
                // number is the millisecond count itself.
                oTemp.Unit = "ms";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(51, oTemp);
            }

            // 52
            {
                oTemp=default;

                oTemp.ParameterID = startId + 76;        // The ParameterID of this new parameter
                oTemp.Description = "AutoFlushTimeout Override";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // One bit at offset 15, the top bit of the 16-bit parent. 15 + 1 = 16 fills the
                // word exactly.
                oTemp.Bitcount = 1;
                oTemp.Bitoffset = 15;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "AutoFlushTimeout Override";
                oTemp.TextGerman = "AutoFlushTimeout Override";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"A boolean flag that must be set in order for the override to take effect.";
                oTemp.HelpTextGerman = @"A boolean flag that must be set in order for the override to take effect.";
                oTemp.PCOrder = 52;

                // The override flag is a checkbox. Per its help text, the timeout value only takes
                // effect while this bit is set.
                oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use

                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(52, oTemp);
            }
        }

        // Attaches the two children just built. From here this list belongs to the auto-flush
        // entry, and the next COMPLEX entry must create its own.
        oParameter.ParameterList = oTmpSortedList;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 16 bits equals the children's 15 + 1.
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "";
        oParameter.TextGerman = "";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 50;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        // Key 50 leaves a gap after 44. The next key is 90, which starts the current-measurement
        // block.
        oSortedList.Add(50, oParameter);

        // 90
        oParameter = default;
        // csaGain is startId + 58 = 7158. That literal appears in three of the groups collected
        // into the base-parameter list at the end, so its ID must stay in step with those groups.
        oParameter.ParameterID = startId + 58;        // The ParameterID of this new parameter
        oParameter.Description = "csaGain";   // The text shown in parameter gui (Mouse over) for this parameter
        // FW_PARAMETER classification, unlike the plain PARAMETER entries around it. The other
        // FW_PARAMETER entries here are the current-factor numerators and the full-range bits.
        oParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        // The range 10 to 20 spans the two gain items offered below.
        oParameter.Min = 10;
        oParameter.Max = 20;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        // Both directions go through the shared scale functions even though Scaling and Multiplier
        // are 0. What they then do with the value is decided inside those functions.
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Csa Gain";
        oParameter.TextGerman = "Csa Gain";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Gain for current sense amplifier";
        oParameter.HelpTextGerman = @"Gain for current sense amplifier";
        oParameter.PCOrder = 90;

        oParameter.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
        // Direct input is off, so only the two listed gains can be chosen.
        oParameter.EnableComboboxValueInput = false;
        oParameter.ComboboxElements = new List<Enum>()
        {
            ECSAGainValue.Gain_10,
            ECSAGainValue.Gain_20
        };

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default of 20 is the upper end of the allowed range.
        oParameter.DefaultValue = 20;

        oSortedList.Add(90, oParameter);

        // 91
        oParameter = default;
        // Padding byte with ID 7159, between the 8-bit gain and the 16-bit offset that follows.
        oParameter.ParameterID = startId + 59;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 91;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(91, oParameter);

        // 92
        oParameter = default;
        // initialOffset is ID 7160, stored as a signed 16-bit value with a displayed percentage.
        oParameter.ParameterID = startId + 60;        // The ParameterID of this new parameter
        oParameter.Description = "initialOffset";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Min 0 and Max 100 bound the percentage shown in the tool. The default of 40 lies inside
        // that range.
        oParameter.Max = 100;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Initial Offset";
        oParameter.TextGerman = "Initial Offset";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Initial offset value of current sense amplifier.";
        oParameter.HelpTextGerman = "Initial offset value of current sense amplifier.";
        oParameter.PCOrder = 92;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "%";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 40;

        oSortedList.Add(92, oParameter);

        // 93
        oParameter = default;
        // ID 7161 is the shunt calibration value. Its literal appears in four of the
        // base-parameter groups at the end.
        oParameter.ParameterID = startId + 61;        // The ParameterID of this new parameter
        oParameter.Description = "shuntValueCalibration";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 20;
        // Following the convention stated on other entries (Scaling -7 means multiply by 128), -12
        // means multiply by 4096. The default 3.5 mΩ gives 3.5 × 4096 = 14336, which fits in 16
        // bits.
        oParameter.Scaling = -12;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Shunt Value Calibration";
        oParameter.TextGerman = "Shunt Value Calibration";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
        oParameter.HelpTextGerman = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
        oParameter.PCOrder = 93;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "mΩ";
        // Five decimal places are shown, matching the fine steps of 1/4096, about 0.000244 mΩ,
        // that the -12 scaling allows.
        oParameter.NumericPrecision = 5;
        oParameter.DefaultValue = 3.5M;

        oSortedList.Add(93, oParameter);

        // 94
        oParameter = default;
        // factorIDc_numerator is ID 7162. Per the denominator help text, the factor is numerator /
        // 2^denominator: with defaults 292 and 13 that is 292 / 8192 ≈ 0.03564.
        oParameter.ParameterID = startId + 62;        // The ParameterID of this new parameter
        oParameter.Description = "factorIDc_numerator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "FactorIDc Numerator";
        oParameter.TextGerman = "FactorIDc Numerator";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to DC link current.";
        oParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to DC link current.";
        oParameter.PCOrder = 94;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default numerator of 292 pairs with the default exponent of 13 on the next entry.
        oParameter.DefaultValue = 292;

        oSortedList.Add(94, oParameter);

        // 95
        oParameter = default;
        oParameter.ParameterID = startId + 63;        // The ParameterID of this new parameter
        // ID 7163 holds the exponent, not the divisor itself. Entering 13 means dividing by 8192.
        // This ID is one of the literals in the base-parameter list.
        oParameter.Description = "factorIDc_denominator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 8 bits, raw 0 to 255. No conversion delegates, so the exponent is stored as typed.
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "FactorIDc Denominator";
        oParameter.TextGerman = "FactorIDc Denominator";
        oParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";

        oParameter.PCOrder = 95;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 13;

        oSortedList.Add(95, oParameter);

        // 96
        oParameter = default;
        // Padding byte with ID 7164, after the 8-bit denominator.
        oParameter.ParameterID = startId + 64;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 96;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(96, oParameter);


        // 97
        oParameter = default;
        // factor_numerator is ID 7165. With its default denominator exponent of 3 the factor is
        // 285 / 2^3 = 285 / 8 = 35.625.
        oParameter.ParameterID = startId + 65;        // The ParameterID of this new parameter
        oParameter.Description = "factor_numerator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Factor Numerator";
        oParameter.TextGerman = "Factor Numerator";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.";
        oParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.";
        oParameter.PCOrder = 97;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 285;

        oSortedList.Add(97, oParameter);

        // 98
        oParameter = default;
        // ID 7166 is the exponent for factor_numerator and appears in the base-parameter list.
        oParameter.ParameterID = startId + 66;        // The ParameterID of this new parameter
        oParameter.Description = "factor_denominator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Factor Denominator";
        oParameter.TextGerman = "Factor Denominator";
        oParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";

        oParameter.PCOrder = 98;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default exponent is 3, so the divisor is 8.
        oParameter.DefaultValue = 3;

        oSortedList.Add(98, oParameter);

        // 99
        oParameter = default;
        // Padding byte with ID 7167.
        oParameter.ParameterID = startId + 67;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 99;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(99, oParameter);


        // 100
        oParameter = default;
        // factor1_numerator is ID 7168. With default exponent 6 the factor is 4464 / 64 = 69.75.
        oParameter.ParameterID = startId + 68;        // The ParameterID of this new parameter
        oParameter.Description = "factor1_numerator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Factor1 Numerator";
        oParameter.TextGerman = "Factor1 Numerator";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
        oParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
        oParameter.PCOrder = 100;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 4464;

        oSortedList.Add(100, oParameter);

        // 101
        oParameter = default;
        // ID 7169 is the exponent for factor1 and one of the base-parameter literals.
        oParameter.ParameterID = startId + 69;        // The ParameterID of this new parameter
        oParameter.Description = "factor1_denominator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Factor1 Denominator";
        oParameter.TextGerman = "Factor1 Denominator";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.PCOrder = 101;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default exponent is 6, so the divisor is 64.
        oParameter.DefaultValue = 6;

        oSortedList.Add(101, oParameter);

        // 102
        oParameter = default;
        // Padding byte with ID 7170.
        oParameter.ParameterID = startId + 70;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 102;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(102, oParameter);


        // 103
        oParameter = default;
        // factor2_numerator is ID 7171. With default exponent 5 the factor is 1578 / 32 = 49.3125.
        oParameter.ParameterID = startId + 71;        // The ParameterID of this new parameter
        oParameter.Description = "factor2_numerator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Factor2 Numerator";
        oParameter.TextGerman = "Factor2 Numerator";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
        oParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
        oParameter.PCOrder = 103;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 1578;

        oSortedList.Add(103, oParameter);

        // 104
        oParameter = default;
        // ID 7172 is the exponent for factor2 and the last denominator in the base-parameter list.
        oParameter.ParameterID = startId + 72;        // The ParameterID of this new parameter
        oParameter.Description = "factor2_denominator";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Factor2 Denominator";
        oParameter.TextGerman = "Factor2 Denominator";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
        oParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";

        oParameter.PCOrder = 104;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default exponent is 5, so the divisor is 32.
        oParameter.DefaultValue = 5;

        oSortedList.Add(104, oParameter);

        // 105
        oParameter = default;
        // This padding byte jumps to ID startId + 160 = 7260. The following entries use 7259 and
        // 7261, so IDs in this stretch run out of key order.
        oParameter.ParameterID = startId + 160;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 105;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(105, oParameter);

        // 106
        oParameter = default;
        // currentSampleShift is ID 7259 and holds a signed sample-point offset.
        oParameter.ParameterID = startId + 159;        // The ParameterID of this new parameter
        oParameter.Description = "currentSampleShift";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        // -128 to 127 is exactly the range of a signed 8-bit value. At the 20 MHz tick of the help
        // text, one tick is 50 ns, so the span is -6.4 µs to +6.35 µs.
        oParameter.Min = -128;
        oParameter.Max = 127;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "currentSampleShift";
        oParameter.TextGerman = "currentSampleShift";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks";
        oParameter.HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks";
        oParameter.PCOrder = 106;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(106, oParameter);

        // 107
        oParameter = default;
        // Padding byte with ID 7261.
        oParameter.ParameterID = startId + 161;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 107;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(107, oParameter);

        // 110
        // BLDC specific
        oParameter = default;
        // numberOfPolePairs is ID 7191 and begins the motor-specific entries at key 110.
        oParameter.ParameterID = startId + 91;        // The ParameterID of this new parameter
        oParameter.Description = "numberOfPolePairs";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        // Min 1 excludes zero pole pairs. Max 255 is the 8-bit limit.
        oParameter.Min = 1;
        oParameter.Max = 255;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Number Of Pole Pairs";
        oParameter.TextGerman = "Number Of Pole Pairs";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Number of pole pairs of rotor of the motor.";
        oParameter.HelpTextGerman = "Number of pole pairs of rotor of the motor.";
        oParameter.PCOrder = 110;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 2;

        oSortedList.Add(110, oParameter);


        // 120
        oParameter = default;
        // The charge-current selector is ID 7192. The combobox-filling loop near the end matches
        // this literal, and so does the base-parameter list. Changing the ID here without changing
        // both literals leaves the combobox empty.
        oParameter.ParameterID = startId + 92;        // The ParameterID of this new parameter
        oParameter.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Max 59 allows selector values 0 to 59 inside the 8-bit field.
        oParameter.Max = 59;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        // Conversion delegates are set, so values pass through the shared scale functions with
        // zero Scaling and Multiplier.
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
        oParameter.TextEnglish = "Bridge Driver Charge Current";
        oParameter.TextGerman = "Bridge Driver Charge Current";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
        oParameter.HelpTextGerman = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
        oParameter.PCOrder = 120;

        // A combobox whose items are supplied later from EChargeDischargeCurrent.
        oParameter.InputControl = EInputControl.COMBOBOX;      //  Textbox, Combobox, Checkbox

        // Because direct input is off, the user can only pick from the enum items added later.
        oParameter.EnableComboboxValueInput = false;    // activate direct value input in Combobox (false means Combobox only)

        // Enter handling is enabled even though typed input is disabled above. The two flags are
        // independent fields.
        oParameter.EnableComboboxValueEnter = true;    // activate Enter event in direct value input in Combobox

        // Use the DisplayMember for the proper display in the combobox
        oParameter.DisableComboboxShowValue = true;    // disable showing additionally the value of the combobox (value from DisplayMember)

        // First, the elements get filtered, e.g. "Current_44_3mA" will be converted to "44.3" as string. This string will be parsed then in the GUI.
        oParameter.ComboboxTextFormat = (value) => value
            .Replace("Current_", "")            // i.e. "Current_44_3mA" -> "44_3mA"
            .Replace("mA", "")                  // i.e. "44_3mA" -> "44_3"
            .Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString()); // i.e. "44_3" -> "44.3"

        // The list starts empty and is filled by the loop near the end, which adds the enum values
        // to this same list object. The loop runs on every full build, but each build creates a
        // fresh empty list here, so the items are not added twice.
        oParameter.ComboboxElements = new List<Enum>() { };
        oParameter.Unit = "mA";
        oParameter.NumericPrecision = 0;
        // The raw default of 25 is stored as is. The formatting lambda above turns names like
        // Current_44_3mA into 44.3, or 44,3 under a culture whose decimal separator is a comma, so
        // the GUI parses them with the same culture.
        oParameter.DefaultValue = 25;

        oSortedList.Add(120, oParameter);

        // 121
        oParameter = default;
        // The discharge-current selector is ID 7194, matched by the same loop and the
        // base-parameter list as 7192.
        oParameter.ParameterID = startId + 94;        // The ParameterID of this new parameter
        oParameter.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Same 0 to 59 selector range as the charge current.
        oParameter.Max = 59;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
        oParameter.TextEnglish = "Bridge Driver Discharge Current";
        oParameter.TextGerman = "Bridge Driver Discharge Current";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
        oParameter.HelpTextGerman = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
        oParameter.PCOrder = 122;

        oParameter.InputControl = EInputControl.COMBOBOX;      //  Textbox, Combobox, Checkbox

        // As for the charge current, only enum items can be picked.
        oParameter.EnableComboboxValueInput = false;    // activate direct value input in Combobox (false means Combobox only)

        oParameter.EnableComboboxValueEnter = true;    // activate Enter event in direct value input in Combobox

        // Use the DisplayMember for the proper display in the combobox
        oParameter.DisableComboboxShowValue = true;    // disable showing additionally the value of the combobox (value from DisplayMember)

        // First, the elements get filtered, e.g. "Current_44_3mA" will be converted to "44.3" as string. This string will be parsed then in the GUI.
        oParameter.ComboboxTextFormat = (value) => value
            .Replace("Current_", "")            // i.e. "Current_44_3mA" -> "44_3mA"
            .Replace("mA", "")                  // i.e. "44_3mA" -> "44_3"
            .Replace("_", NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString()); // i.e. "44_3" -> "44.3"

        // Empty for now. The loop near the end fills it from EChargeDischargeCurrent because this
        // entry's ID is 7194.
        oParameter.ComboboxElements = new List<Enum>() { };
        oParameter.Unit = "mA";
        oParameter.NumericPrecision = 0;
        // The same raw default, 25, as the charge current.
        oParameter.DefaultValue = 25;

        // Key 121 follows the charge current at key 120. The full-range word that both depend on
        // comes next at key 122.
        oSortedList.Add(121, oParameter);

        // 122
        oParameter = default;
        // ID startId + 162 = 7262 heads an 8-bit word holding the two full-range bits for the
        // charge and discharge currents.
        oParameter.ParameterID = startId + 162;        // The ParameterID of this new parameter
        oParameter.Description = "bdrvIchargeDischargeFullRange";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
        // COMPLEX and FW_PARAMETER together. Its two children are FW_PARAMETER as well.
        oParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

        // 123
        {
            // A new list again keeps these bits out of the drain-source or earlier children lists.
            oTmpSortedList = new SortedList<int, SParameterDefinition>();
            {
                oTemp=default;

                // ID 7193 sits directly after the charge selector's 7192, pairing selector and
                // range bit by number.
                oTemp.ParameterID = startId + 93;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvChargeCurrent_bdrvIchargeFullRange";
                oTemp.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // One bit at offset 0 of the 8-bit word. Max 1 limits it to 0 or 1.
                oTemp.Bitcount = 1;
                oTemp.Bitoffset = 0;
                oTemp.Min = 0;
                oTemp.Max = 1;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                // Even a single bit is routed through the scale functions here, unlike the other
                // bit elements, which have no delegates.
                oTemp.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
                oTemp.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
                oTemp.TextEnglish = "bdrvIchargeFullRange";
                oTemp.TextGerman = "bdrvIchargeFullRange";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"";
                oTemp.HelpTextGerman = @"";
                oTemp.PCOrder = 123;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();     // not in use
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(123, oTemp);
            }

            // 124
            {
                oTemp=default;

                // ID 7195 pairs with the discharge selector 7194.
                oTemp.ParameterID = startId + 95;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange";
                oTemp.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 1;
                // Bit 1, right above the charge bit. Bits 2 to 7 of the parent have no child.
                oTemp.Bitoffset = 1;
                oTemp.Min = 0;
                oTemp.Max = 1;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
                oTemp.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
                oTemp.TextEnglish = "bdrvIdischargeFullRange";
                oTemp.TextGerman = "bdrvIdischargeFullRange";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"";
                oTemp.HelpTextGerman = @"";
                oTemp.PCOrder = 124;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();     // not in use
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(124, oTemp);
            }

        }

        // Attaches the two range bits to the 8-bit parent.
        oParameter.ParameterList = oTmpSortedList;


        oParameter.SignedEn = ESigned.UNSIGNED;
        // The parent is 8 bits wide although only bits 0 and 1 are defined. The unlisted upper
        // bits are not editable through this tree.
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "";
        oParameter.TextGerman = "";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 122;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        // Key 122 holds the range word. The keys and IDs keep each selector next to its range bit
        // in the display order.
        oSortedList.Add(122, oParameter);

        // 125
        oParameter = default;
        // bdrvDeadTime is ID 7196, displayed in µs with two decimals.
        oParameter.ParameterID = startId + 96;        // The ParameterID of this new parameter
        oParameter.Description = "bdrvDeadTime";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Max 12.75 times the Multiplier of 20 is 255, the largest unsigned 8-bit value, so the
        // two numbers are tied together. The default 1.8 gives 1.8 × 20 = 36.
        oParameter.Max = 12.75M;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 20;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Dead Time";
        oParameter.TextGerman = "Dead Time";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Dead time - the delay between switching the passive state to the active state of the PWM signal.";
        oParameter.HelpTextGerman = @"Dead time - the delay between switching the passive state to the active state of the PWM signal.";
        oParameter.PCOrder = 125;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "µs";
        oParameter.NumericPrecision = 2;
        oParameter.DefaultValue = 1.8M;

        oSortedList.Add(125, oParameter);

        // 126
        oParameter = default;
        // Charge-pump start-up time, ID 7237, stored as whole milliseconds 0 to 255.
        oParameter.ParameterID = startId + 137;        // The ParameterID of this new parameter
        oParameter.Description = "chargePumpStartupTimeMs";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 255;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Charge Pump ON Time";
        oParameter.TextGerman = "Charge Pump ON Time";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
        oParameter.HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
        oParameter.PCOrder = 126;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.Unit = "ms";
        oParameter.NumericPrecision = 0;
        // The default is 30 ms. No scaling, so the byte holds 30.
        oParameter.DefaultValue = 30;

        oSortedList.Add(126, oParameter);

        //  Drain-source monitoring settings
        // -----------------------------------------------------------------------------------------
        Int32 currentBaseParam;

        // 127
        currentBaseParam = startId + 138;
        // currentBaseParam, set just before this line to startId + 138 = 7238, becomes the parent
        // ID here. The nine children use 7239 to 7247 as currentBaseParam + 1 to + 9, so moving
        // the base moves them all.
        oParameter = default;
        oParameter.ParameterID = currentBaseParam;        // The ParameterID of this new parameter
        oParameter.Description = "drain_source_mon_settings";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        // A 16-bit COMPLEX word. Its nine children fill bits 0 to 15 with no gaps.
        oParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

        // 128
        {
            // A fresh list for the drain-source children, so the full-range bits above keep their
            // own list.
            oTmpSortedList = new SortedList<int, SParameterDefinition>();
            {
                oTemp=default;

                // ID 7239, bit 0: the switch that makes the override values in this word count.
                oTemp.ParameterID = currentBaseParam + 1;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvDsmonOverrideEnabled";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // One bit at offset 0, shown as a checkbox.
                oTemp.Bitcount = 1;
                oTemp.Bitoffset = 0;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Bridge Drv Drain-Source Mon";
                oTemp.TextGerman = "Bridge Drv Drain-Source Mon";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Enable override values for bridge driver drain-source monitoring.";
                oTemp.HelpTextGerman = @"Enable override values for bridge driver drain-source monitoring.";
                oTemp.PCOrder = 128;

                oTemp.InputControl = EInputControl.CHECKBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(128, oTemp);
            }

            // 129
            {
                oTemp=default;

                // ID 7240, the high-side filter time selector.
                oTemp.ParameterID = currentBaseParam + 2;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvDsmonHSFilterTime";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 2 bits at offset 1 cover bits 1 and 2, so four selections (0 to 3).
                oTemp.Bitcount = 2;
                oTemp.Bitoffset = 1;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Drain-Source Mon High Side Filter Time";
                oTemp.TextGerman = "Drain-Source Mon High Side Filter Time";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver drain-source monitoring high side filter time selection.";
                oTemp.HelpTextGerman = @"Bridge driver drain-source monitoring high side filter time selection.";
                oTemp.PCOrder = 129;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(129, oTemp);
            }

            // 130
            {
                oTemp=default;

                // ID 7241, the low-side filter time selector.
                oTemp.ParameterID = currentBaseParam + 3;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvDsmonLSFilterTime";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 2 bits at offset 3 cover bits 3 and 4.
                oTemp.Bitcount = 2;
                oTemp.Bitoffset = 3;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Drain-Source Mon Low Side Filter Time";
                oTemp.TextGerman = "Drain-Source Mon Low Side Filter Time";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver drain-source monitoring low side filter time selection.";
                oTemp.HelpTextGerman = @"Bridge driver drain-source monitoring low side filter time selection.";
                oTemp.PCOrder = 130;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(130, oTemp);
            }

            // 131
            {
                oTemp=default;

                // ID 7242, the blanking time selector.
                oTemp.ParameterID = currentBaseParam + 4;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvDsmonBlankingTime";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 2 bits at offset 5 cover bits 5 and 6.
                oTemp.Bitcount = 2;
                oTemp.Bitoffset = 5;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Drain-Source Mon Blanking Time";
                oTemp.TextGerman = "Drain-Source Mon Blanking Time";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver drain-source monitoring blanking time selection.";
                oTemp.HelpTextGerman = @"Bridge driver drain-source monitoring blanking time selection.";
                oTemp.PCOrder = 131;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(131, oTemp);
            }

            // 132
            {
                oTemp=default;

                // ID 7243, the voltage threshold selector.
                oTemp.ParameterID = currentBaseParam + 5;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvDsmonVThresh";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 3 bits at offset 7 cover bits 7 to 9, so eight selections (0 to 7).
                oTemp.Bitcount = 3;
                oTemp.Bitoffset = 7;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Drain-Source Mon Voltage Threshold";
                oTemp.TextGerman = "Drain-Source Mon Voltage Threshold";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver drain-source monitoring voltage threshold selection.";
                oTemp.HelpTextGerman = @"Bridge driver drain-source monitoring voltage threshold selection.";
                oTemp.PCOrder = 132;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(132, oTemp);
            }

            // 133
            {
                oTemp=default;

                // ID 7244 begins the cross-current protection fields inside the same word.
                oTemp.ParameterID = currentBaseParam + 6;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvCcpOverrideEnabled";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // Bit 10, a single flag shown as a checkbox.
                oTemp.Bitcount = 1;
                oTemp.Bitoffset = 10;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Cross-Current Protection Override";
                oTemp.TextGerman = "Cross-Current Protection Override";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver cross-current protection override enable.";
                oTemp.HelpTextGerman = @"Bridge driver cross-current protection override enable.";
                oTemp.PCOrder = 133;

                oTemp.InputControl = EInputControl.CHECKBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(133, oTemp);
            }

            // 134
            {
                oTemp=default;

                // ID 7245, the cross-current protection disable flag.
                oTemp.ParameterID = currentBaseParam + 7;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvCcpDisable";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // Bit 11, directly above the protection override bit.
                oTemp.Bitcount = 1;
                oTemp.Bitoffset = 11;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Disable Cross-Current Protection";
                oTemp.TextGerman = "Disable Cross-Current Protection";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver cross-current protection disable.";
                oTemp.HelpTextGerman = @"Bridge driver cross-current protection disable.";
                oTemp.PCOrder = 134;

                oTemp.InputControl = EInputControl.CHECKBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(134, oTemp);
            }

            // 135
            {
                oTemp=default;

                // ID 7246, the protection time selector.
                oTemp.ParameterID = currentBaseParam + 8;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvCcpTimsel";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 2 bits at offset 12 cover bits 12 and 13.
                oTemp.Bitcount = 2;
                oTemp.Bitoffset = 12;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Cross-Current Prot Time";
                oTemp.TextGerman = "Cross-Current Prot Time";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver cross-current protection time selection.";
                oTemp.HelpTextGerman = @"Bridge driver cross-current protection time selection.";
                oTemp.PCOrder = 135;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(135, oTemp);
            }

            // 136
            {
                oTemp=default;

                // ID 7247, the last child, currentBaseParam + 9.
                oTemp.ParameterID = currentBaseParam + 9;        // The ParameterID of this new parameter
                oTemp.Description = "bdrvCcpTimmul";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 2 bits at offset 14 cover bits 14 and 15. The widths 1+2+2+2+3+1+1+2+2 add up to
                // the parent's 16.
                oTemp.Bitcount = 2;
                oTemp.Bitoffset = 14;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "Cross-Current Prot Time Multiplier";
                oTemp.TextGerman = "Cross-Current Prot Time Multiplier";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Bridge driver cross-current protection time multiplier selection.";
                oTemp.HelpTextGerman = @"Bridge driver cross-current protection time multiplier selection.";
                oTemp.PCOrder = 136;

                oTemp.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(136, oTemp);
            }
        }
        // Attaches the nine drain-source children to the parent started earlier.
        oParameter.ParameterList = oTmpSortedList;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 16 bits must equal the total width of the children. Adding a child would need a wider
        // parent or a narrower sibling.
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "";
        oParameter.TextGerman = "";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 127;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        // Key 127 places this word right after the charge-pump time at key 126.
        oSortedList.Add(127, oParameter);


        // 140
        oParameter = default;
        // productionTestMode is ID 7197. The help text gives 0 as switching production test
        // support off.
        oParameter.ParameterID = startId + 97;        // The ParameterID of this new parameter
        oParameter.Description = "productionTestMode";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Max 255 allows the full 8-bit range.
        oParameter.Max = 255;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Production Test Mode";
        oParameter.TextGerman = "Production Test Mode";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)";
        oParameter.HelpTextGerman = "Selects specific production test mode (0 to disable production test support)";
        oParameter.PCOrder = 140;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(140, oParameter);

        // 141
        oParameter = default;
        // Padding byte with ID 7188 at key 141, before the impulse-detection block starting at key
        // 150.
        oParameter.ParameterID = startId + 88;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 141;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(141, oParameter);

        // 150
        // Impulse detection
        oParameter = default;
        // sensorType is ID 7201 and opens the impulse-detection entries.
        oParameter.ParameterID = startId + 101;        // The ParameterID of this new parameter
        oParameter.Description = "sensorType";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 255;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Sensor Type";
        oParameter.TextGerman = "Sensor Type";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
        oParameter.HelpTextGerman = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
        oParameter.PCOrder = 150;

        oParameter.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
        // Three sensor types are offered. Direct input is off, so only these can be chosen.
        oParameter.ComboboxElements = new List<Enum>() { ESensorType.NONE, ESensorType.SINGLE, ESensorType.DUAL };
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The raw default is 2, stored as a number. Which of the three items it selects depends on
        // ESensorType's values.
        oParameter.DefaultValue = 2;

        oSortedList.Add(150, oParameter);

        // 151
        oParameter = default;
        // invertSensor is ID 7202. It is stored in a full byte but limited to 0 or 1 by Max and
        // edited as a checkbox.
        oParameter.ParameterID = startId + 102;
        oParameter.Description = "invertSensor";
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 1;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Invert Sensor";
        oParameter.TextGerman = "Invert Sensor";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
        oParameter.HelpTextGerman = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
        oParameter.PCOrder = 151;

        oParameter.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default is 1, so a new image starts with the inverted sensor setting on.
        oParameter.DefaultValue = 1;

        oSortedList.Add(151, oParameter);


        // 152
        oParameter = default;
        // speedFactorSlow is ID 7203, a filter weight shown with three decimals.
        oParameter.ParameterID = startId + 103;        // The ParameterID of this new parameter
        oParameter.Description = "speedFactorSlow";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 100;
        // With the ×128 conversion the existing comment states, the default 0.95 gives 0.95 × 128
        // = 121.6 before whatever rounding ScaleToFWFunction applies. Max 100 gives 12800, within
        // 16 bits.
        oParameter.Scaling = -7;    // -> multiply it by 128 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Speed Factor Slow Mode";
        oParameter.TextGerman = "Speed Factor Slow Mode";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
        oParameter.HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
        oParameter.PCOrder = 152;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "%";
        oParameter.NumericPrecision = 3;
        oParameter.DefaultValue = 0.95M;

        oSortedList.Add(152, oParameter);

        // 153
        oParameter = default;
        // speedFactorFast is ID 7204. It has the same range, precision and default as the slow
        // factor.
        oParameter.ParameterID = startId + 104;        // The ParameterID of this new parameter
        oParameter.Description = "speedFactorFast";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 100;
        // Scaling 0 here, so the value goes through the scale functions without the power-of-two
        // factor the slow mode's -7 carries.
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Speed Factor Fast Mode";
        oParameter.TextGerman = "Speed Factor Fast Mode";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
        oParameter.HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
        oParameter.PCOrder = 153;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "%";
        oParameter.NumericPrecision = 3;
        oParameter.DefaultValue = 0.95M;

        oSortedList.Add(153, oParameter);

        // 154
        oParameter = default;
        // impulseTimeoutInTicks is ID 7205, displayed in ms with two decimals and converted by the
        // shared scale functions.
        oParameter.ParameterID = startId + 105;        // The ParameterID of this new parameter
        oParameter.Description = "impulseTimeoutInTicks";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Max 1000 is well below the 16-bit limit. The default of 800 lies inside it.
        oParameter.Max = 1000;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Impulse Timeout";
        oParameter.TextGerman = "Impulse Timeout";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
        oParameter.HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
        oParameter.PCOrder = 154;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "ms";
        oParameter.NumericPrecision = 2;
        oParameter.DefaultValue = 800;

        oSortedList.Add(154, oParameter);

        // 155
        oParameter = default;
        // impulseTimeoutAfterStartInTicks is ID 7206. It allows the full 16-bit range, 0 to 65535.
        oParameter.ParameterID = startId + 106;        // The ParameterID of this new parameter
        oParameter.Description = "impulseTimeoutAfterStartInTicks";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0xFFFF;  // max 16 Bit
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Impulse Timeout After Start";
        oParameter.TextGerman = "Impulse Timeout After Start";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
        oParameter.HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
        oParameter.PCOrder = 155;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "ms";
        oParameter.NumericPrecision = 2;
        // The default is 1200, larger than the moving-phase default of 800 above.
        oParameter.DefaultValue = 1200;

        oSortedList.Add(155, oParameter);

        // 156
        oParameter = default;
        // directionMismatchTimeoutInTicks is ID 7207, also with the full 16-bit range.
        oParameter.ParameterID = startId + 107;        // The ParameterID of this new parameter
        oParameter.Description = "directionMismatchTimeoutInTicks";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0xFFFF; // max 16 Bit
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Direction Mismatch Timeout";
        oParameter.TextGerman = "Direction Mismatch Timeout";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Direction mismatch timeout";
        oParameter.HelpTextGerman = @"Direction mismatch timeout";
        oParameter.PCOrder = 156;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "ms";
        oParameter.NumericPrecision = 2;
        // The default is 3000, the largest of the three timeout defaults.
        oParameter.DefaultValue = 3000;

        oSortedList.Add(156, oParameter);

        // 157
        oParameter = default;
        // factAdaptiveTimeoutOn is ID 7208. It is stored in a byte, limited to 0 or 1 and shown as
        // a checkbox.
        oParameter.ParameterID = startId + 108;        // The ParameterID of this new parameter
        oParameter.Description = "factAdaptiveTimeoutOn";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 1;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Adaptive Timeout";
        oParameter.TextGerman = "Adaptive Timeout";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
        oParameter.HelpTextGerman = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
        oParameter.PCOrder = 157;

        oParameter.InputControl = EInputControl.CHECKBOX;        //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default is 1, so adaptive timeout starts enabled.
        oParameter.DefaultValue = 1;

        oSortedList.Add(157, oParameter);


        // 158
        oParameter = default;
        // factAdaptiveTimeout is ID 7209, the multiplier used while the flag above is on.
        oParameter.ParameterID = startId + 109;        // The ParameterID of this new parameter
        oParameter.Description = "factAdaptiveTimeout";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // With Scaling -3 (×8), Max 31.87 gives 31.87 × 8 = 254.96, just under the 8-bit limit of
        // 255. The default 2 gives 2 × 8 = 16.
        oParameter.Max = 31.87M;
        oParameter.Scaling = -3;    // -> multiply it by 8 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Factor Adaptive Timeout";
        oParameter.TextGerman = "Factor Adaptive Timeout";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
        oParameter.HelpTextGerman = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
        oParameter.PCOrder = 158;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "ms";
        oParameter.NumericPrecision = 3;
        oParameter.DefaultValue = 2;

        oSortedList.Add(158, oParameter);


        // 159
        oParameter = default;
        // minSpeedFastMode is ID 7210. It is stored in 16 bits, but Max 255 limits it to the low
        // byte's range.
        oParameter.ParameterID = startId + 110;        // The ParameterID of this new parameter
        oParameter.Description = "minSpeedFastMode";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 255;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Min Speed Fast Mode";
        oParameter.TextGerman = "Min Speed Fast Mode";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
        oParameter.HelpTextGerman = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
        oParameter.PCOrder = 159;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "imp/s";
        oParameter.NumericPrecision = 0;
        // The default is 25 imp/s, the speed threshold between SLOW and FAST mode.
        oParameter.DefaultValue = 25;

        oSortedList.Add(159, oParameter);


        // 160
        oParameter = default;
        // factFromLastSpeed1Imp is ID 7211, another ×128 factor.
        oParameter.ParameterID = startId + 111;        // The ParameterID of this new parameter
        oParameter.Description = "factFromLastSpeed1Imp";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 100;
        // With ×128, the default 10 gives 1280 and Max 100 gives 12800, both within 16 bits.
        oParameter.Scaling = -7;    // -> multiply it by 128 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Fact Last Speed - 1st Imp";
        oParameter.TextGerman = "Fact Last Speed - 1st Imp";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
        oParameter.HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
        oParameter.PCOrder = 160;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "%";
        oParameter.NumericPrecision = 2;
        oParameter.DefaultValue = 10;

        oSortedList.Add(160, oParameter);

        // 161
        oParameter = default;
        // factFromLastSpeed2Imp is ID 7212. Together with 7211 it covers the first two pulses
        // after a start.
        oParameter.ParameterID = startId + 112;        // The ParameterID of this new parameter
        oParameter.Description = "factFromLastSpeed2Imp";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 100;
        oParameter.Scaling = -7;    // -> multiply it by 128 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Fact Last Speed - 2nd Imp";
        oParameter.TextGerman = "Fact Last Speed - 2nd Imp";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
        oParameter.HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
        oParameter.PCOrder = 161;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "%";
        oParameter.NumericPrecision = 2;
        // With ×128, the default 25 gives 3200.
        oParameter.DefaultValue = 25;

        oSortedList.Add(161, oParameter);

        // 162
        oParameter = default;
        // sleepModeSampleDelay is ID 7213, a delay in µs passed through the scale functions with
        // zero Scaling and Multiplier.
        oParameter.ParameterID = startId + 113;        // The ParameterID of this new parameter
        oParameter.Description = "sleepModeSampleDelay";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Sleep Mode Sample Delay";
        oParameter.TextGerman = "Sleep Mode Sample Delay";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
        oParameter.HelpTextGerman = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
        oParameter.PCOrder = 162;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "µs";
        oParameter.NumericPrecision = 0;
        // The default of 2001 µs fits easily in 16 bits (max 65535).
        oParameter.DefaultValue = 2001;

        oSortedList.Add(162, oParameter);

        // 163
        oParameter = default;
        // impulsesPerMechanicalRevolution is ID 7214, stored as a plain byte.
        oParameter.ParameterID = startId + 114;        // The ParameterID of this new parameter
        oParameter.Description = "impulsesPerMechanicalRevolution";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Impulses per Mech Rev";
        oParameter.TextGerman = "Impulses per Mech Rev";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Conversion factor impulses to motor revolutions";
        oParameter.HelpTextGerman = @"Conversion factor impulses to motor revolutions";
        oParameter.PCOrder = 163;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "imp/rev";
        oParameter.NumericPrecision = 0;
        // The default is 2 imp/rev.
        oParameter.DefaultValue = 2;

        oSortedList.Add(163, oParameter);


        // 164
        oParameter = default;
        // Padding byte with ID 7215 at key 164, closing the impulse-detection block.
        oParameter.ParameterID = startId + 115;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 164;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(164, oParameter);

        // 170
        // VCP VMON calib
        oParameter = default;
        // The VCP offset is ID 7216. It has no conversion delegate assignment, so after the reset
        // both delegate fields keep their default values.
        oParameter.ParameterID = startId + 116;        // The ParameterID of this new parameter
        oParameter.Description = "calibrationValuesVcp.offset";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        // Signed 8 bits, raw -128 to 127. The default of 127 is the largest value this field can
        // hold, and the help text names it as the value that selects the factory calibration page.
        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;

        oParameter.TextEnglish = "VCP Offset";
        oParameter.TextGerman = "VCP Offset";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.PCOrder = 170;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 127;

        oSortedList.Add(170, oParameter);

        // 171
        oParameter = default;
        // The VCP gain is ID 7217. Its layout and its default of 127 are the same as the offset
        // above.
        oParameter.ParameterID = startId + 117;        // The ParameterID of this new parameter
        oParameter.Description = "calibrationValuesVcp.gain";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;

        oParameter.TextEnglish = "VCP Gain";
        oParameter.TextGerman = "VCP Gain";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.PCOrder = 171;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 127;

        oSortedList.Add(171, oParameter);

        // 172
        oParameter = default;
        // The Vmon offset is ID 7218, signed 8-bit with default 127.
        oParameter.ParameterID = startId + 118;        // The ParameterID of this new parameter
        oParameter.Description = "calibrationValuesVmon.offset";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;

        oParameter.TextEnglish = "Vmon Offset";
        oParameter.TextGerman = "Vmon Offset";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.PCOrder = 172;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 127;

        oSortedList.Add(172, oParameter);

        // 173
        oParameter = default;
        // The Vmon gain is ID 7219, the last of the four calibration bytes.
        oParameter.ParameterID = startId + 119;        // The ParameterID of this new parameter
        oParameter.Description = "calibrationValuesVmon.gain";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;

        oParameter.TextEnglish = "Vmon Gain";
        oParameter.TextGerman = "Vmon Gain";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
        oParameter.PCOrder = 173;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 127;

        oSortedList.Add(173, oParameter);


        // ADC2 Channel 4 (MON input = signal VDC)
        // -----------------------------------------------------------------------------------------
        // 180
        currentBaseParam = startId + 125;
        // currentBaseParam now moves to startId + 125 = 7225 for the ADC channel word. Its ten
        // children use 7226 to 7235.
        oParameter = default;
        oParameter.ParameterID = currentBaseParam;        // The ParameterID of this new parameter
        oParameter.Description = "mcalmeasurementcore_mon_settings";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        // A 32-bit COMPLEX word. Its children below fill bits 0 to 31 exactly.
        oParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

        // 181
        {
            // A new list, so the ADC children do not land in the drain-source list still
            // referenced by key 127.
            oTmpSortedList = new SortedList<int, SParameterDefinition>();
            {
                oTemp=default;

                // ID 7226, bit 0: turns use of calibration values on. The default is 1.
                oTemp.ParameterID = currentBaseParam + 1;        // The ParameterID of this new parameter
                oTemp.Description = "calibEnable";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 1;
                oTemp.Bitoffset = 0;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "calibEnable";
                oTemp.TextGerman = "calibEnable";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
                oTemp.PCOrder = 181;

                oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 1;

                oTmpSortedList.Add(181, oTemp);
            }
            // 182
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 2;        // The ParameterID of this new parameter
                oTemp.Description = "outputFilterSelect";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 1;
                // Bit 1, the hardware filter enable. Its default is also 1.
                oTemp.Bitoffset = 1;
                oTemp.Min = 0;
                oTemp.Max = 0;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "outputFilterSelect";
                oTemp.TextGerman = "outputFilterSelect";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
                oTemp.PCOrder = 182;

                oTemp.InputControl = EInputControl.CHECKBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 1;

                oTmpSortedList.Add(182, oTemp);
            }
            // 183
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 3;        // The ParameterID of this new parameter
                oTemp.Description = "lowerTriggerLevel";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 8 bits at offset 2 cover bits 2 to 9, raw range 0 to 255.
                oTemp.Bitcount = 8;
                oTemp.Bitoffset = 2;
                // Min 24 and Max 226 narrow the trigger level inside the 8-bit register range.
                oTemp.Min = 24;
                oTemp.Max = 226;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "lowerTriggerLevel";
                oTemp.TextGerman = "lowerTriggerLevel";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine +
                    @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                    @"That//s why the option of directly parameterizing the register value is provided.";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine +
                    @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                    @"That//s why the option of directly parameterizing the register value is provided.";
                oTemp.PCOrder = 183;

                oTemp.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                // The raw default of 115 is the undervoltage trigger level, below the upper
                // level's default of 145.
                oTemp.DefaultValue = 115;

                oTmpSortedList.Add(183, oTemp);
            }
            // 184
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 4;        // The ParameterID of this new parameter
                oTemp.Description = "upperTriggerLevel";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 8;
                // 8 bits at offset 10 cover bits 10 to 17, with the same 24 to 226 limits as the
                // lower level.
                oTemp.Bitoffset = 10;
                oTemp.Min = 24;
                oTemp.Max = 226;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "upperTriggerLevel";
                oTemp.TextGerman = "upperTriggerLevel";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation."+
                                        @"  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine +
                    @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                    @"That//s why the option of directly parameterizing the register value is provided.";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation." +
                                        @"  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine +
                    @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                    @"That//s why the option of directly parameterizing the register value is provided.";
                oTemp.PCOrder = 184;

                oTemp.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                // The default of 145 is above the lower level's 115, which keeps the window
                // between the two thresholds open.
                oTemp.DefaultValue = 145;

                oTmpSortedList.Add(184, oTemp);
            }
            // 185
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 5;        // The ParameterID of this new parameter
                oTemp.Description = "filterCoefficients";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 2 bits at offset 18 cover bits 18 and 19, four values, one per listed
                // coefficient.
                oTemp.Bitcount = 2;
                oTemp.Bitoffset = 18;
                oTemp.Min = 0;
                oTemp.Max = 3;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "filterCoefficients";
                oTemp.TextGerman = "filterCoefficients";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
                oTemp.PCOrder = 185;

                oTemp.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>() { EFilterCoefficientsWeight.ONE_HALF, EFilterCoefficientsWeight.ONE_QUARTER, EFilterCoefficientsWeight.ONE_EIGHTH, EFilterCoefficientsWeight.ONE_SIXTEENTH };
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                // The raw default of 2 is written into bits 18 and 19. Which weight it stands for
                // follows from EFilterCoefficientsWeight's values.
                oTemp.DefaultValue = 2;

                oTmpSortedList.Add(185, oTemp);
            }
            // 186
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 6;        // The ParameterID of this new parameter
                oTemp.Description = "lowerTriggerTime";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                // 3 bits at offset 20 cover bits 20 to 22, raw 0 to 7. Per the help text, 7 means
                // 1 << 7 = 128 samples.
                oTemp.Bitcount = 3;
                oTemp.Bitoffset = 20;
                oTemp.Min = 0;
                oTemp.Max = 7;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "lowerTriggerTime";
                oTemp.TextGerman = "lowerTriggerTime";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal."+
                                        @"  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal." +
                                        @"  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
                oTemp.PCOrder = 186;

                oTemp.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                // The default 0 means 1 << 0 = 1 sample, so no time filtering.
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(186, oTemp);
            }
            // 187
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 7;        // The ParameterID of this new parameter
                oTemp.Description = "lowerHysteresis";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 2;
                // 2 bits at offset 23 cover bits 23 and 24, one of four hysteresis options.
                oTemp.Bitoffset = 23;
                oTemp.Min = 0;
                oTemp.Max = 3;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "lowerHysteresis";
                oTemp.TextGerman = "lowerHysteresis";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
                oTemp.PCOrder = 187;

                oTemp.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 1;

                oTmpSortedList.Add(187, oTemp);
            }
            // 188
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 8;        // The ParameterID of this new parameter
                oTemp.Description = "upperTriggerTime";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 3;
                // 3 bits at offset 25 cover bits 25 to 27, the upper-threshold counterpart of the
                // lower trigger time.
                oTemp.Bitoffset = 25;
                oTemp.Min = 0;
                oTemp.Max = 7;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "upperTriggerTime";
                oTemp.TextGerman = "upperTriggerTime";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal."+
                                        @"  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal." +
                                        @"  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
                oTemp.PCOrder = 188;

                oTemp.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>();    // not in use
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(188, oTemp);
            }
            // 189
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 9;        // The ParameterID of this new parameter
                oTemp.Description = "upperHysteresis";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 2;
                // 2 bits at offset 28 cover bits 28 and 29, the upper hysteresis.
                oTemp.Bitoffset = 28;
                oTemp.Min = 0;
                oTemp.Max = 3;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "upperHysteresis";
                oTemp.TextGerman = "upperHysteresis";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
                oTemp.PCOrder = 189;

                oTemp.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 1;

                oTmpSortedList.Add(189, oTemp);
            }
            // 190
            {
                oTemp=default;

                oTemp.ParameterID = currentBaseParam + 10;        // The ParameterID of this new parameter
                oTemp.Description = "measurementMode";
                oTemp.ParamClassificationEn = EParameterClassification.PARAMETER;
                oTemp.ParameterTypeEn = EFWParameterType.BITELEMENT;
                oTemp.ParameterList = null;

                oTemp.SignedEn = ESigned.UNSIGNED;
                oTemp.Bitcount = 2;
                // 2 bits at offset 30 cover bits 30 and 31. Max 2 allows three of the four
                // possible codes, matching the three listed modes. The widths 1+1+8+8+2+3+2+3+2+2
                // total 32.
                oTemp.Bitoffset = 30;
                oTemp.Min = 0;
                oTemp.Max = 2;
                oTemp.Scaling = 0;
                oTemp.Multiplier = 0;
                oTemp.ACL = EAccessControls.READ_WRITE;
                oTemp.CustomerVisibility = EAccessControls.NO_ACCESS;
                oTemp.ConvertFunctionToFW = null;
                oTemp.ConvertFunctionToPC = null;

                oTemp.TextEnglish = "measurementMode";
                oTemp.TextGerman = "measurementMode";
                oTemp.GroupNameEnglish = "";
                oTemp.GroupNameGerman = "";
                oTemp.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
                oTemp.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
                oTemp.PCOrder = 190;

                oTemp.InputControl = EInputControl.COMBOBOX;     //  Textbox, Combobox, Checkbox
                oTemp.ComboboxElements = new List<Enum>() { EMeasurementMode.UPPER_LOWER_VOLT_LMT, EMeasurementMode.LOWER_VOLT_LIMIT, EMeasurementMode.UPPER_VOLT_LIMIT };
                oTemp.EnableComboboxValueInput = false;
                oTemp.Unit = "";
                oTemp.NumericPrecision = 0;
                oTemp.DefaultValue = 0;

                oTmpSortedList.Add(190, oTemp);
            }
        }
        // Attaches the ten ADC children to the parent with ID 7225.
        oParameter.ParameterList = oTmpSortedList;

        oParameter.SignedEn = ESigned.UNSIGNED;
        // 32 bits must match the children's total width of 32.
        oParameter.Bitcount = 32;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "";
        oParameter.TextGerman = "";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 180;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        // Key 180 is the last COMPLEX entry. Every later entry is a plain PARAMETER.
        oSortedList.Add(180, oParameter);

        // 200
        // DMS settings
        oParameter = default;
        // upperVsLimit is ID 7220 and opens the DMS settings at key 200.
        oParameter.ParameterID = startId + 120;        // The ParameterID of this new parameter
        oParameter.Description = "upperVsLimit";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 100;
        // Per the stated ×1024 conversion, the default of 31 V gives 31 × 1024 = 31744, within 16
        // bits.
        oParameter.Scaling = -10;    // -> multiply it by 1024 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Upper VS Limit";
        oParameter.TextGerman = "Upper VS Limit";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
        oParameter.HelpTextGerman = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
        oParameter.PCOrder = 200;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "V";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 31;

        oSortedList.Add(200, oParameter);

        // 201
        oParameter = default;
        // lowerVsLimit is ID 7221 and uses the same scaling as the upper limit.
        oParameter.ParameterID = startId + 121;        // The ParameterID of this new parameter
        oParameter.Description = "lowerVsLimit";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 100;
        oParameter.Scaling = -10;    // -> multiply it by 1024 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "Lower VS Limit";
        oParameter.TextGerman = "Lower VS Limit";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
        oParameter.HelpTextGerman = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
        oParameter.PCOrder = 201;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "V";
        oParameter.NumericPrecision = 0;
        // The default of 15 V gives 15 × 1024 = 15360, below the upper limit's 31744.
        oParameter.DefaultValue = 15;

        oSortedList.Add(201, oParameter);


        // 202
        oParameter = default;
        // bootErrorDetectionTimeout is ID 7222, stored in 16 bits without conversion.
        oParameter.ParameterID = startId + 122;        // The ParameterID of this new parameter
        oParameter.Description = "bootErrorDetectionTimeout";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        // Max 10000 ms. The default of 5000 lies inside it.
        oParameter.Max = 10000;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Boot Error Detection Time";
        oParameter.TextGerman = "Boot Error Detection Time";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Bootup blanking time for settings errors in measurements involving voltage.";
        oParameter.HelpTextGerman = @"Bootup blanking time for settings errors in measurements involving voltage.";
        oParameter.PCOrder = 202;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "ms";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 5000;

        oSortedList.Add(202, oParameter);



        // 205
        oParameter = default;
        // lockInAmpQuadraticCoefficient is ID 7248, a signed 16-bit coefficient.
        oParameter.ParameterID = startId + 148;        // The ParameterID of this new parameter
        oParameter.Description = "lockInAmpQuadraticCoefficient";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = -0.0015M;
        oParameter.Max = 0.0015M;
        // With ×32768, the limits ±0.0015 give about ±49.15, tiny compared with the signed 16-bit
        // range. The help text gives 0 as the value for a purely linear calculation.
        oParameter.Scaling = -15;    // -> multiply it by 32768 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "lockInAmpQuadraticCoefficient";
        oParameter.TextGerman = "lockInAmpQuadraticCoefficient";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
        oParameter.HelpTextGerman = @"Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
        oParameter.PCOrder = 205;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        // Four decimals are shown so that limits as small as 0.0015 stay visible.
        oParameter.NumericPrecision = 4;
        oParameter.DefaultValue = 0;

        oSortedList.Add(205, oParameter);

        // 206
        oParameter = default;
        // lockInAmpLinearCoefficient is ID 7249, signed 16-bit with ×4096 scaling.
        oParameter.ParameterID = startId + 149;        // The ParameterID of this new parameter
        oParameter.Description = "lockInAmpLinearCoefficient";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = -7;
        oParameter.Max = 7;
        // With ×4096, ±7 gives ±28672, inside the signed 16-bit range of -32768 to 32767. A limit
        // of 8 would need 32768, one past the top. The default 1 gives 4096.
        oParameter.Scaling = -12;    // -> multiply it by 4096 for calculations
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
        oParameter.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);

        oParameter.TextEnglish = "lockInAmpLinearCoefficient";
        oParameter.TextGerman = "lockInAmpLinearCoefficient";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
        oParameter.HelpTextGerman = @"Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
        oParameter.PCOrder = 206;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 4;
        oParameter.DefaultValue = 1;

        oSortedList.Add(206, oParameter);

        // 207
        oParameter = default;
        // lockInAmpConstant is ID 7250, a signed 16-bit term with no scaling and no conversion.
        oParameter.ParameterID = startId + 150;        // The ParameterID of this new parameter
        oParameter.Description = "lockInAmpConstant";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.SIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "lockInAmpConstant";
        oParameter.TextGerman = "lockInAmpConstant";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Constant term for quadratic polynomial calculation.";
        oParameter.HelpTextGerman = @"Constant term for quadratic polynomial calculation.";
        oParameter.PCOrder = 207;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(207, oParameter);

        // 208
        oParameter = default;
        // brokenSensorAbsLimit is ID 7255. It is an unsigned 16-bit field whose Max of 32767 is
        // the largest positive signed 16-bit value.
        oParameter.ParameterID = startId + 155;        // The ParameterID of this new parameter
        oParameter.Description = "brokenSensorAbsLimit";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 32767;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "brokenSensorAbsLimit";
        oParameter.TextGerman = "brokenSensorAbsLimit";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.";
        oParameter.HelpTextGerman = @"Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.";
        oParameter.PCOrder = 208;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        // The default of 29490 lies below Max 32767.
        oParameter.DefaultValue = 29490;

        oSortedList.Add(208, oParameter);


        // 209
        oParameter = default;
        // brokenSensorDeltaLimit is ID 7256, with the same 0 to 32767 range.
        oParameter.ParameterID = startId + 156;        // The ParameterID of this new parameter
        oParameter.Description = "brokenSensorDeltaLimit";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 32767;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "brokenSensorDeltaLimit";
        oParameter.TextGerman = "brokenSensorDeltaLimit";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.";
        oParameter.HelpTextGerman = @"Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.";
        oParameter.PCOrder = 209;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 9830;

        oSortedList.Add(209, oParameter);

        // 210
        oParameter = default;
        // brokenSensorHighpassFilterLimit is ID 7257, also limited to 0 to 32767.
        oParameter.ParameterID = startId + 157;        // The ParameterID of this new parameter
        oParameter.Description = "brokenSensorHighpassFilterLimit";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 16;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 32767;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "brokenSensorHighpassFilterLimit";
        oParameter.TextGerman = "brokenSensorHighpassFilterLimit";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.";
        oParameter.HelpTextGerman = @"Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.";
        oParameter.PCOrder = 210;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 1500;

        oSortedList.Add(210, oParameter);

        // 211
        oParameter = default;
        // The high-pass filter factor is ID 7258, a byte limited to 1 to 16. Zero is excluded by
        // Min.
        oParameter.ParameterID = startId + 158;        // The ParameterID of this new parameter
        oParameter.Description = "brokenSensorHighpassFilterFactor ";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 1;
        oParameter.Max = 16;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "brokenSensorHighpassFilterFactor ";
        oParameter.TextGerman = "brokenSensorHighpassFilterFactor ";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.HelpTextEnglish = @"Filter factor of the 1. order high-pass filter for the broken sensor detection.";
        oParameter.HelpTextGerman = @"Filter factor of the 1. order high-pass filter for the broken sensor detection.";
        oParameter.PCOrder = 211;

        oParameter.InputControl = EInputControl.TEXTBOX;      //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use
        oParameter.EnableComboboxValueInput = false;
        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 1;

        oSortedList.Add(211, oParameter);

        // 212
        oParameter = default;
        // The final padding byte has ID startId + 124 = 7224 and the highest key, 212, so it stays
        // last in oSortedList.
        oParameter.ParameterID = startId + 124;        // The ParameterID of this new parameter
        oParameter.Description = "Unused/Padding";   // The text shown in parameter gui (Mouse over) for this parameter
        oParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
        oParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
        oParameter.ParameterList = null;

        oParameter.SignedEn = ESigned.UNSIGNED;
        oParameter.Bitcount = 8;
        oParameter.Bitoffset = 0;
        oParameter.Min = 0;
        oParameter.Max = 0;
        oParameter.Scaling = 0;
        oParameter.Multiplier = 0;
        oParameter.ACL = EAccessControls.READ_WRITE;
        oParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        oParameter.ConvertFunctionToFW = null;
        oParameter.ConvertFunctionToPC = null;

        oParameter.TextEnglish = "Unused/Padding";
        oParameter.TextGerman = "Unused/Padding";
        oParameter.GroupNameEnglish = "";
        oParameter.GroupNameGerman = "";
        oParameter.PCOrder = 212;

        oParameter.InputControl = EInputControl.TEXTBOX;     //  Textbox, Combobox, Checkbox
        oParameter.ComboboxElements = new List<Enum>();    // not in use

        oParameter.Unit = "";
        oParameter.NumericPrecision = 0;
        oParameter.DefaultValue = 0;

        oSortedList.Add(212, oParameter);

        // The pass visits only the top-level entries of oSortedList, not children inside COMPLEX
        // lists. Both combobox targets are top-level entries.
        foreach (KeyValuePair<int, SParameterDefinition> item in oSortedList)
        {
            // 7192 and 7194 equal startId + 92 and startId + 94. The values come from
            // Enum.GetValues, which returns them ordered by their underlying numeric value. They
            // are added to the list object assigned to each entry's ComboboxElements, so the
            // stored entries see them.
            if (item.Value.ParameterID == 7192 || item.Value.ParameterID == 7194)
                item.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrent)).Cast<Enum>().ToList());
        }

        // Add new base FW parameters to list (unless already contained)
        // -----------------------------------------------------------------------------------------
        lstBaseParameterFWCalc.AddRange(new[] { 7192 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // The list is empty at the start of each call, and each AddRange skips IDs already
        // present. After these first two steps it holds 7192 and 7194, the charge and discharge
        // selectors.
        lstBaseParameterFWCalc.AddRange(new[] { 7194 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // 7158 is csaGain, 7161 the shunt calibration and 7163 the factorIDc exponent. After this
        // step the list holds 7192, 7194, 7158, 7161, 7163.
        lstBaseParameterFWCalc.AddRange(new[] { 7158, 7161, 7163 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // 7158 and 7161 are already present, so only 7166, the factor_numerator exponent, is
        // appended.
        lstBaseParameterFWCalc.AddRange(new[] { 7158, 7161, 7166 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // Again only the new ID, 7169 (factor1 exponent), is added.
        lstBaseParameterFWCalc.AddRange(new[] { 7158, 7161, 7169 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // Only 7172 (factor2 exponent) is new. The list now holds eight IDs.
        lstBaseParameterFWCalc.AddRange(new[] { 7158, 7161, 7172 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // 7161 is already present, so this step adds nothing.
        lstBaseParameterFWCalc.AddRange(new[] { 7161 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
        // No duplicates can remain after the guarded AddRange calls, so this keeps the same eight
        // IDs: 7192, 7194, 7158, 7161, 7163, 7166, 7169, 7172.
        lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();
        // -----------------------------------------------------------------------------------------




        oSortedList = SetMinMaxDataTypeLimits(oSortedList, true);


        // -----------------------------------------------------------------------------------------
        // Add parameter flat structure and tree structure to dictionary
        // -----------------------------------------------------------------------------------------

        if (oParameterSetDefinitionsDict.ContainsKey(vFirmware))
        {
            // Removing first lets the Add below succeed on a rebuild. Dictionary.Add throws
            // ArgumentException when the key already exists.
            oParameterSetDefinitionsDict.Remove(vFirmware);
        }
        // The flat form is derived from oSortedList after SetMinMaxDataTypeLimits has run, so it
        // reflects the adjusted limits.
        oParameterSetDefinitionsDict.Add(vFirmware, GetFlatParameterStructure(oSortedList, vFirmware));

        if (oParameterSetDefinitions.ContainsKey(vFirmware))
        {
            // The old tree is dropped so that the new one replaces it rather than colliding with
            // it.
            oParameterSetDefinitions.Remove(vFirmware);
        }
        // The stored tree is the same oSortedList object the flat form was built from, so both
        // describe one build.
        oParameterSetDefinitions.Add(vFirmware, oSortedList);

        if (ParameterBaseFWCalculation.ContainsKey(vFirmware))
        {
            // The base-parameter list for this version is replaced the same way as the two
            // structure dictionaries.
            ParameterBaseFWCalculation.Remove(vFirmware);
        }
        // The eight collected IDs are stored against 1.4.0, completing the three replacements made
        // on each full build.
        ParameterBaseFWCalculation.Add(vFirmware, lstBaseParameterFWCalc);
        // -----------------------------------------------------------------------------------------

    }
}
