/*
 * Builds and registers the factory-parameter layout for firmware release 0.4.0. A single
 * synchronized method first records the image size for that release. Unless a lazy load is
 * requested, it then builds a sorted list of parameter definitions keyed by order ID, with
 * bit-field children nested under three complex entries. After that it fills two comboboxes from
 * an enum, collects the absolute IDs that firmware-side calculations depend on, and applies
 * data-type limits. The finished structure goes into class-level per-release dictionaries in
 * nested and flattened form, together with the base-ID list, replacing any earlier 0.4.0 entries.
 */
#region Using Directives

#region System - Using Directives

using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Runtime.CompilerServices;

#endregion

#region GarroVik - Using Directives

#region Base

using GarroVik.Communication.Base;
using GarroVik.Communication.LIN.ParameterImage;
using GarroVik.Communication.Base.DataTypes;

#endregion

#region DataTypes

using GarroVik.FlashTool.DataTypes;

#endregion

#endregion

#endregion

namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// Represents factory parameters (related to the entire product configuration) for the LIN protocol.
    /// </summary>
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// Builds the parameter layout for firmware release 0.4.0 and registers it in the
        /// per-release dictionaries. The attribute takes a lock on this instance, so two threads
        /// cannot build or replace the 0.4.0 entries at the same time.
        /// </summary>
        [MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
        private void BuildParameterStructure040(bool lazyLoad = false)
        {
            // Every ParameterID below is this base plus an offset, so 0.4.0 IDs fall in 7100 and
            // up. The IDs listed near the end for firmware-side calculations are written out as
            // absolute numbers, so changing this base would leave that list pointing at the old
            // IDs.
            int _BaseParameterID = 7100;

            // This version is the key into dictFactoryImageSizes, oParameterSetDefinitionsDict,
            // oParameterSetDefinitions and ParameterBaseFWCalculation.
            Version _fwreleaseCurrentParameterSet = new Version("0.4.0");
            // The image size is registered before the lazy-load check, so the size of a 0.4.0
            // image is known even when its parameter set is never parsed. The ContainsKey guard
            // keeps repeated calls from throwing on a duplicate key.
            if (!dictFactoryImageSizes.ContainsKey(_fwreleaseCurrentParameterSet))
            {
                // The stored size is the class constant C_FACTORY_IMAGE_SIZE. It is not computed
                // from the Bitcount values defined below, so adding, removing or widening an entry
                // in this method leaves the registered size unchanged. Nothing in this method
                // compares the summed widths with that constant.
                dictFactoryImageSizes.Add(_fwreleaseCurrentParameterSet, C_FACTORY_IMAGE_SIZE);
            }

            // Do not parse parameter set in case of lazy loading
            if (lazyLoad)
            {
                // A lazy call returns after registering only the image size. The definition
                // dictionaries are left unchanged, so they hold whatever an earlier full build put
                // there, or nothing for 0.4.0.
                return;
            }

            // Collects the absolute parameter IDs that firmware-side calculations are based on. It
            // is filled near the end and stored under this version.
            List<int> lstBaseParameterFWCalc = new List<int>();
            // The keys in this list are order IDs, not ParameterIDs. SortedList keeps entries in
            // ascending key order and throws ArgumentException on a duplicate key, so each order
            // ID may be used only once per list.
            SortedList<int, SParameterDefinition> lstParameterStructure = new SortedList<int, SParameterDefinition>();

            // Same instance as lstParameterStructure under a second name. Entries added through
            // either name end up in the one list.
            SortedList<int, SParameterDefinition> _topLevelParameterList = lstParameterStructure;

            // IDL.Parameter.ID_APP_FW_IDENTITY - 'productVariant','productType','firmwareType', 'productLine' and 'reserved/unused'
            int _orderIDFirmwareIdentity = 0;
            // Complex entry at order ID 0. It owns no value of its own; its 32 bits are split into
            // the bit elements defined below.
            SParameterDefinition _lstFirmwareIdentityComplex = new SParameterDefinition();
            // 7100 + 0 gives 7100 for the container. Its five children take 7101 to 7105, so the
            // identity block uses the first six IDs of the 0.4.0 range.
            _lstFirmwareIdentityComplex.ParameterID = _BaseParameterID + 0;
            // Description carries the field name in the firmware's naming style. The container's
            // TextEnglish and TextGerman are set to empty strings further down, so the readable
            // labels sit on the children only.
            _lstFirmwareIdentityComplex.Description = "app_firmware_identity";
            // The container is classified as an ordinary PARAMETER, not FW_PARAMETER, so it is not
            // one of the values this method marks as calculated.
            _lstFirmwareIdentityComplex.ParamClassificationEn = EParameterClassification.PARAMETER;
            // COMPLEX marks an entry whose ParameterList holds child definitions. The list is
            // attached below through _lstFirmwareIdentityComplex.ParameterList, after all five
            // children have been added to it.
            _lstFirmwareIdentityComplex.ParameterTypeEn = EFWParameterType.COMPLEX;

            // 'productVariant', 'productType', 'firmwareType', 'productLine' and 'reserved/unused' are bit elements
            SortedList<int, SParameterDefinition> _bitStructure = new SortedList<int, SParameterDefinition>();
            // Order IDs inside a complex entry are keys of the child list only. They may repeat
            // the numbers of top-level keys without a collision.
            int _orderIDBitStructure = 1;
            // _lstParameter is the working variable for nearly every definition in the method.
            // Each entry gets a fresh instance from new before its fields are set, so reusing the
            // name does not change entries already added to a list.
            SParameterDefinition _lstParameter = new SParameterDefinition();
            // 7100 + 1 = 7101, the first child ID of the identity word.
            _lstParameter.ParameterID = _BaseParameterID + 1;
            _lstParameter.Description = "productVariant";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            // BITELEMENT definitions appear in this method only inside a COMPLEX parent's list.
            // Each one describes a slice of the parent's word through Bitoffset and Bitcount.
            _lstParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            // Leaf definitions carry no child list. In this method only the three COMPLEX entries
            // get a non-null ParameterList.
            _lstParameter.ParameterList = null;
            // Unsigned, so the 4-bit field holds 0..15.
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // Bit layout of the 32-bit identity word: productVariant 0..3 (4 bits), productType
            // 4..15 (12), firmwareType 16..23 (8), productLine 24..27 (4), reserved 28..31 (4).
            // 4+12+8+4+4 = 32 fills the word exactly. Each offset must equal the previous offset
            // plus its bit count.
            _lstParameter.Bitcount = 4;
            _lstParameter.Bitoffset = 0;
            // Min and Max are both left at 0 here, as on most entries. Compare entries with
            // explicit ranges, such as Max Acceleration at order ID 79 or the trigger levels at
            // order IDs 173 and 174.
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling 0 goes together with the null converter functions below. Scaled entries,
            // such as dcAcConversionFactor at order ID 60, set a non-zero Scaling and assign
            // ScaleToFWFunction and ScaleToPCFunction.
            _lstParameter.Scaling = 0;
            // Multiplier stays 0 on all bit elements. Only two definitions in this method set a
            // non-zero multiplier: rotationsTillSlidingFriction (1000) and bdrvDeadTime (10).
            _lstParameter.Multiplier = 0;
            // READ_WRITE lets the value be edited. The eight production-info words at order IDs 12
            // to 40 are the only definitions here that use READ.
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            // Every definition built in this method sets CustomerVisibility to NO_ACCESS. A
            // customer-visible field would be the first exception in the 0.4.0 layout.
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converter delegates, so no ScaleToFWFunction or ScaleToPCFunction callback is
            // attached to this bit field.
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            // English and German texts are identical throughout this method. Translating
            // TextGerman changes only the shown label, not the layout.
            _lstParameter.TextEnglish = "Product Variant";
            _lstParameter.TextGerman = "Product Variant";
            // Group names are empty on every entry in this method, so no grouping label is
            // supplied for 0.4.0.
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // PCOrder repeats the key this element gets in _bitStructure (1). The same pairing of
            // PCOrder and order ID holds for the other definitions in this method.
            _lstParameter.PCOrder = 1;
            // COMBOBOX with a list of enum values. The next lines set that list and allow typed
            // input.
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            // Only one enum entry is listed. Because EnableComboboxValueInput is set, other
            // numeric values can still be typed in.
            _lstParameter.ComboboxElements = new List<Enum>() { EInternalProductVariant_Standard.STANDARD };
            _lstParameter.EnableComboboxValueInput = true;
            _lstParameter.Unit = "";
            // Precision 0: an integer field with no decimals.
            _lstParameter.NumericPrecision = 0;
            // The default is the plain number 0. This code does not tie it to the enum member in
            // the combobox list.
            _lstParameter.DefaultValue = 0;
            // The child gets key 1 in _bitStructure. A second Add with a key already present would
            // throw ArgumentException, which is why each following element assigns
            // _orderIDBitStructure a new value first.
            _bitStructure.Add(_orderIDBitStructure, _lstParameter);

            // Key 2 in the child list, following productVariant.
            _orderIDBitStructure = 2;
            _lstParameter = new SParameterDefinition();
            // 7100 + 2 = 7102.
            _lstParameter.ParameterID = _BaseParameterID + 2;
            _lstParameter.Description = "productType";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // 12 bits allow values 0..4095 for the product type.
            _lstParameter.Bitcount = 12;
            // Offset 4 equals 0 + 4, the end of productVariant, so the two fields meet without a
            // gap or an overlap.
            _lstParameter.Bitoffset = 4;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Product Type";
            _lstParameter.TextGerman = "Product Type";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // PCOrder 2 matches the child key 2.
            _lstParameter.PCOrder = 2;
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            // Five product types are offered. Because typed input is enabled on the next line, a
            // 12-bit number outside this list can still be entered.
            _lstParameter.ComboboxElements = new List<Enum>() { EInternalProductType.UNKNOWN, 
                                                                EInternalProductType.DMS_GENERIC,
                                                                EInternalProductType.DMS_DMD500,
                                                                EInternalProductType.DMS_DMD660,
                                                                EInternalProductType.DMS_DMG90};
            _lstParameter.EnableComboboxValueInput = true;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The default is stored as a number, not as one of the listed enum members.
            _lstParameter.DefaultValue = 13;
            // Key 2 in the child list. Adding it under key 1 would throw, since productVariant
            // already holds that key.
            _bitStructure.Add(_orderIDBitStructure, _lstParameter);

            // Key 3 in the child list.
            _orderIDBitStructure = 3;
            _lstParameter = new SParameterDefinition();
            // 7100 + 3 = 7103.
            _lstParameter.ParameterID = _BaseParameterID + 3;
            _lstParameter.Description = "firmwareType";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // Eight bits allow 0..255 for the firmware type.
            _lstParameter.Bitcount = 8;
            // Offset 16 equals 4 + 12, the end of productType.
            _lstParameter.Bitoffset = 16;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Firmware Type";
            _lstParameter.TextGerman = "Firmware Type";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 3;
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            // Six platform entries. Value input is enabled just below, so numbers beyond these six
            // can also be set.
            _lstParameter.ComboboxElements = new List<Enum>() { EFWPlatformType.UNKNOWN,
                                                                EFWPlatformType.OFFICE_PLATFORM,
                                                                EFWPlatformType.OFFICE_MODULEKIT,
                                                                EFWPlatformType.HOME_CARE_PLATFORM,
                                                                EFWPlatformType.HOME_MODULEKIT,
                                                                EFWPlatformType.HANDSET_PLATFORM};
            _lstParameter.EnableComboboxValueInput = true;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The default is stored as a number, not as one of the listed enum members.
            _lstParameter.DefaultValue = 2;
            // Key 3 in _bitStructure.
            _bitStructure.Add(_orderIDBitStructure, _lstParameter);

            // Key 4 in the child list.
            _orderIDBitStructure = 4;
            _lstParameter = new SParameterDefinition();
            // 7100 + 4 = 7104.
            _lstParameter.ParameterID = _BaseParameterID + 4;
            _lstParameter.Description = "productLine";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // Four bits allow 0..15 for the product line.
            _lstParameter.Bitcount = 4;
            // Offset 24 equals 16 + 8, the end of firmwareType.
            _lstParameter.Bitoffset = 24;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Product Line";
            _lstParameter.TextGerman = "Product Line";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 4;
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            // Four product-line entries for a 4-bit field that could hold up to 16 values.
            _lstParameter.ComboboxElements = new List<Enum>() { EProductLine.UNKNOWN,
                                                                EProductLine.OFFICE,
                                                                EProductLine.HOME_CARE,
                                                                EProductLine.HANDSET };
            _lstParameter.EnableComboboxValueInput = true;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The default is stored as a number, not as one of the listed enum members.
            _lstParameter.DefaultValue = 1;
            // Key 4 in _bitStructure.
            _bitStructure.Add(_orderIDBitStructure, _lstParameter);

            // Key 5, the last child of the identity word.
            _orderIDBitStructure = 5;
            _lstParameter = new SParameterDefinition();
            // 7100 + 5 = 7105, the last ID of the identity block.
            _lstParameter.ParameterID = _BaseParameterID + 5;
            _lstParameter.Description = "reserved/unused";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // The top 4 bits complete the 32-bit word. Removing this element would leave bits
            // 28..31 undescribed.
            _lstParameter.Bitcount = 4;
            // Offset 28 equals 24 + 4. With 4 bits this ends at 28 + 4 = 32, the full width of the
            // parent word.
            _lstParameter.Bitoffset = 28;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Reserved/Unused";
            _lstParameter.TextGerman = "Reserved/Unused";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 5;
            // A plain text box. The reserved bits have no enum choices, so the combobox list below
            // is empty.
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>() { };
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            // Key 5 in _bitStructure. The child list is now complete with keys 1 to 5.
            _bitStructure.Add(_orderIDBitStructure, _lstParameter);

            // Attaches the finished child list to the container. The container itself is added to
            // the top-level list only after its remaining fields are set, at order ID 0.
            _lstFirmwareIdentityComplex.ParameterList = _bitStructure;
            // Unsigned 32-bit word. Bits 28..31 therefore do not act as a sign bit for the whole
            // word.
            _lstFirmwareIdentityComplex.SignedEn = ESigned.UNSIGNED;
            // 32 must equal the sum of the child bit counts (4+12+8+4+4).
            _lstFirmwareIdentityComplex.Bitcount = 32;
            // Top-level entries in this method use Bitoffset 0. Offsets inside a word matter only
            // for the BITELEMENT children.
            _lstFirmwareIdentityComplex.Bitoffset = 0;
            _lstFirmwareIdentityComplex.Min = 0;
            _lstFirmwareIdentityComplex.Max = 0;
            _lstFirmwareIdentityComplex.Scaling = 0;
            _lstFirmwareIdentityComplex.Multiplier = 0;
            _lstFirmwareIdentityComplex.ACL = EAccessControls.READ_WRITE;
            _lstFirmwareIdentityComplex.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstFirmwareIdentityComplex.ConvertFunctionToFW = null;
            _lstFirmwareIdentityComplex.ConvertFunctionToPC = null;
            // The container has no label of its own. The children provide the texts shown to the
            // user.
            _lstFirmwareIdentityComplex.TextEnglish = "";
            _lstFirmwareIdentityComplex.TextGerman = "";
            _lstFirmwareIdentityComplex.GroupNameEnglish = "";
            _lstFirmwareIdentityComplex.GroupNameGerman = "";
            // PCOrder 0 matches key 0, so the identity word comes first in both orderings.
            _lstFirmwareIdentityComplex.PCOrder = 0;
            // The container's input control is a text box with an empty list. Editing happens
            // through the child elements, which use comboboxes.
            _lstFirmwareIdentityComplex.InputControl = EInputControl.TEXTBOX;
            _lstFirmwareIdentityComplex.ComboboxElements = new List<Enum>();
            _lstFirmwareIdentityComplex.Unit = "";
            _lstFirmwareIdentityComplex.NumericPrecision = 0;
            // The children's defaults are 0, 13, 2, 1 and 0. Packed at their offsets they give 0 +
            // 13·2^4 + 2·2^16 + 1·2^24 = 208 + 131072 + 16777216 = 16908496 for the whole word.
            _lstFirmwareIdentityComplex.DefaultValue = 0;
            // Order ID 0 places the identity word first in the top-level list.
            _topLevelParameterList.Add(_orderIDFirmwareIdentity, _lstFirmwareIdentityComplex);
            // IDL.Parameter.ID_APP_FW_IDENTITY end

            _lstParameter = new SParameterDefinition();
            // From here on, top-level order IDs jump in steps (10, 11, 12..40, 41, 44, 50, ...).
            // The gaps are allowed; only the ascending order of the keys counts.
            int _orderIDTopLevelParamList = 10; // IDL.Parameter.ID_SERIAL
            // 7100 + 6 = 7106. The IDs then jump to 7173 for the next entry, so the ID sequence
            // does not follow the key sequence.
            _lstParameter.ParameterID = _BaseParameterID + 6;
            // The trailing comment names the firmware identifier that this key stands for.
            _lstParameter.Description = "serial"; // IDL.Parameter.ID_SERIAL
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            // PARAMETER as the type is a plain scalar field, as opposed to COMPLEX or BITELEMENT.
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // 32-bit unsigned serial number. The help text allows 0 as "unused".
            _lstParameter.Bitcount = 32;
            // A stand-alone field, so the offset is 0 and all 32 bits belong to this value.
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Serial";
            _lstParameter.TextGerman = "Serial";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // A verbatim string that spans source lines, so the line breaks and the leading
            // indentation spaces become part of the help text.
            _lstParameter.HelpTextEnglish = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            // The German help text is the English text, including the same embedded line breaks
            // and indentation.
            _lstParameter.HelpTextGerman = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            // PCOrder 10 matches key 10.
            _lstParameter.PCOrder = 10;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Default 0, which the help text names as the unused state.
            _lstParameter.DefaultValue = 0;
            // Key 10. Keys 1 to 9 are unused at top level, since the identity children's keys live
            // only in the child list.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 11 for the hardware revision.
            _orderIDTopLevelParamList = 11; // IDL.Parameter.ID_HARDWARE_REVISION
            _lstParameter = new SParameterDefinition();
            // ParameterIDs do not follow order IDs. Here +73 sits at order ID 11, so look up a
            // parameter by its ID, not by its position.
            _lstParameter.ParameterID = _BaseParameterID + 73;
            _lstParameter.Description = "hardwareRevision";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // Eight unsigned bits, so revisions 0..255.
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Hardware Revision";
            _lstParameter.TextGerman = "Hardware Revision";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // This entry sets HelpTextGerman before HelpTextEnglish. The order of these
            // assignments has no effect, because both are plain property sets.
            _lstParameter.HelpTextGerman = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            _lstParameter.HelpTextEnglish = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            // PCOrder 11 matches key 11.
            _lstParameter.PCOrder = 11;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Default revision 1.
            _lstParameter.DefaultValue = 1;
            // Key 11. The next free keys are taken by the production-info loop starting at 12.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Eight 32-bit production-info words. iCount 0..7 gives order IDs 12, 16, ..., 40 and
            // ParameterIDs base+7, +11, ..., +35 (7107..7135).
            for (int iCount = 0; iCount < 8; iCount++)
            {
                // The step of 4 in order IDs keeps the keys unique. The last key, 40, stays below
                // the next fixed key, 41.
                _orderIDTopLevelParamList = 12 + (iCount * 4); // IDL.Parameter.ID_PRODUCTION_INFO_X..
                // A fresh definition on every pass, so each of the eight words is a separate entry
                // in the list.
                _lstParameter = new SParameterDefinition();
                _lstParameter.ParameterID = _BaseParameterID + 7 + (iCount * 4);
                // The names cover byte ranges: iCount 0 gives "productionInfo_0-3" and iCount 7
                // gives "productionInfo_28-31", 32 bytes in total.
                _lstParameter.Description = "productionInfo_" + (iCount * 4) + "-" + (iCount * 4 + 3);
                // Classified as a plain PARAMETER, not FW_PARAMETER.
                _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
                _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
                _lstParameter.ParameterList = null;
                _lstParameter.SignedEn = ESigned.UNSIGNED;
                // Each production-info word is 32 bits wide, 4 bytes, which matches the 4-byte
                // ranges in the names.
                _lstParameter.Bitcount = 32;
                _lstParameter.Bitoffset = 0;
                _lstParameter.Min = 0;
                _lstParameter.Max = 0;
                _lstParameter.Scaling = 0;
                _lstParameter.Multiplier = 0;
                // Read-only in the tool, unlike the surrounding entries.
                _lstParameter.ACL = EAccessControls.READ;
                _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
                _lstParameter.ConvertFunctionToFW = null;
                _lstParameter.ConvertFunctionToPC = null;
                // Same byte-range text as the Description but capitalized. For iCount 2 this gives
                // "ProductionInfo_8-11".
                _lstParameter.TextEnglish = "ProductionInfo_" + (iCount * 4) + "-" + (iCount * 4 + 3);
                _lstParameter.TextGerman = "ProductionInfo_" + (iCount * 4) + "-" + (iCount * 4 + 3);
                _lstParameter.GroupNameEnglish = "";
                _lstParameter.GroupNameGerman = "";
                // The help text is joined with + into one line, unlike the verbatim multi-line
                // help texts elsewhere.
                _lstParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except" +
                    " for the possible use of regarding it as one large, unique number.";// IDL.Parameter.ID_PRODUCTION_INFO_X..
                _lstParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except" +
                    " for the possible use of regarding it as one large, unique number.";// IDL.Parameter.ID_PRODUCTION_INFO_X..
                // PCOrder uses the same formula as the key, so for iCount 5 both are 12 + 20 = 32.
                _lstParameter.PCOrder = 12 + (iCount * 4);
                _lstParameter.InputControl = EInputControl.TEXTBOX;
                _lstParameter.ComboboxElements = new List<Enum>();
                _lstParameter.Unit = "";
                _lstParameter.NumericPrecision = 0;
                _lstParameter.DefaultValue = 0;
                // Keys 12, 16, 20, 24, 28, 32, 36 and 40. None of them is reused by any other
                // top-level Add, so the eight calls cannot collide.
                _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);
            }
            // 8-bit padding entry. It keeps the following fields at the positions the firmware
            // image expects; removing it or changing its width shifts every later field.
            _orderIDTopLevelParamList = 41; // IDL.Parameter.ID_UNUSED
            // A new definition after the loop. The last loop instance (key 40) stays in the list
            // unchanged.
            _lstParameter = new SParameterDefinition();
            // 7100 + 78 = 7178. Each padding entry gets its own ID (7178, 7186, 7187, 7224, 7159,
            // 7164, 7167, 7170, 7190, 7188, 7215, 7236), so lookups by ID stay unambiguous even
            // though all twelve share the Description "Unused/Padding".
            _lstParameter.ParameterID = _BaseParameterID + 78;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // One byte. Up to here the widths from key 0 add up to 4 + 4 + 1 + 32 + 1 = 42 bytes.
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            // Padding is still marked READ_WRITE, like most entries.
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // PCOrder 41 matches key 41.
            _lstParameter.PCOrder = 41;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 44. Keys 42 and 43 stay unused, which the sorted list allows.
            _orderIDTopLevelParamList = 44; // IDL.Parameter.ID_BILL_OF_MATERIAL_REVISION
            _lstParameter = new SParameterDefinition();
            // 7100 + 77 = 7177.
            _lstParameter.ParameterID = _BaseParameterID + 77;
            _lstParameter.Description = "billOfMaterialRevision";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // 16-bit field: values 0..65535.
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Bill Of Material Rev";
            _lstParameter.TextGerman = "Bill Of Material Rev";
            // English and German help texts are the same string here.
            _lstParameter.HelpTextEnglish = "Bill Of Material (BOM) Number of Product";
            _lstParameter.HelpTextGerman = "Bill Of Material (BOM) Number of Product";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 44;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Default BOM revision 0.
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Complex 16-bit entry: a 15-bit timeout and a 1-bit override flag share one word.
            _orderIDTopLevelParamList = 50; // IDL.Parameter.ID_FLASH_WRITE_AUTO_FLUSH_TIMEOUT
            // A new instance for the auto-flush container. Its scalar fields are set only after
            // the two children are built, at the "write the two bit elements" step.
            _lstParameter = new SParameterDefinition();
            // 7100 + 74 = 7174 for the container. Its children take 7175 and 7176.
            _lstParameter.ParameterID = _BaseParameterID + 74;
            _lstParameter.Description = "flashWriteAutoFlushTimeout"; // IDL.Parameter.ID_FLASH_WRITE_AUTO_FLUSH_TIMEOUT
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            // COMPLEX: the 16-bit word is split into the two bit elements built next.
            _lstParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

            // AutoFlushtimeout and useOverride
            SortedList<int, SParameterDefinition> _AFTOvlStructure = new SortedList<int, SParameterDefinition>();
            // The child order IDs 51 and 52 belong to _AFTOvlStructure only. They do not clash
            // with top-level keys.
            int _orderId_AFTOvl = 51;
            // The children use their own variable, _lstParameter_AFTOvl, so _lstParameter keeps
            // pointing to the unfinished container.
            SParameterDefinition _lstParameter_AFTOvl = new SParameterDefinition();
            // 7100 + 75 = 7175.
            _lstParameter_AFTOvl.ParameterID = _BaseParameterID + 75;
            _lstParameter_AFTOvl.Description = "AutoFlushTimeout";
            _lstParameter_AFTOvl.ParamClassificationEn = EParameterClassification.PARAMETER;
            // BITELEMENT inside the auto-flush word.
            _lstParameter_AFTOvl.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AFTOvl.ParameterList = null;
            _lstParameter_AFTOvl.SignedEn = ESigned.UNSIGNED;
            // Bits 0..14 hold the timeout, so values up to 2^15-1 = 32767 ms fit in this field.
            _lstParameter_AFTOvl.Bitcount = 15;
            _lstParameter_AFTOvl.Bitoffset = 0;
            _lstParameter_AFTOvl.Min = 0;
            _lstParameter_AFTOvl.Max = 0;
            _lstParameter_AFTOvl.Scaling = 0;
            _lstParameter_AFTOvl.Multiplier = 0;
            _lstParameter_AFTOvl.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AFTOvl.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AFTOvl.ConvertFunctionToFW = null;
            _lstParameter_AFTOvl.ConvertFunctionToPC = null;
            _lstParameter_AFTOvl.TextEnglish = "AutoFlushTimeout";
            _lstParameter_AFTOvl.TextGerman = "AutoFlushTimeout";
            _lstParameter_AFTOvl.GroupNameEnglish = "";
            _lstParameter_AFTOvl.GroupNameGerman = "";
            // Verbatim multi-line help text, so the line break and the indentation become part of
            // the shown string.
            _lstParameter_AFTOvl.HelpTextEnglish = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
            _lstParameter_AFTOvl.HelpTextGerman = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
            _lstParameter_AFTOvl.PCOrder = 51;
            _lstParameter_AFTOvl.InputControl = EInputControl.TEXTBOX;
            _lstParameter_AFTOvl.ComboboxElements = new List<Enum>();
            // Displayed in milliseconds. Values up to 32767 fit the 15-bit field.
            _lstParameter_AFTOvl.Unit = "ms";
            _lstParameter_AFTOvl.NumericPrecision = 0;
            // Default 0, which the help text describes as the setting that turns write-back
            // buffering off.
            _lstParameter_AFTOvl.DefaultValue = 0;
            // Key 51 in the child list.
            _AFTOvlStructure.Add(_orderId_AFTOvl, _lstParameter_AFTOvl);

            // Key 52 for the override flag.
            _orderId_AFTOvl = 52;
            _lstParameter_AFTOvl = new SParameterDefinition();
            // 7100 + 76 = 7176.
            _lstParameter_AFTOvl.ParameterID = _BaseParameterID + 76;
            _lstParameter_AFTOvl.Description = "AutoFlushTimeout Override";
            _lstParameter_AFTOvl.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AFTOvl.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AFTOvl.ParameterList = null;
            _lstParameter_AFTOvl.SignedEn = ESigned.UNSIGNED;
            // Bit 15 is the override flag. 15+1 = 16 matches the parent Bitcount.
            _lstParameter_AFTOvl.Bitcount = 1;
            _lstParameter_AFTOvl.Bitoffset = 15;
            _lstParameter_AFTOvl.Min = 0;
            _lstParameter_AFTOvl.Max = 0;
            _lstParameter_AFTOvl.Scaling = 0;
            _lstParameter_AFTOvl.Multiplier = 0;
            _lstParameter_AFTOvl.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AFTOvl.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AFTOvl.ConvertFunctionToFW = null;
            _lstParameter_AFTOvl.ConvertFunctionToPC = null;
            _lstParameter_AFTOvl.TextEnglish = "AutoFlushTimeout Override";
            _lstParameter_AFTOvl.TextGerman = "AutoFlushTimeout Override";
            _lstParameter_AFTOvl.GroupNameEnglish = "";
            _lstParameter_AFTOvl.GroupNameGerman = "";
            _lstParameter_AFTOvl.HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect.";
            _lstParameter_AFTOvl.HelpTextGerman = "A boolean flag that must be set in order for the override to take effect.";
            _lstParameter_AFTOvl.PCOrder = 52;
            // One bit maps onto a checkbox's two states, 0 and 1.
            _lstParameter_AFTOvl.InputControl = EInputControl.CHECKBOX;
            _lstParameter_AFTOvl.ComboboxElements = new List<Enum>();
            _lstParameter_AFTOvl.Unit = "";
            _lstParameter_AFTOvl.NumericPrecision = 0;
            // The override is off by default, so by the help text the timeout value above has no
            // effect until this flag is set.
            _lstParameter_AFTOvl.DefaultValue = 0;
            // Key 52 completes the child list with two entries.
            _AFTOvlStructure.Add(_orderId_AFTOvl, _lstParameter_AFTOvl);

            // write the two bit elements into the parameter
            _lstParameter.ParameterList = _AFTOvlStructure;
            // The scalar fields of the container are set only now, after its children exist. The
            // variable still refers to the instance created at key 50.
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "";
            _lstParameter.TextGerman = "";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // PCOrder 50 matches the key the container is added under.
            _lstParameter.PCOrder = 50;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            // _orderIDTopLevelParamList is still 50 here; it was not changed while the child
            // elements were built.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 55 for a 16-bit padding entry. The widths from key 0 through this entry add up
            // to 4 + 4 + 1 + 32 + 1 + 2 + 2 + 2 = 48 bytes.
            _orderIDTopLevelParamList = 55; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 86 = 7186.
            _lstParameter.ParameterID = _BaseParameterID + 86;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // 16-bit padding; the same layout rule as the other padding entries applies.
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 55;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 60, a scaled 32-bit factor.
            _orderIDTopLevelParamList = 60; // IDL.Parameter.ID_DC_AC_CONVERSION_FACTOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 53 = 7153. This ID appears in three of the sets added to
            // lstBaseParameterFWCalc at the end.
            _lstParameter.ParameterID = _BaseParameterID + 53;
            _lstParameter.Description = "dcAcConversionFactor";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // 32 bits, the width used by most entries with Scaling -16 here, except
            // motorVoltageConstant and the two motor angles, which are 16-bit.
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // A negative Scaling together with ScaleToFWFunction and ScaleToPCFunction means the
            // stored integer and the displayed decimal differ. The conversion is done by those two
            // functions.
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Method groups bound to this instance. The definition keeps delegates that call back
            // into this object's ScaleToFWFunction and ScaleToPCFunction.
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "DC/AC Conversion Factor";
            _lstParameter.TextGerman = "DC/AC Conversion Factor";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // Help text states the intended default formula 2*sqrt(2).
            _lstParameter.HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)";
            _lstParameter.HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)";
            _lstParameter.PCOrder = 60;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            // Two decimals shown.
            _lstParameter.NumericPrecision = 2;
            // The help text names 2*sqrt(2), about 2.828. The default 2.82 is shown with
            // NumericPrecision 2.
            _lstParameter.DefaultValue = 2.82m;
            // Key 60.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 61.
            _orderIDTopLevelParamList = 61; // IDL.Parameter.ID_MIN_CURRENT_SLOW_DRIVE
            _lstParameter = new SParameterDefinition();
            // 7100 + 79 = 7179, listed as a calculation base in the first multi-ID set at the end.
            _lstParameter.ParameterID = _BaseParameterID + 79;
            _lstParameter.Description = "minCurrentSlowDrive";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            // Signed 16-bit: stored values range from -32768 to 32767 before scaling.
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            // Min and Max are both 0 here, as on most entries. SetMinMaxDataTypeLimits is called
            // on the whole structure near the end.
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling -9 is shared by all four current entries in amperes here: order IDs 61, 66,
            // 67 and 77.
            _lstParameter.Scaling = -9;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Min Current Slow Drive";
            _lstParameter.TextGerman = "Min Current Slow Drive";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Current needed to make the motor in the column at least turn without load";
            _lstParameter.HelpTextGerman = "Current needed to make the motor in the column at least turn without load";
            _lstParameter.PCOrder = 61;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            // Unit in amperes.
            _lstParameter.Unit = "A";
            _lstParameter.NumericPrecision = 2;
            // Default 0.8 A, shown as 0.80 with precision 2.
            _lstParameter.DefaultValue = 0.8m;
            // Key 61.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 62, 16-bit padding between two scaled fields.
            _orderIDTopLevelParamList = 62; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 87 = 7187.
            _lstParameter.ParameterID = _BaseParameterID + 87;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // Two bytes of padding. Changing this width shifts every following field.
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 62;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 63.
            _orderIDTopLevelParamList = 63; // IDL.Parameter.ID_CLAMP_TO_COIL_RESISTANCE_FACTOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 80 = 7180. It appears in five of the thirteen ID sets at the end, as often as
            // 7161.
            _lstParameter.ParameterID = _BaseParameterID + 80;
            _lstParameter.Description = "clampToCoilResistanceFactor";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Same Scaling -16 as the other 32-bit factors and resistances here.
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Clamp To Coil Resistance Factor";
            _lstParameter.TextGerman = "Clamp To Coil Resistance Factor";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // Help text only; the value is entered directly as a factor without a unit.
            _lstParameter.HelpTextEnglish = "Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology";
            _lstParameter.HelpTextGerman = "Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology";
            _lstParameter.PCOrder = 63;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 2;
            // NumericPrecision 2 shows this default as 0.67 in the tool.
            _lstParameter.DefaultValue = 0.667m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 64.
            _orderIDTopLevelParamList = 64; // IDL.Parameter.ID_MOTOR_DC_CLAMP_RESISTANCE
            _lstParameter = new SParameterDefinition();
            // 7100 + 81 = 7181, listed in three of the ID sets at the end.
            _lstParameter.ParameterID = _BaseParameterID + 81;
            _lstParameter.Description = "motorDcClampResistance";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Same Scaling -16 as the clamp-to-coil factor above.
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Motor DC Clamp Resistancer";
            _lstParameter.TextGerman = "Motor DC Clamp Resistancer";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "DC Resistance measured between two motor clamps";
            _lstParameter.HelpTextGerman = "DC Resistance measured between two motor clamps";
            _lstParameter.PCOrder = 64;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            // The unit string contains the non-ASCII Ω character, so the source file's encoding
            // must keep it intact.
            _lstParameter.Unit = "Ω";
            _lstParameter.NumericPrecision = 2;
            // The clamp resistances entered here feed the coil values at order IDs 73 and 74 (see
            // the help texts there).
            _lstParameter.DefaultValue = 0.65m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 65.
            _orderIDTopLevelParamList = 65; // IDL.Parameter.ID_MOTOR_AC_CLAMP_RESISTANCE
            _lstParameter = new SParameterDefinition();
            // 7100 + 82 = 7182, listed in two of the ID sets at the end.
            _lstParameter.ParameterID = _BaseParameterID + 82;
            _lstParameter.Description = "motorAcClampResistance";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Motor AC Clamp Resistancer";
            _lstParameter.TextGerman = "Motor AC Clamp Resistancer";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // The help text spells out the measurement formula: voltage difference over current
            // difference between high and low speed.
            _lstParameter.HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )";
            _lstParameter.HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )";
            _lstParameter.PCOrder = 65;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Ω";
            _lstParameter.NumericPrecision = 2;
            // Default 0.5 Ω, shown as 0.50.
            _lstParameter.DefaultValue = 0.5m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 66.
            _orderIDTopLevelParamList = 66; // IDL.Parameter.ID_CURRENT_FOR_MAX_ACCELERATION
            _lstParameter = new SParameterDefinition();
            // 7100 + 51 = 7151, one of the calculation base IDs at the end.
            _lstParameter.ParameterID = _BaseParameterID + 51;
            _lstParameter.Description = "currentForMaxAcceleration";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            // Signed 16-bit like the other current fields with Scaling -9.
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -9;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Current for Max Acceleration";
            _lstParameter.TextGerman = "Current for Max Acceleration";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 66;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "A";
            _lstParameter.NumericPrecision = 2;
            // Default 1.2 A, shown as 1.20.
            _lstParameter.DefaultValue = 1.2m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 67.
            _orderIDTopLevelParamList = 67; // IDL.Parameter.ID_ADDITIONAL_CURRENT_FOR_START_DRIVING
            _lstParameter = new SParameterDefinition();
            // 7100 + 83 = 7183, a calculation base ID at the end.
            _lstParameter.ParameterID = _BaseParameterID + 83;
            _lstParameter.Description = "additionalCurrentForStartDriving";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -9;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Additional Current for Start Driving";
            _lstParameter.TextGerman = "Additional Current for Start Driving";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 67;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "A";
            _lstParameter.NumericPrecision = 2;
            // Default 0.5 A.
            _lstParameter.DefaultValue = 0.5m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 68. It pairs with the speed at key 69, as the existing note there says.
            _orderIDTopLevelParamList = 68; // IDL.Parameter.ID_INNER_MOTOR_VOLTAGE_TIPTIP
            _lstParameter = new SParameterDefinition();
            // 7100 + 47 = 7147, listed with 7139 (the speed at key 69) in one set at the end.
            _lstParameter.ParameterID = _BaseParameterID + 47;
            _lstParameter.Description = "innerMotorVoltageTipTip";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            // Unsigned, while the matching speed at key 69 is signed.
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling -10 is shared by every entry in volts here: order IDs 68, 71, 75, 190 and
            // 191.
            _lstParameter.Scaling = -10;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Inner Motor Voltage TipTip";
            _lstParameter.TextGerman = "Inner Motor Voltage TipTip";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.";
            _lstParameter.HelpTextGerman = "Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.";
            _lstParameter.PCOrder = 68;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "V";
            _lstParameter.NumericPrecision = 2;
            // Default 17.5 V, shown as 17.50.
            _lstParameter.DefaultValue = 17.5m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 69.
            _orderIDTopLevelParamList = 69; // IDL.Parameter.ID_INNER_MOTOR_VOLTAGE_SPEED
            _lstParameter = new SParameterDefinition();
            // 7100 + 39 = 7139, the lowest offset used after the production-info block.
            _lstParameter.ParameterID = _BaseParameterID + 39;
            _lstParameter.Description = "innerMotorVoltageSpeed";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            // The speed and the voltage at order ID 68 form one measured pair. Change them
            // together.
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling -6 is shared by the speed-related entries at keys 69, 70, 78, 79 and 83.
            _lstParameter.Scaling = -6;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Inner Motor VoltageSpeed";
            _lstParameter.TextGerman = "Inner Motor VoltageSpeed";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Rotor frequence where //Inner Motor Voltage TipTip// was determined.";
            _lstParameter.HelpTextGerman = "Rotor frequence where //Inner Motor Voltage TipTip// was determined.";
            _lstParameter.PCOrder = 69;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Rev/s";
            _lstParameter.NumericPrecision = 2;
            // The default 93 is a whole number shown with two decimals, as 93.00.
            _lstParameter.DefaultValue = 93;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 70.
            _orderIDTopLevelParamList = 70; // IDL.Parameter.ID_MAX_ALLOWED_MOTOR_SPEED
            _lstParameter = new SParameterDefinition();
            // 7100 + 99 = 7199.
            _lstParameter.ParameterID = _BaseParameterID + 99;
            _lstParameter.Description = "maxAllowedMotorSpeed";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -6;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Max Motor Speed";
            _lstParameter.TextGerman = "Max Motor Speed";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Maximum allowed rotor frequency";
            _lstParameter.HelpTextGerman = "Maximum allowed rotor frequency";
            _lstParameter.PCOrder = 70;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Rev/s";
            _lstParameter.NumericPrecision = 2;
            // Default maximum 103 Rev/s, above the 93 Rev/s measuring speed at key 69.
            _lstParameter.DefaultValue = 103;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 71. Key 72 stays unused and the next entry sits at 73.
            _orderIDTopLevelParamList = 71; // IDL.Parameter.ID_VOLTAGE_MIN
            _lstParameter = new SParameterDefinition();
            // 7100 + 42 = 7142.
            _lstParameter.ParameterID = _BaseParameterID + 42;
            _lstParameter.Description = "voltageMin";
            // FW_PARAMETER marks a value that is calculated rather than entered (see "Calculated"
            // in the help texts of the coil resistances). Its base parameters are listed in
            // lstBaseParameterFWCalc.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -10;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Voltage Min";
            _lstParameter.TextGerman = "Voltage Min";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Minimum Voltage used to start turning the motor.";
            _lstParameter.HelpTextGerman = "Minimum Voltage used to start turning the motor.";
            _lstParameter.PCOrder = 71;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "V";
            _lstParameter.NumericPrecision = 2;
            // With NumericPrecision 2 the default 0.98249 shows as 0.98.
            _lstParameter.DefaultValue = 0.98249m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 73 follows 71. The gap at 72 does not affect order.
            _orderIDTopLevelParamList = 73; // IDL.Parameter.ID_MOTOR_DC_COIL_RESISTANCE
            _lstParameter = new SParameterDefinition();
            // 7100 + 84 = 7184.
            _lstParameter.ParameterID = _BaseParameterID + 84;
            _lstParameter.Description = "motorDcCoilResistance";
            // FW_PARAMETER: a calculated value, per its help text.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling -16 on a 32-bit field, like the clamp resistances at keys 64 and 65.
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Motor DC Coil Resistance";
            _lstParameter.TextGerman = "Motor DC Coil Resistance";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Calculated DC Resistance";
            _lstParameter.HelpTextGerman = "Calculated DC Resistance";
            _lstParameter.PCOrder = 73;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Ω";
            _lstParameter.NumericPrecision = 2;
            // NumericPrecision 2 shows this default as 0.44.
            _lstParameter.DefaultValue = 0.4355m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 74.
            _orderIDTopLevelParamList = 74; // IDL.Parameter.ID_MOTOR_AC_COIL_RESISTANCE
            _lstParameter = new SParameterDefinition();
            // 7100 + 85 = 7185.
            _lstParameter.ParameterID = _BaseParameterID + 85;
            _lstParameter.Description = "motorAcCoilResistance";
            // FW_PARAMETER, a calculated resistance like key 73.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Motor AC Coil Resistance";
            _lstParameter.TextGerman = "Motor AC Coil Resistance";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Calculated AC Resistance";
            _lstParameter.HelpTextGerman = "Calculated AC Resistance";
            _lstParameter.PCOrder = 74;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Ω";
            _lstParameter.NumericPrecision = 2;
            // With precision 2 the default 0.335 shows as 0.34.
            _lstParameter.DefaultValue = 0.335m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 75.
            _orderIDTopLevelParamList = 75; // IDL.Parameter.ID_VOLTAGE_REQUIRED_FOR_ACCELERATION
            _lstParameter = new SParameterDefinition();
            // 7100 + 49 = 7149.
            _lstParameter.ParameterID = _BaseParameterID + 49;
            _lstParameter.Description = "voltageRequiredForAcceleration";
            // FW_PARAMETER, a calculated value.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Same Scaling -10 as the other voltages.
            _lstParameter.Scaling = -10;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Voltage Required For Acceleration";
            _lstParameter.TextGerman = "Voltage Required For Acceleration";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Voltage used for acceleration of actuator";
            _lstParameter.HelpTextGerman = "Voltage used for acceleration of actuator";
            _lstParameter.PCOrder = 75;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "V";
            _lstParameter.NumericPrecision = 2;
            // This default equals the motor voltage constant default below (0.18817).
            _lstParameter.DefaultValue = 0.18817m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 76.
            _orderIDTopLevelParamList = 76; // IDL.Parameter.ID_MOTOR_VOLTAGE_CONSTANT
            _lstParameter = new SParameterDefinition();
            // 7100 + 48 = 7148. It sits one below voltageRequiredForAcceleration (7149), although
            // its key is one higher.
            _lstParameter.ParameterID = _BaseParameterID + 48;
            _lstParameter.Description = "motorVoltageConstant";
            // FW_PARAMETER, a calculated value.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling -16 on a 16-bit field, unlike the 32-bit entries that use -16.
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Motor Voltage Constant";
            _lstParameter.TextGerman = "Motor Voltage Constant";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Motor voltage constant";
            _lstParameter.HelpTextGerman = "Motor voltage constant";
            _lstParameter.PCOrder = 76;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            // Unit volt-seconds per revolution.
            _lstParameter.Unit = "Vs/Rev";
            // Five decimals, because with two the default 0.18817 would show as 0.19.
            _lstParameter.NumericPrecision = 5;
            _lstParameter.DefaultValue = 0.18817m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 77.
            _orderIDTopLevelParamList = 77; // IDL.Parameter.ID_STARTING_CURRENT
            _lstParameter = new SParameterDefinition();
            // 7100 + 52 = 7152.
            _lstParameter.ParameterID = _BaseParameterID + 52;
            _lstParameter.Description = "startingCurrent";
            // FW_PARAMETER although the unit is amperes. It shares Scaling -9 with the other
            // currents.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -9;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Starting Current";
            _lstParameter.TextGerman = "Starting Current";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Voltage used for acceleration of actuator";
            _lstParameter.HelpTextGerman = "Voltage used for acceleration of actuator";
            _lstParameter.PCOrder = 77;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "A";
            _lstParameter.NumericPrecision = 2;
            // Default 0.614 A, shown as 0.61.
            _lstParameter.DefaultValue = 0.614m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 78.
            _orderIDTopLevelParamList = 78; // IDL.Parameter.ID_LOWER_SPEEDLIMIT_FOR_VOLTAGE_CALCULATION
            _lstParameter = new SParameterDefinition();
            // 7100 + 45 = 7145.
            _lstParameter.ParameterID = _BaseParameterID + 45;
            _lstParameter.Description = "lowerSpeedLimitForVoltageCalculation";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = -6;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            // The shown label differs from the Description "lowerSpeedLimitForVoltageCalculation".
            // Search by Description or ID, not by label.
            _lstParameter.TextEnglish = "Speed Limit For Constant PWM";
            _lstParameter.TextGerman = "Speed Limit For Constant PWM";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.";
            _lstParameter.HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.";
            _lstParameter.PCOrder = 78;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Rev/s";
            _lstParameter.NumericPrecision = 2;
            // Default 30 Rev/s, below the 93 and 103 Rev/s values at keys 69 and 70.
            _lstParameter.DefaultValue = 30;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 79.
            _orderIDTopLevelParamList = 79; // IDL.Parameter.ID_MAX_ACCELERATION
            _lstParameter = new SParameterDefinition();
            // 7100 + 56 = 7156.
            _lstParameter.ParameterID = _BaseParameterID + 56;
            _lstParameter.Description = "maxAcceleration";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            // One of the few entries with real limits: 0.2 to 512 Rev/s*ms.
            _lstParameter.Min = 0.2m;
            _lstParameter.Max = 512;
            _lstParameter.Scaling = -6;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Max Acceleration";
            _lstParameter.TextGerman = "Max Acceleration";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).";
            _lstParameter.HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).";
            _lstParameter.PCOrder = 79;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "Rev/s*ms";
            // Three decimals, so the default shows as 0.625.
            _lstParameter.NumericPrecision = 3;
            // The default 0.625 lies inside the 0.2..512 range set above.
            _lstParameter.DefaultValue = 0.625m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 80.
            _orderIDTopLevelParamList = 80; //  IDL.Parameter.ID_OPTIMAL_MOTOR_ANGLE
            _lstParameter = new SParameterDefinition();
            // 7100 + 57 = 7157.
            _lstParameter.ParameterID = _BaseParameterID + 57;
            _lstParameter.Description = "optimalMotorAngle";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // The angle is limited to 0..359.9 degrees.
            _lstParameter.Max = 359.9m;
            // Scaling -16 on a signed 16-bit angle.
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Optimal Motor Angle";
            _lstParameter.TextGerman = "Optimal Motor Angle";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference.";
            _lstParameter.HelpTextGerman = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference.";
            _lstParameter.PCOrder = 80;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "°";
            _lstParameter.NumericPrecision = 3;
            // NumericPrecision 3 shows 13.733.
            _lstParameter.DefaultValue = 13.73292m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 81.
            _orderIDTopLevelParamList = 81; //  IDL.Parameter.ID_ADDITIONAL_MOTOR_ANGLE_FOR_LOW_SPEED
            _lstParameter = new SParameterDefinition();
            // 7100 + 98 = 7198.
            _lstParameter.ParameterID = _BaseParameterID + 98;
            _lstParameter.Description = "additionalMotorAngleForLowSpeed";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Same 0..359.9 limit as the optimal angle at key 80.
            _lstParameter.Max = 359.9m;
            _lstParameter.Scaling = -16;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Additional LowSpd Motor Angle";
            _lstParameter.TextGerman = "Additional LowSpd Motor Angle";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // Per the help text, at 2/3 of the target speed one third of this angle applies,
            // fading linearly to none at full speed. With the default 65.88 that is 21.96 degrees
            // at the 2/3 point.
            _lstParameter.HelpTextEnglish = @"Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed";
            _lstParameter.HelpTextGerman = @"Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed";
            _lstParameter.PCOrder = 81;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "°";
            _lstParameter.NumericPrecision = 3;
            // Default 65.88°, shown as 65.880 with precision 3.
            _lstParameter.DefaultValue = 65.88m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 82, 16-bit padding.
            _orderIDTopLevelParamList = 82; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 124 = 7224.
            _lstParameter.ParameterID = _BaseParameterID + 124;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 82;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 83.
            _orderIDTopLevelParamList = 83; // IDL.Parameter.ID_ROTATIONS_TO_SLIDING_FRICTION
            _lstParameter = new SParameterDefinition();
            // 7100 + 100 = 7200.
            _lstParameter.ParameterID = _BaseParameterID + 100;
            _lstParameter.Description = "rotationsTillSlidingFriction";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            // 32-bit signed value with a Multiplier of 1000. This is the only top-level entry that
            // combines a Scaling with a Multiplier.
            _lstParameter.Min = 0;
            // Range 0..200 revolutions.
            _lstParameter.Max = 200;
            _lstParameter.Scaling = -6;
            _lstParameter.Multiplier = 1000;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "rotationsTillSlidingFriction";
            _lstParameter.TextGerman = "rotationsTillSlidingFriction";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Maximum allowed rotor frequency";
            _lstParameter.HelpTextGerman = "Maximum allowed rotor frequency";
            _lstParameter.PCOrder = 83;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            // The unit is revolutions, with a lowercase "rev".
            _lstParameter.Unit = "rev";
            // Precision 0: whole revolutions are shown.
            _lstParameter.NumericPrecision = 0;
            // Default 3, inside 0..200.
            _lstParameter.DefaultValue = 3;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 90. Keys 84 to 89 stay unused.
            _orderIDTopLevelParamList = 90; // IDL.Parameter.ID_CSA_GAIN
            _lstParameter = new SParameterDefinition();
            // 7100 + 58 = 7158, one of the calculation base IDs in four sets at the end.
            _lstParameter.ParameterID = _BaseParameterID + 58;
            _lstParameter.Description = "csaGain";
            // Classified FW_PARAMETER and at the same time listed as a base ID for firmware-side
            // calculations.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // One byte is enough for the two gain values.
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            // Only 10 and 20 are valid. The list holds the two gain values even though the input
            // control is a text box.
            _lstParameter.Min = 10;
            _lstParameter.Max = 20;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Csa Gain";
            _lstParameter.TextGerman = "Csa Gain";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Gain for current sense amplifier";
            _lstParameter.HelpTextGerman = "Gain for current sense amplifier";
            _lstParameter.PCOrder = 90;
            // The combobox offers only the two gain values, because typed input is disabled on the
            // next line.
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.ComboboxElements = new List<Enum>() { ECSAGainValue.Gain_10, ECSAGainValue.Gain_20 };
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The default 20 matches ECSAGainValue.Gain_20 in the list above.
            _lstParameter.DefaultValue = 20;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 91, one byte of padding after the 8-bit gain.
            _orderIDTopLevelParamList = 91; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 59 = 7159.
            _lstParameter.ParameterID = _BaseParameterID + 59;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 91;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 92.
            _orderIDTopLevelParamList = 92; // IDL.Parameter.ID_INITIAL_OFFSET
            _lstParameter = new SParameterDefinition();
            // 7100 + 60 = 7160.
            _lstParameter.ParameterID = _BaseParameterID + 60;
            _lstParameter.Description = "initialOffset";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            // Signed 16-bit, while the range set below is 0..100 %.
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 100;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Initial Offset";
            _lstParameter.TextGerman = "Initial Offset";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "Initial offset value of current sense amplifier.";
            _lstParameter.HelpTextGerman = "Initial offset value of current sense amplifier.";
            _lstParameter.PCOrder = 92;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "%";
            _lstParameter.NumericPrecision = 0;
            // Default offset 40 %.
            _lstParameter.DefaultValue = 40;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 93.
            _orderIDTopLevelParamList = 93; // IDL.Parameter.ID_SHUNT_VALUE_CALIBRATION
            _lstParameter = new SParameterDefinition();
            // 7100 + 61 = 7161. It appears in five ID sets at the end, including one set of its
            // own.
            _lstParameter.ParameterID = _BaseParameterID + 61;
            _lstParameter.Description = "shuntValueCalibration";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 20;
            // Scaling -12 is used only here in this method.
            _lstParameter.Scaling = -12;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Shunt Value Calibration";
            _lstParameter.TextGerman = "Shunt Value Calibration";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
            _lstParameter.HelpTextGerman = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
            _lstParameter.PCOrder = 93;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            // Unit milliohm, with the non-ASCII Ω character.
            _lstParameter.Unit = "mΩ";
            // Five decimals, so the default shows as 3.50000.
            _lstParameter.NumericPrecision = 5;
            _lstParameter.DefaultValue = 3.5m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 94, the first of four numerator/denominator pairs (94/95, 97/98, 100/101,
            // 103/104).
            _orderIDTopLevelParamList = 94; // IDL.Parameter.ID_FACTOR_IDC_NUMERATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 62 = 7162.
            _lstParameter.ParameterID = _BaseParameterID + 62;
            _lstParameter.Description = "factorIDc_numerator";
            // FW_PARAMETER. The matching denominator at key 95 is a plain PARAMETER and a
            // calculation base ID.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            // Scaling 0: the numerator is stored as the plain integer.
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Converters are set although Scaling is 0. The denominators use null converters
            // instead.
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "FactorIDc Numerator";
            _lstParameter.TextGerman = "FactorIDc Numerator";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to DC link current.";
            _lstParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to DC link current.";
            _lstParameter.PCOrder = 94;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The IDc factor is numerator / 2^denominator. With the defaults that is 292 / 2^13 =
            // 292/8192, about 0.0356.
            _lstParameter.DefaultValue = 292;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 95.
            _orderIDTopLevelParamList = 95; // IDL.Parameter.ID_FACTOR_IDC_DENOMINATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 63 = 7163, listed as a calculation base with 7158 and 7161.
            _lstParameter.ParameterID = _BaseParameterID + 63;
            _lstParameter.Description = "factorIDc_denominator";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // One byte holds the exponent.
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converters: the exponent is stored as entered.
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "FactorIDc Denominator";
            _lstParameter.TextGerman = "FactorIDc Denominator";
            _lstParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 95;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Exponent, not a divisor. The value 13 means dividing by 8192. An 8-bit field accepts
            // up to 255, far beyond what makes sense as a shift.
            _lstParameter.DefaultValue = 13;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 96, one byte of padding after the 8-bit exponent.
            _orderIDTopLevelParamList = 96; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 64 = 7164.
            _lstParameter.ParameterID = _BaseParameterID + 64;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 96;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 97.
            _orderIDTopLevelParamList = 97; // IDL.Parameter.ID_FACTOR_NUMERATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 65 = 7165.
            _lstParameter.ParameterID = _BaseParameterID + 65;
            _lstParameter.Description = "factor_numerator";
            // FW_PARAMETER numerator. Its denominator 7166 is a base ID at the end.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Factor Numerator";
            _lstParameter.TextGerman = "Factor Numerator";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            _lstParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            _lstParameter.PCOrder = 97;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The phase-current factor in A is 285 / 2^3 = 35.625 with these defaults.
            _lstParameter.DefaultValue = 285;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 98.
            _orderIDTopLevelParamList = 98; // IDL.Parameter.ID_FACTOR_DENOMINATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 66 = 7166, listed with 7158 and 7161 at the end.
            _lstParameter.ParameterID = _BaseParameterID + 66;
            _lstParameter.Description = "factor_denominator";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Factor Denominator";
            _lstParameter.TextGerman = "Factor Denominator";
            _lstParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 98;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Exponent of 2: 3 means dividing by 8.
            _lstParameter.DefaultValue = 3;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 99, one byte of padding.
            _orderIDTopLevelParamList = 99; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 67 = 7167.
            _lstParameter.ParameterID = _BaseParameterID + 67;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 99;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 100.
            _orderIDTopLevelParamList = 100; // IDL.Parameter.ID_FACTOR1_NUMERATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 68 = 7168.
            _lstParameter.ParameterID = _BaseParameterID + 68;
            _lstParameter.Description = "factor1_numerator";
            // FW_PARAMETER numerator, the same pattern as keys 94 and 97.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Factor1 Numerator";
            _lstParameter.TextGerman = "Factor1 Numerator";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
            _lstParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
            _lstParameter.PCOrder = 100;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The factor in mA is 4464 / 2^6 = 69.75 with these defaults.
            _lstParameter.DefaultValue = 4464;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 101.
            _orderIDTopLevelParamList = 101; // IDL.Parameter.ID_FACTOR1_DENOMINATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 69 = 7169, listed with 7158 and 7161 at the end.
            _lstParameter.ParameterID = _BaseParameterID + 69;
            _lstParameter.Description = "factor1_denominator";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Factor1 Denominator";
            _lstParameter.TextGerman = "Factor1 Denominator";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.PCOrder = 101;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Exponent of 2: 6 means dividing by 64.
            _lstParameter.DefaultValue = 6;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 102, one byte of padding.
            _orderIDTopLevelParamList = 102; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 70 = 7170.
            _lstParameter.ParameterID = _BaseParameterID + 70;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 102;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 103.
            _orderIDTopLevelParamList = 103; // IDL.Parameter.ID_FACTOR2_NUMERATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 71 = 7171.
            _lstParameter.ParameterID = _BaseParameterID + 71;
            _lstParameter.Description = "factor2_numerator";
            // FW_PARAMETER numerator of the RMS factor.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Factor2 Numerator";
            _lstParameter.TextGerman = "Factor2 Numerator";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
            _lstParameter.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
            _lstParameter.PCOrder = 103;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The factor in mA RMS is 1578 / 2^5 = 49.3125 with these defaults.
            _lstParameter.DefaultValue = 1578;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 104.
            _orderIDTopLevelParamList = 104; // IDL.Parameter.ID_FACTOR2_DENOMINATOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 72 = 7172, the last ID in the ninth to twelfth sets at the end.
            _lstParameter.ParameterID = _BaseParameterID + 72;
            _lstParameter.Description = "factor2_denominator";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Factor2 Denominator";
            _lstParameter.TextGerman = "Factor2 Denominator";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            _lstParameter.PCOrder = 104;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Exponent of 2: 5 means dividing by 32.
            _lstParameter.DefaultValue = 5;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 105, one byte of padding after the last denominator.
            _orderIDTopLevelParamList = 105; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 90 = 7190.
            _lstParameter.ParameterID = _BaseParameterID + 90;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 105;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 110. Keys 106 to 109 stay unused.
            _orderIDTopLevelParamList = 110; // IDL.Parameter.ID_NUMBER_OF_POLE_PAIRS
            _lstParameter = new SParameterDefinition();
            // 7100 + 91 = 7191.
            _lstParameter.ParameterID = _BaseParameterID + 91;
            _lstParameter.Description = "numberOfPolePairs";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            // Min 1: zero pole pairs is rejected.
            _lstParameter.Min = 1;
            // 255 is the largest unsigned 8-bit value, so the limit equals the field's full range.
            _lstParameter.Max = 255;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Number Of Pole Pairs";
            _lstParameter.TextGerman = "Number Of Pole Pairs";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Number of pole pairs of rotor of the motor.";
            _lstParameter.HelpTextGerman = @"Number of pole pairs of rotor of the motor.";
            _lstParameter.PCOrder = 110;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Default 2 pole pairs, inside 1..255.
            _lstParameter.DefaultValue = 2;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 120.
            _orderIDTopLevelParamList = 120; // IDL.Parameter.ID_BDRVCHARGECURRENT_IDRVICHARGETRIMSELECTOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 92 = 7192, the ID the combobox-filling loop and the first base-ID set look
            // for.
            _lstParameter.ParameterID = _BaseParameterID + 92;
            _lstParameter.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Range 0..59. The combobox entries are added after all parameters are built, in the
            // loop near the end of the method (ParameterID base+92).
            _lstParameter.Max = 59;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Converters are set although Scaling and Multiplier are both 0.
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Bridge Driver Charge Current";
            _lstParameter.TextGerman = "Bridge Driver Charge Current";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            _lstParameter.HelpTextGerman = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            _lstParameter.PCOrder = 120;
            // The list starts empty and is filled later from EChargeDischargeCurrent. Creating it
            // here as a new List matters, because the later AddRange appends to this very
            // instance.
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            // Only listed values can be picked, because typed input is disabled.
            _lstParameter.EnableComboboxValueInput = false;
            // EnableComboboxValueEnter and DisableComboboxShowValue are set only on the two
            // bridge-driver selectors in this method.
            _lstParameter.EnableComboboxValueEnter = true;
            _lstParameter.DisableComboboxShowValue = true;
            // Turns an enum name into a number for display. A name of the form
            // Current_<int>_<frac>mA loses "Current_" and "mA", and its "_" becomes the current
            // culture's decimal separator, so the shown number matches the user's locale.
            _lstParameter.ComboboxTextFormat = (value) => { return value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString()); };
            _lstParameter.ComboboxElements = new List<Enum>();
            // The unit mA is shown separately, which is why the formatter strips "mA" from the
            // enum name. A name shaped Current_12_5mA would read 12.5, or 12,5 under a culture
            // with a decimal comma.
            _lstParameter.Unit = "mA";
            _lstParameter.NumericPrecision = 0;
            // Default 25, inside the 0..59 range.
            _lstParameter.DefaultValue = 25;
            // Key 120. The foreach near the end finds this entry by ID and fills its list.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 121.
            _orderIDTopLevelParamList = 121; // IDL.Parameter.ID_BDRVCHARGECURRENT_IDRVICHARGEFULLRANGE
            _lstParameter = new SParameterDefinition();
            // 7100 + 93 = 7193.
            _lstParameter.ParameterID = _BaseParameterID + 93;
            _lstParameter.Description = "bdrvChargeCurrent_bdrvIchargeFullRange";
            // FW_PARAMETER flag paired with the charge selector at key 120.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Flag stored in a full byte: only 0 and 1 are valid.
            _lstParameter.Max = 1;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "bdrvIchargeFullRange";
            _lstParameter.TextGerman = "bdrvIchargeFullRange";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // Empty help texts: no description is shown for this flag.
            _lstParameter.HelpTextEnglish = "";
            _lstParameter.HelpTextGerman = "";
            _lstParameter.PCOrder = 121;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 122.
            _orderIDTopLevelParamList = 122; // IDL.Parameter.ID_BDRVDISCHARGECURRENT_BDRVIDISCHARGETRIMSELECTOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 94 = 7194, the second ID the combobox-filling loop and the base-ID list look
            // for.
            _lstParameter.ParameterID = _BaseParameterID + 94;
            _lstParameter.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Same 0..59 range as the charge selector. Its list is filled by the same loop near
            // the end (ParameterID base+94).
            _lstParameter.Max = 59;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Bridge Driver Discharge Current";
            _lstParameter.TextGerman = "Bridge Driver Discharge Current";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            _lstParameter.HelpTextGerman = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            _lstParameter.PCOrder = 122;
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            // Same combobox settings as the charge selector: picking only, no typed values.
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.EnableComboboxValueEnter = true;
            _lstParameter.DisableComboboxShowValue = true;
            // Same formatting as the charge-current combobox above. Keep the two lambdas identical
            // so both selectors show the same text.
            _lstParameter.ComboboxTextFormat = (value) => { return value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator.ToString()); };
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "mA";
            _lstParameter.NumericPrecision = 0;
            // Default 25, matching the charge selector.
            _lstParameter.DefaultValue = 25;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 123.
            _orderIDTopLevelParamList = 123; // IDL.Parameter.ID_BDRVDISCHARGECURRENT_BDRVIDISCHARGEFULLRANGE
            _lstParameter = new SParameterDefinition();
            // 7100 + 95 = 7195.
            _lstParameter.ParameterID = _BaseParameterID + 95;
            _lstParameter.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange";
            // FW_PARAMETER flag paired with the discharge selector.
            _lstParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 1;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "bdrvIdischargeFullRange";
            _lstParameter.TextGerman = "bdrvIdischargeFullRange";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = "";
            _lstParameter.HelpTextGerman = "";
            _lstParameter.PCOrder = 123;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 124.
            _orderIDTopLevelParamList = 124; // IDL.Parameter.ID_BDRVDEADTIME
            _lstParameter = new SParameterDefinition();
            // 7100 + 96 = 7196.
            _lstParameter.ParameterID = _BaseParameterID + 96;
            _lstParameter.Description = "bdrvDeadTime";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // The byte holds tenths: Multiplier 10 maps 25.5 to 255, the largest 8-bit value. The
            // default 3.6 is stored as 36.
            _lstParameter.Max = 25.5m;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 10;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Dead Time";
            _lstParameter.TextGerman = "Dead Time";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.";
            _lstParameter.HelpTextGerman = @"Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.";
            _lstParameter.PCOrder = 124;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            // The unit text is "0.5µs" and contains the non-ASCII µ character.
            _lstParameter.Unit = "0.5µs";
            // One decimal matches the tenths stored through Multiplier 10, so 3.6 shows as 3.6.
            _lstParameter.NumericPrecision = 1;
            _lstParameter.DefaultValue = 3.6m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 130. Keys 125 to 129 stay unused.
            _orderIDTopLevelParamList = 130; // IDL.Parameter.ID_PRODUCTIONTESTMODE
            _lstParameter = new SParameterDefinition();
            // 7100 + 97 = 7197.
            _lstParameter.ParameterID = _BaseParameterID + 97;
            _lstParameter.Description = "productionTestMode";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // 0 disables production test support, per the help text.
            _lstParameter.Max = 255;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converters: the mode number is stored as entered.
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Production Test Mode";
            _lstParameter.TextGerman = "Production Test Mode";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Selects specific production test mode (0 to disable production test support)";
            _lstParameter.HelpTextGerman = @"Selects specific production test mode (0 to disable production test support)";
            _lstParameter.PCOrder = 130;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 131, one byte of padding.
            _orderIDTopLevelParamList = 131; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 88 = 7188.
            _lstParameter.ParameterID = _BaseParameterID + 88;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 131;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 140.
            _orderIDTopLevelParamList = 140; // IDL.Parameter.ID_SENSOR_TYPE
            _lstParameter = new SParameterDefinition();
            // 7100 + 101 = 7201.
            _lstParameter.ParameterID = _BaseParameterID + 101;
            _lstParameter.Description = "sensorType";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 255;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Sensor Type";
            _lstParameter.TextGerman = "Sensor Type";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
            _lstParameter.HelpTextGerman = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
            _lstParameter.PCOrder = 140;
            // The combobox lists the three sensor types.
            _lstParameter.InputControl = EInputControl.COMBOBOX;
            _lstParameter.ComboboxElements = new List<Enum>()
                {
                    ESensorType.NONE,
                    ESensorType.SINGLE,
                    ESensorType.DUAL
                };
            // Only the listed types can be chosen, because typed input is disabled.
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // The default 2 is a number, not an enum member from the list.
            _lstParameter.DefaultValue = 2;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 141.
            _orderIDTopLevelParamList = 141; // IDL.Parameter.ID_INVERT_SENSOR
            _lstParameter = new SParameterDefinition();
            // 7100 + 102 = 7202.
            _lstParameter.ParameterID = _BaseParameterID + 102;
            _lstParameter.Description = "invertSensor";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Limits 0..1 match the checkbox's two states.
            _lstParameter.Max = 1;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Invert Sensor";
            _lstParameter.TextGerman = "Invert Sensor";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
            _lstParameter.HelpTextGerman = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
            _lstParameter.PCOrder = 141;
            _lstParameter.InputControl = EInputControl.CHECKBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Checkbox over an 8-bit field: 1 means inverted, 0 regular.
            _lstParameter.DefaultValue = 1;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 142.
            _orderIDTopLevelParamList = 142; // IDL.Parameter.ID_SPEED_FACTOR_SLOW
            _lstParameter = new SParameterDefinition();
            // 7100 + 103 = 7203.
            _lstParameter.ParameterID = _BaseParameterID + 103;
            _lstParameter.Description = "speedFactorSlow";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Range 0..100 %.
            _lstParameter.Max = 100;
            // The slow factor has Scaling -7 but the fast factor below has 0, although both share
            // the same help text and default of 0.95.
            _lstParameter.Scaling = -7;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Speed Factor Slow Mode";
            _lstParameter.TextGerman = "Speed Factor Slow Mode";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            _lstParameter.HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            _lstParameter.PCOrder = 142;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "%";
            // Three decimals, so the default shows as 0.950.
            _lstParameter.NumericPrecision = 3;
            _lstParameter.DefaultValue = 0.95m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 143.
            _orderIDTopLevelParamList = 143; // IDL.Parameter.ID_SPEED_FACTOR_FAST
            _lstParameter = new SParameterDefinition();
            // 7100 + 104 = 7204.
            _lstParameter.ParameterID = _BaseParameterID + 104;
            _lstParameter.Description = "speedFactorFast";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 100;
            // Scaling 0, while key 142 uses -7 with the same range and default.
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Speed Factor Fast Mode";
            _lstParameter.TextGerman = "Speed Factor Fast Mode";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            _lstParameter.HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            _lstParameter.PCOrder = 143;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "%";
            _lstParameter.NumericPrecision = 3;
            // Default 0.95, the same as the slow-mode factor.
            _lstParameter.DefaultValue = 0.95m;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 144.
            _orderIDTopLevelParamList = 144; // IDL.Parameter.ID_IMPULSE_TIMEOUT_THRESHOLD
            _lstParameter = new SParameterDefinition();
            // 7100 + 105 = 7205.
            _lstParameter.ParameterID = _BaseParameterID + 105;
            _lstParameter.Description = "impulseTimeoutInTicks";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Range 0..1000 ms.
            _lstParameter.Max = 1000;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Impulse Timeout";
            _lstParameter.TextGerman = "Impulse Timeout";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            _lstParameter.HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            _lstParameter.PCOrder = 144;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "ms";
            _lstParameter.NumericPrecision = 2;
            // Range 0..1000. Per the help text, 0 disables timeout detection.
            _lstParameter.DefaultValue = 800;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 145.
            _orderIDTopLevelParamList = 145; // IDL.Parameter.ID_IMPULSE_TIMEOUT_AFTER_START
            _lstParameter = new SParameterDefinition();
            // 7100 + 106 = 7206.
            _lstParameter.ParameterID = _BaseParameterID + 106;
            _lstParameter.Description = "impulseTimeoutAfterStartInTicks";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // 65535 is the largest unsigned 16-bit value, the field's full range.
            _lstParameter.Max = 65535;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Impulse Timeout After Start";
            _lstParameter.TextGerman = "Impulse Timeout After Start";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            _lstParameter.HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            _lstParameter.PCOrder = 145;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "ms";
            _lstParameter.NumericPrecision = 2;
            // Default 1200 ms, longer than the 800 ms threshold at key 144.
            _lstParameter.DefaultValue = 1200;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 146.
            _orderIDTopLevelParamList = 146; // IDL.Parameter.ID_DIRECTION_MISMATCH_TIMEOUT
            _lstParameter = new SParameterDefinition();
            // 7100 + 107 = 7207.
            _lstParameter.ParameterID = _BaseParameterID + 107;
            _lstParameter.Description = "directionMismatchTimeoutInTicks";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Full unsigned 16-bit range again.
            _lstParameter.Max = 65535;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Direction Mismatch Timeout";
            _lstParameter.TextGerman = "Direction Mismatch Timeout";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Direction mismatch timeout";
            _lstParameter.HelpTextGerman = @"Direction mismatch timeout";
            _lstParameter.PCOrder = 146;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "ms";
            _lstParameter.NumericPrecision = 2;
            // Default 3000 ms, inside 0..65535.
            _lstParameter.DefaultValue = 3000;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 147.
            _orderIDTopLevelParamList = 147; // IDL.Parameter.ID_FACT_ADAPTIVE_TIMEOUT_ON
            _lstParameter = new SParameterDefinition();
            // 7100 + 108 = 7208.
            _lstParameter.ParameterID = _BaseParameterID + 108;
            _lstParameter.Description = "factAdaptiveTimeoutOn";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 1;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Adaptive Timeout";
            _lstParameter.TextGerman = "Adaptive Timeout";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
            _lstParameter.HelpTextGerman = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
            _lstParameter.PCOrder = 147;
            // Checkbox over an 8-bit field with limits 0..1.
            _lstParameter.InputControl = EInputControl.CHECKBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Default 1: adaptive timeout enabled.
            _lstParameter.DefaultValue = 1;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 148.
            _orderIDTopLevelParamList = 148; // IDL.Parameter.ID_FACT_ADAPTIVE_TIMEOUT
            _lstParameter = new SParameterDefinition();
            // 7100 + 109 = 7209.
            _lstParameter.ParameterID = _BaseParameterID + 109;
            _lstParameter.Description = "factAdaptiveTimeout";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Max 31.87 with Scaling -3 on an 8-bit field. The conversion functions decide how
            // this maps onto the stored byte.
            _lstParameter.Max = 31.87m;
            _lstParameter.Scaling = -3;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Factor Adaptive Timeout";
            _lstParameter.TextGerman = "Factor Adaptive Timeout";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
            _lstParameter.HelpTextGerman = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
            _lstParameter.PCOrder = 148;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "ms";
            _lstParameter.NumericPrecision = 3;
            // Default 2, inside 0..31.87.
            _lstParameter.DefaultValue = 2;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 149.
            _orderIDTopLevelParamList = 149; // IDL.Parameter.ID_MIN_SPEED_FAST_MODE
            _lstParameter = new SParameterDefinition();
            // 7100 + 110 = 7210.
            _lstParameter.ParameterID = _BaseParameterID + 110;
            _lstParameter.Description = "minSpeedFastMode";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 255;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converters: the threshold is stored as entered.
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Min Speed Fast Mode";
            _lstParameter.TextGerman = "Min Speed Fast Mode";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
            _lstParameter.HelpTextGerman = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
            _lstParameter.PCOrder = 149;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "imp/s";
            _lstParameter.NumericPrecision = 0;
            // The field is 16 bits wide, but Max limits it to 255.
            _lstParameter.DefaultValue = 25;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 150.
            _orderIDTopLevelParamList = 150; // IDL.Parameter.ID_FACT_FROM_LAST_SPEED_FIRST_IMP
            _lstParameter = new SParameterDefinition();
            // 7100 + 111 = 7211.
            _lstParameter.ParameterID = _BaseParameterID + 111;
            _lstParameter.Description = "factFromLastSpeed1Imp";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 100;
            // Scaling -7 with a 0..100 % range, the same as the slow speed factor at key 142.
            _lstParameter.Scaling = -7;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Fact Last Speed - 1st Imp";
            _lstParameter.TextGerman = "Fact Last Speed - 1st Imp";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
            _lstParameter.HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
            _lstParameter.PCOrder = 150;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "%";
            _lstParameter.NumericPrecision = 2;
            // Default 10 %.
            _lstParameter.DefaultValue = 10;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 151.
            _orderIDTopLevelParamList = 151; // IDL.Parameter.ID_FACT_FROM_LAST_SPEED_SECOND_IMP
            _lstParameter = new SParameterDefinition();
            // 7100 + 112 = 7212.
            _lstParameter.ParameterID = _BaseParameterID + 112;
            _lstParameter.Description = "factFromLastSpeed2Imp";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 100;
            _lstParameter.Scaling = -7;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Fact Last Speed - 2nd Imp";
            _lstParameter.TextGerman = "Fact Last Speed - 2nd Imp";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
            _lstParameter.HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
            _lstParameter.PCOrder = 151;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "%";
            _lstParameter.NumericPrecision = 2;
            // Default 25 %, higher than the 10 % for the first pulse at key 150.
            _lstParameter.DefaultValue = 25;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 152.
            _orderIDTopLevelParamList = 152; // IDL.Parameter.ID_SLEEP_MODE_SAMPLE_DELAY
            _lstParameter = new SParameterDefinition();
            // 7100 + 113 = 7213.
            _lstParameter.ParameterID = _BaseParameterID + 113;
            _lstParameter.Description = "sleepModeSampleDelay";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Max 0 with Min 0, like the entries without an explicit range.
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Sleep Mode Sample Delay";
            _lstParameter.TextGerman = "Sleep Mode Sample Delay";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
            _lstParameter.HelpTextGerman = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
            _lstParameter.PCOrder = 152;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "µs";
            _lstParameter.NumericPrecision = 0;
            // The field is unsigned 16-bit, so stored values range from 0 to 65535.
            _lstParameter.DefaultValue = 2001;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 153.
            _orderIDTopLevelParamList = 153; // IDL.Parameter.ID_IMPULSES_PER_MECHANICAL_REVOLUTION
            _lstParameter = new SParameterDefinition();
            // 7100 + 114 = 7214.
            _lstParameter.ParameterID = _BaseParameterID + 114;
            _lstParameter.Description = "impulsesPerMechanicalRevolution";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Impulses per Mech Rev";
            _lstParameter.TextGerman = "Impulses per Mech Rev";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Conversion factor impulses to motor revolutions";
            _lstParameter.HelpTextGerman = @"Conversion factor impulses to motor revolutions";
            _lstParameter.PCOrder = 153;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "imp/rev";
            _lstParameter.NumericPrecision = 0;
            // Stored as 8 bits: 0..255 impulses per revolution.
            _lstParameter.DefaultValue = 2;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);


            // Key 154, one byte of padding.
            _orderIDTopLevelParamList = 154; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 115 = 7215.
            _lstParameter.ParameterID = _BaseParameterID + 115;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 154;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 155, two bytes of padding.
            _orderIDTopLevelParamList = 155; // IDL.Parameter.ID_UNUSED
            _lstParameter = new SParameterDefinition();
            // 7100 + 136 = 7236, the highest ID used in this method, so the 0.4.0 IDs span 7100 to
            // 7236.
            _lstParameter.ParameterID = _BaseParameterID + 136;
            _lstParameter.Description = "Unused/Padding";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Unused/Padding";
            _lstParameter.TextGerman = "Unused/Padding";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.PCOrder = 155;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 160, the first of four calibration bytes.
            _orderIDTopLevelParamList = 160; // IDL.Parameter.ID_CALIB_VCP_OFFSET
            _lstParameter = new SParameterDefinition();
            // 7100 + 116 = 7216. The four calibration entries take 7216 to 7219.
            _lstParameter.ParameterID = _BaseParameterID + 116;
            _lstParameter.Description = "calibrationValuesVcp.offset";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            // Signed 8-bit calibration correction: -128..127.
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            // Min and Max stay 0, although the field is signed.
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "VCP Offset";
            _lstParameter.TextGerman = "VCP Offset";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Offset correction of Vcp (charge pump voltage) measurement";
            _lstParameter.HelpTextGerman = @"Offset correction of Vcp (charge pump voltage) measurement";
            _lstParameter.PCOrder = 160;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 161.
            _orderIDTopLevelParamList = 161; // IDL.Parameter.ID_CALIB_VCP_GAIN
            _lstParameter = new SParameterDefinition();
            // 7100 + 117 = 7217.
            _lstParameter.ParameterID = _BaseParameterID + 117;
            _lstParameter.Description = "calibrationValuesVcp.gain";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "VCP Gain";
            _lstParameter.TextGerman = "VCP Gain";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Gain correction of Vcp (charge pump voltage) measurement";
            _lstParameter.HelpTextGerman = @"Gain correction of Vcp (charge pump voltage) measurement";
            _lstParameter.PCOrder = 161;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 162.
            _orderIDTopLevelParamList = 162; // IDL.Parameter.ID_CALIB_VMON_OFFSET
            _lstParameter = new SParameterDefinition();
            // 7100 + 118 = 7218.
            _lstParameter.ParameterID = _BaseParameterID + 118;
            _lstParameter.Description = "calibrationValuesVmon.offset";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Vmon Offset";
            _lstParameter.TextGerman = "Vmon Offset";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Offset correction of Vmon (monitoring voltage) measurement";
            _lstParameter.HelpTextGerman = @"Offset correction of Vmon (monitoring voltage) measurement";
            _lstParameter.PCOrder = 162;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 163.
            _orderIDTopLevelParamList = 163; // IDL.Parameter.ID_CALIB_VMON_GAIN
            _lstParameter = new SParameterDefinition();
            // 7100 + 119 = 7219.
            _lstParameter.ParameterID = _BaseParameterID + 119;
            _lstParameter.Description = "calibrationValuesVmon.gain";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.SIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Vmon Gain";
            _lstParameter.TextGerman = "Vmon Gain";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Gain correction of Vmon (monitoring voltage) measurement";
            _lstParameter.HelpTextGerman = @"Gain correction of Vmon (monitoring voltage) measurement";
            _lstParameter.PCOrder = 163;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 0;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 170.
            _orderIDTopLevelParamList = 170; // IDL.Parameter.ID_MCALMEASUREMENTCENTRECFG_MON_SSC_VM_VALUESTRUCT
            _lstParameter = new SParameterDefinition();
            // 7100 + 125 = 7225 for the container. Its ten children take 7226 to 7235.
            _lstParameter.ParameterID = _BaseParameterID + 125;
            _lstParameter.Description = "mcalmeasurementcore_mon_settings";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            // Complex 32-bit entry describing one hardware register word for the MON input.
            _lstParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

            // MON_SSC_VM_VALUESTRUCT - 'calibEnable', 'outputFilterSelect', 'lowerTriggerLevel', 'upperTriggerLevel', 'filterCoefficients',
            // 'lowerTriggerTime', 'lowerHysteresis', 'upperTriggerTime', 'upperHysteresis', 'measurementMode'
            SortedList<int, SParameterDefinition> _AdcCalibSigListStruct = new SortedList<int, SParameterDefinition>();
            // Child order IDs 171..180 belong to _AdcCalibSigListStruct only.
            int _orderID_AdcCalibSigList = 171;
            // The children use their own variable, so _lstParameter keeps the unfinished container
            // until its fields are set after the loop of Adds.
            SParameterDefinition _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 126 = 7226.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 126;
            _lstParameter_AdcCalibSigList.Description = "calibEnable";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            // Register bit map: calibEnable 0, outputFilterSelect 1, lowerTriggerLevel 2..9,
            // upperTriggerLevel 10..17, filterCoefficients 18..19, lowerTriggerTime 20..22,
            // lowerHysteresis 23..24, upperTriggerTime 25..27, upperHysteresis 28..29,
            // measurementMode 30..31. 1+1+8+8+2+3+2+3+2+2 = 32. Each offset must equal the
            // previous offset plus its bit count.
            _lstParameter_AdcCalibSigList.Bitcount = 1;
            _lstParameter_AdcCalibSigList.Bitoffset = 0;
            _lstParameter_AdcCalibSigList.Min = 0;
            _lstParameter_AdcCalibSigList.Max = 0;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "calibEnable";
            _lstParameter_AdcCalibSigList.TextGerman = "calibEnable";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
            _lstParameter_AdcCalibSigList.PCOrder = 171;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.CHECKBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>();
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 1: calibration values enabled.
            _lstParameter_AdcCalibSigList.DefaultValue = 1;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 172.
            _orderID_AdcCalibSigList = 172;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 127 = 7227.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 127;
            _lstParameter_AdcCalibSigList.Description = "outputFilterSelect";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 1;
            // Offset 1 equals 0 + 1, right after calibEnable.
            _lstParameter_AdcCalibSigList.Bitoffset = 1;
            _lstParameter_AdcCalibSigList.Min = 0;
            _lstParameter_AdcCalibSigList.Max = 0;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "outputFilterSelect";
            _lstParameter_AdcCalibSigList.TextGerman = "outputFilterSelect";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
            _lstParameter_AdcCalibSigList.PCOrder = 172;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.CHECKBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>();
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 1: hardware filtering on.
            _lstParameter_AdcCalibSigList.DefaultValue = 1;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 173.
            _orderID_AdcCalibSigList = 173;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 128 = 7228.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 128;
            _lstParameter_AdcCalibSigList.Description = "lowerTriggerLevel";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 8;
            // Offset 2 equals 1 + 1.
            _lstParameter_AdcCalibSigList.Bitoffset = 2;
            // Raw 8-bit register value, limited to 24..226 rather than the full 0..255. The help
            // text explains why the register value is entered directly.
            _lstParameter_AdcCalibSigList.Min = 24;
            _lstParameter_AdcCalibSigList.Max = 226;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "lowerTriggerLevel";
            _lstParameter_AdcCalibSigList.TextGerman = "lowerTriggerLevel";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            // The help text is joined with Environment.NewLine, so the line break is the
            // platform's own.
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. "
                                                            + System.Environment.NewLine + @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula."
                                                            + System.Environment.NewLine + @"That//s why the option of directly parameterizing the register value is provided.";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. "
                                                            + System.Environment.NewLine + @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula."
                                                            + System.Environment.NewLine + @"That//s why the option of directly parameterizing the register value is provided.";
            _lstParameter_AdcCalibSigList.PCOrder = 173;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.TEXTBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>();
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // The default 115 lies below the upper trigger default of 145.
            _lstParameter_AdcCalibSigList.DefaultValue = 115;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 174.
            _orderID_AdcCalibSigList = 174;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 129 = 7229.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 129;
            _lstParameter_AdcCalibSigList.Description = "upperTriggerLevel";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 8;
            // Offset 10 equals 2 + 8, the end of lowerTriggerLevel.
            _lstParameter_AdcCalibSigList.Bitoffset = 10;
            _lstParameter_AdcCalibSigList.Min = 24;
            _lstParameter_AdcCalibSigList.Max = 226;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "upperTriggerLevel";
            _lstParameter_AdcCalibSigList.TextGerman = "upperTriggerLevel";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)"
                                                            + System.Environment.NewLine + @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula."
                                                            + System.Environment.NewLine + @"That//s why the option of directly parameterizing the register value is provided.";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)"
                                                            + System.Environment.NewLine + @"Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula."
                                                            + System.Environment.NewLine + @"That//s why the option of directly parameterizing the register value is provided.";
            _lstParameter_AdcCalibSigList.PCOrder = 174;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.TEXTBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>();
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 145, inside 24..226 and above the lower default of 115.
            _lstParameter_AdcCalibSigList.DefaultValue = 145;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 175.
            _orderID_AdcCalibSigList = 175;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 130 = 7230.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 130;
            _lstParameter_AdcCalibSigList.Description = "filterCoefficients";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 2;
            // Offset 18 equals 10 + 8.
            _lstParameter_AdcCalibSigList.Bitoffset = 18;
            _lstParameter_AdcCalibSigList.Min = 0;
            // Two bits give four codes, 0..3, one per listed weight. The default 2 is the third
            // entry in list order.
            _lstParameter_AdcCalibSigList.Max = 3;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "filterCoefficients";
            _lstParameter_AdcCalibSigList.TextGerman = "filterCoefficients";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
            _lstParameter_AdcCalibSigList.PCOrder = 175;
            // The combobox lists four filter weights for the two bits.
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.COMBOBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>()
            {
                EFilterCoefficientsWeight.ONE_HALF,
                EFilterCoefficientsWeight.ONE_QUARTER,
                EFilterCoefficientsWeight.ONE_EIGHTH,
                EFilterCoefficientsWeight.ONE_SIXTEENTH
            };
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            _lstParameter_AdcCalibSigList.DefaultValue = 2;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 176.
            _orderID_AdcCalibSigList = 176;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 131 = 7231.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 131;
            _lstParameter_AdcCalibSigList.Description = "lowerTriggerTime";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 3;
            // Offset 20 equals 18 + 2.
            _lstParameter_AdcCalibSigList.Bitoffset = 20;
            _lstParameter_AdcCalibSigList.Min = 0;
            // Three bits give 0..7, and the sample count is 1 << value. For example, 3 means 8
            // samples and 7 means 128.
            _lstParameter_AdcCalibSigList.Max = 7;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "lowerTriggerTime";
            _lstParameter_AdcCalibSigList.TextGerman = "lowerTriggerTime";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            _lstParameter_AdcCalibSigList.PCOrder = 176;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.TEXTBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>();
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 0: by the help text, a single sample triggers.
            _lstParameter_AdcCalibSigList.DefaultValue = 0;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 177.
            _orderID_AdcCalibSigList = 177;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 132 = 7232.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 132;
            _lstParameter_AdcCalibSigList.Description = "lowerHysteresis";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 2;
            // Offset 23 equals 20 + 3.
            _lstParameter_AdcCalibSigList.Bitoffset = 23;
            _lstParameter_AdcCalibSigList.Min = 0;
            _lstParameter_AdcCalibSigList.Max = 3;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "lowerHysteresis";
            _lstParameter_AdcCalibSigList.TextGerman = "lowerHysteresis";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
            _lstParameter_AdcCalibSigList.PCOrder = 177;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.COMBOBOX;
            // Four hysteresis choices for the two bits.
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>()
            {
                EHysteresis.OFF,
                EHysteresis.FOUR,
                EHysteresis.EIGHT,
                EHysteresis.SIXTEEN
            };
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // 1 is the second entry in the hysteresis list.
            _lstParameter_AdcCalibSigList.DefaultValue = 1;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 178.
            _orderID_AdcCalibSigList = 178;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 133 = 7233.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 133;
            _lstParameter_AdcCalibSigList.Description = "upperTriggerTime";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 3;
            // Offset 25 equals 23 + 2.
            _lstParameter_AdcCalibSigList.Bitoffset = 25;
            _lstParameter_AdcCalibSigList.Min = 0;
            _lstParameter_AdcCalibSigList.Max = 7;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "upperTriggerTime";
            _lstParameter_AdcCalibSigList.TextGerman = "upperTriggerTime";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            _lstParameter_AdcCalibSigList.PCOrder = 178;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.TEXTBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>();
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 0: one sample, the same as lowerTriggerTime.
            _lstParameter_AdcCalibSigList.DefaultValue = 0;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 179.
            _orderID_AdcCalibSigList = 179;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 134 = 7234.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 134;
            _lstParameter_AdcCalibSigList.Description = "upperHysteresis";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 2;
            // Offset 28 equals 25 + 3.
            _lstParameter_AdcCalibSigList.Bitoffset = 28;
            _lstParameter_AdcCalibSigList.Min = 0;
            _lstParameter_AdcCalibSigList.Max = 3;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "upperHysteresis";
            _lstParameter_AdcCalibSigList.TextGerman = "upperHysteresis";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
            _lstParameter_AdcCalibSigList.PCOrder = 179;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.COMBOBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>()
            {
                EHysteresis.OFF,
                EHysteresis.FOUR,
                EHysteresis.EIGHT,
                EHysteresis.SIXTEEN
            };
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 1, the same as lowerHysteresis.
            _lstParameter_AdcCalibSigList.DefaultValue = 1;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Key 180, the last child.
            _orderID_AdcCalibSigList = 180;
            _lstParameter_AdcCalibSigList = new SParameterDefinition();
            // 7100 + 135 = 7235.
            _lstParameter_AdcCalibSigList.ParameterID = _BaseParameterID + 135;
            _lstParameter_AdcCalibSigList.Description = "measurementMode";
            _lstParameter_AdcCalibSigList.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter_AdcCalibSigList.ParameterTypeEn = EFWParameterType.BITELEMENT;
            _lstParameter_AdcCalibSigList.ParameterList = null;
            _lstParameter_AdcCalibSigList.SignedEn = ESigned.UNSIGNED;
            _lstParameter_AdcCalibSigList.Bitcount = 2;
            // Offset 30 equals 28 + 2. With 2 bits this ends at 32.
            _lstParameter_AdcCalibSigList.Bitoffset = 30;
            _lstParameter_AdcCalibSigList.Min = 0;
            // Two bits could hold 3, but Max 2 allows only the three listed modes.
            _lstParameter_AdcCalibSigList.Max = 2;
            _lstParameter_AdcCalibSigList.Scaling = 0;
            _lstParameter_AdcCalibSigList.Multiplier = 0;
            _lstParameter_AdcCalibSigList.ACL = EAccessControls.READ_WRITE;
            _lstParameter_AdcCalibSigList.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter_AdcCalibSigList.ConvertFunctionToFW = null;
            _lstParameter_AdcCalibSigList.ConvertFunctionToPC = null;
            _lstParameter_AdcCalibSigList.TextEnglish = "measurementMode";
            _lstParameter_AdcCalibSigList.TextGerman = "measurementMode";
            _lstParameter_AdcCalibSigList.GroupNameEnglish = "";
            _lstParameter_AdcCalibSigList.GroupNameGerman = "";
            _lstParameter_AdcCalibSigList.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
            _lstParameter_AdcCalibSigList.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
            _lstParameter_AdcCalibSigList.PCOrder = 180;
            _lstParameter_AdcCalibSigList.InputControl = EInputControl.COMBOBOX;
            _lstParameter_AdcCalibSigList.ComboboxElements = new List<Enum>()
            {
                EMeasurementMode.UPPER_LOWER_VOLT_LMT,
                EMeasurementMode.LOWER_VOLT_LIMIT,
                EMeasurementMode.UPPER_VOLT_LIMIT
            };
            _lstParameter_AdcCalibSigList.EnableComboboxValueInput = false;
            _lstParameter_AdcCalibSigList.Unit = "";
            _lstParameter_AdcCalibSigList.NumericPrecision = 0;
            // Default 0, the first listed mode.
            _lstParameter_AdcCalibSigList.DefaultValue = 0;
            _AdcCalibSigListStruct.Add(_orderID_AdcCalibSigList, _lstParameter_AdcCalibSigList);

            // Attaches the ten children to the container.
            _lstParameter.ParameterList = _AdcCalibSigListStruct;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            // 32 must equal the sum of the ten child bit counts.
            _lstParameter.Bitcount = 32;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            _lstParameter.Max = 0;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "";
            _lstParameter.TextGerman = "";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            // PCOrder 170 matches the top-level key.
            _lstParameter.PCOrder = 170;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.Unit = "";
            _lstParameter.NumericPrecision = 0;
            // Packing the child defaults at their offsets gives 1 + 1·2 + 115·2^2 + 145·2^10 +
            // 2·2^18 + 1·2^23 + 1·2^28 = 1 + 2 + 460 + 148480 + 524288 + 8388608 + 268435456 =
            // 277497295.
            _lstParameter.DefaultValue = 0;
            // The key is still 170; the child order IDs above used a separate variable.
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);
            // IDL.Parameter.ID_MCALMEASUREMENTCENTRECFG_MON_SSC_VM_VALUESTRUCT end

            _orderIDTopLevelParamList = 190; // IDL.Parameter.ID_UPPER_VCC_LIMIT
            // Key 190 was set on the line above. Keys 181 to 189 stay unused.
            _lstParameter = new SParameterDefinition();
            // 7100 + 120 = 7220.
            _lstParameter.ParameterID = _BaseParameterID + 120;
            _lstParameter.Description = "upperVccLimit";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Range 0..100 V. The help text gives the rated supply range 27.01..29.93 V, and the
            // default 31 sits above it.
            _lstParameter.Max = 100;
            _lstParameter.Scaling = -10;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Upper Vcc Limit";
            _lstParameter.TextGerman = "Upper Vcc Limit";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Upper VCC voltage limit for fault triggering. It//s used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]";
            _lstParameter.HelpTextGerman = @"Upper VCC voltage limit for fault triggering. It//s used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]";
            _lstParameter.PCOrder = 190;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "V";
            // Precision 0, so whole volts are shown despite Scaling -10.
            _lstParameter.NumericPrecision = 0;
            // Default 31 V, inside 0..100.
            _lstParameter.DefaultValue = 31;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 191.
            _orderIDTopLevelParamList = 191; // IDL.Parameter.ID_LOWER_VCC_LIMIT
            _lstParameter = new SParameterDefinition();
            // 7100 + 121 = 7221.
            _lstParameter.ParameterID = _BaseParameterID + 121;
            _lstParameter.Description = "lowerVccLimit";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Same 0..100 V range as the upper limit.
            _lstParameter.Max = 100;
            _lstParameter.Scaling = -10;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "Lower Vcc Limit";
            _lstParameter.TextGerman = "Lower Vcc Limit";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Lower VCC voltage limit for fault triggering. It//s the lower limit for a working microcontroller.";
            _lstParameter.HelpTextGerman = @"Lower VCC voltage limit for fault triggering. It//s the lower limit for a working microcontroller.";
            _lstParameter.PCOrder = 191;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "V";
            _lstParameter.NumericPrecision = 0;
            // The default 15 V stays below the upper limit default of 31 V.
            _lstParameter.DefaultValue = 15;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 192.
            _orderIDTopLevelParamList = 192; // IDL.Parameter.ID_BOOT_ERROR_DETECTION_TIME
            _lstParameter = new SParameterDefinition();
            // 7100 + 122 = 7222.
            _lstParameter.ParameterID = _BaseParameterID + 122;
            _lstParameter.Description = "bootErrorDetectionTimeout";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 16;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // Range 0..10000 ms; the default is 5000.
            _lstParameter.Max = 10000;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converters: milliseconds are stored as entered.
            _lstParameter.ConvertFunctionToFW = null;
            _lstParameter.ConvertFunctionToPC = null;
            _lstParameter.TextEnglish = "Boot Error Detection Time";
            _lstParameter.TextGerman = "Boot Error Detection Time";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Bootup blanking time for settings errors in measurements involving voltage.";
            _lstParameter.HelpTextGerman = @"Bootup blanking time for settings errors in measurements involving voltage.";
            _lstParameter.PCOrder = 192;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "ms";
            _lstParameter.NumericPrecision = 0;
            _lstParameter.DefaultValue = 5000;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);

            // Key 193, the last top-level entry.
            _orderIDTopLevelParamList = 193; // IDL.Parameter.ID_LOCKINAMP_MAX_AMPLITUDE
            _lstParameter = new SParameterDefinition();
            // 7100 + 123 = 7223.
            _lstParameter.ParameterID = _BaseParameterID + 123;
            _lstParameter.Description = "lockInAmpMaxAmplitude";
            _lstParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            _lstParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            _lstParameter.ParameterList = null;
            _lstParameter.SignedEn = ESigned.UNSIGNED;
            _lstParameter.Bitcount = 8;
            _lstParameter.Bitoffset = 0;
            _lstParameter.Min = 0;
            // A percentage from 0 to 100 stored in one byte.
            _lstParameter.Max = 100;
            _lstParameter.Scaling = 0;
            _lstParameter.Multiplier = 0;
            _lstParameter.ACL = EAccessControls.READ_WRITE;
            _lstParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            _lstParameter.ConvertFunctionToFW = this.ScaleToFWFunction;
            _lstParameter.ConvertFunctionToPC = this.ScaleToPCFunction;
            _lstParameter.TextEnglish = "lockInAmpMaxAmplitude";
            _lstParameter.TextGerman = "lockInAmpMaxAmplitude";
            _lstParameter.GroupNameEnglish = "";
            _lstParameter.GroupNameGerman = "";
            _lstParameter.HelpTextEnglish = @"Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.";
            _lstParameter.HelpTextGerman = @"Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.";
            _lstParameter.PCOrder = 193;
            _lstParameter.InputControl = EInputControl.TEXTBOX;
            _lstParameter.ComboboxElements = new List<Enum>();
            _lstParameter.EnableComboboxValueInput = false;
            _lstParameter.Unit = "%";
            _lstParameter.NumericPrecision = 0;
            // Default 14 %.
            _lstParameter.DefaultValue = 14;
            _topLevelParameterList.Add(_orderIDTopLevelParamList, _lstParameter);


            // Set correct comboboxlists for the charge and discharge current selectors
            foreach (var _parameterEntry in _topLevelParameterList)
            {
                // Fills the comboboxes of the charge selector (base+92) and the discharge selector
                // (base+94) with every EChargeDischargeCurrent value. This runs after all entries
                // exist. Matching is by ParameterID, so moving either entry to another order ID
                // does not affect it.
                if (_parameterEntry.Value.ParameterID == _BaseParameterID + 92 || _parameterEntry.Value.ParameterID == _BaseParameterID + 94)
                {
                    // AddRange appends to the list instance created in each definition. Running
                    // this loop twice on the same objects would list the values twice.
                    _parameterEntry.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrent)).Cast<Enum>().ToList());
                }
            }

            // Add parameters used as base for firmware-side calculations
            lstBaseParameterFWCalc.AddRange(new int[] { 7192 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // The IDs are absolute (7100 + offset). 7192 and 7194 are the charge and discharge
            // trim selectors (base+92, base+94). The Where filter skips IDs that are already in
            // the list.
            lstBaseParameterFWCalc.AddRange(new int[] { 7194 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // These sets overlap (7180 appears several times). The filter together with the
            // Distinct call below keeps each ID only once.
            lstBaseParameterFWCalc.AddRange(new int[] { 7153, 7179, 7180, 7181 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Both IDs are already present from the set before, so this call adds nothing; the
            // list holds 6 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7180, 7181 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7182, giving 7 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7180, 7182 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7151, giving 8 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7153, 7151, 7180, 7182 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds 7147 and 7139, the voltage/speed pair at keys 68 and 69, giving 10 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7147, 7139 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7183, giving 11 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7153, 7183, 7180, 7181 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds 7158, 7161 and 7163, giving 14 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7163 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7166, giving 15 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7166 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7169, giving 16 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7169 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7172, giving 17 IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7172 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7161 is already present, so the final list keeps 17 IDs: 7192, 7194, 7153, 7179,
            // 7180, 7181, 7182, 7151, 7147, 7139, 7183, 7158, 7161, 7163, 7166, 7169, 7172.
            lstBaseParameterFWCalc.AddRange(new int[] { 7161 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            // Make sure, we have an unique list of numbers
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();

            // Set min and max limits according to the corresponding min and max qualifiers
            lstParameterStructure = this.SetMinMaxDataTypeLimits(lstParameterStructure, true);

            // Once finished, synchroizing the addition of the new elements, we set the related resp. lists of the
            // dictionaries corresponding to a firmware release.
            if (oParameterSetDefinitionsDict.ContainsKey(_fwreleaseCurrentParameterSet))
            {
                // Removing an existing entry before Add makes a second full build replace the old
                // 0.4.0 definition instead of throwing on a duplicate key.
                oParameterSetDefinitionsDict.Remove(_fwreleaseCurrentParameterSet);
            }
            // The flat view is built from the structure after SetMinMaxDataTypeLimits, so it
            // carries the adjusted limits.
            oParameterSetDefinitionsDict.Add(_fwreleaseCurrentParameterSet, this.GetFlatParameterStructure(lstParameterStructure, _fwreleaseCurrentParameterSet));

            // Same replace-by-remove step as for oParameterSetDefinitionsDict, so a second full
            // build overwrites the nested structure for 0.4.0.
            if (oParameterSetDefinitions.ContainsKey(_fwreleaseCurrentParameterSet))
            {
                // Drops the earlier 0.4.0 structure so the Add below does not fail on a duplicate
                // key.
                oParameterSetDefinitions.Remove(_fwreleaseCurrentParameterSet);
            }
            // The nested structure stored here is the same instance that was flattened just above.
            oParameterSetDefinitions.Add(_fwreleaseCurrentParameterSet, lstParameterStructure);
            // Same replace step for the base-ID list.
            if (ParameterBaseFWCalculation.ContainsKey(_fwreleaseCurrentParameterSet))
            {
                // Drops the earlier list so the Add below does not fail on a duplicate key.
                ParameterBaseFWCalculation.Remove(_fwreleaseCurrentParameterSet);
            }
            // Replaces any earlier list for 0.4.0 with the list of base IDs for firmware-side
            // calculations.
            ParameterBaseFWCalculation.Add(_fwreleaseCurrentParameterSet, lstBaseParameterFWCalc);
        }
    }
}
