/*
 * Builds the parameter definition tree for the 1.0.0 layout of the DMS factory image and registers
 * it in per-version dictionaries shared by the partial class FactoryParameterDMS.
 * BuildParameterStructure100 first records the image size for the version, and with lazyLoad set
 * it stops there. Otherwise it fills one SortedList of SParameterDefinition entries. Three of
 * those entries are COMPLEX parents that carry their own sorted list of BITELEMENT children packed
 * into one 32- or 16-bit word. Every ParameterID is derived from parameterOffset, while each list
 * key fixes the enumeration order. After the tree is complete, the method fills the bridge-driver
 * current combo lists from EChargeDischargeCurrent, collects a deduplicated ID list, applies
 * SetMinMaxDataTypeLimits, and replaces any earlier 1.0.0 entries in the flat, nested and ID-list
 * dictionaries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// MethodImplOptions.Synchronized makes the runtime hold a lock on this instance for the
        /// whole call. Two builds on the same object therefore cannot interleave their
        /// remove-then-add steps on the shared dictionaries at the end. The lock only excludes
        /// other code that is synchronized on the same instance; code that reads or writes those
        /// dictionaries without that lock is not held back.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        void BuildParameterStructure100(bool lazyLoad = false)
        {
            Version specVersion = new Version("1.0.0");
            // Every ParameterID below is derived from this base. The identity bit fields use
            // parameterOffset + 1 to + 5, serial and production info use + 6 to + 35, and the
            // remaining fields use parameterOffset + 7 + n; for example csaGain is 7100 + 7 + 51 =
            // 7158. Changing the base shifts every ID in this set, including the IDs matched by
            // the foreach and gathered into the calculation list at the end.
            int parameterOffset = 7100;

            // The image size is registered only when the version is absent, so the first value
            // recorded for 1.0.0 stays. Unlike the three dictionary entries written at the end,
            // this entry is not replaced when the method is called again.
            if (!dictFactoryImageSizes.ContainsKey(specVersion))
            {
                dictFactoryImageSizes.Add(specVersion, C_FACTORY_IMAGE_SIZE);
            }

            // Lazy mode returns right after the size registration. No definitions, no ID list and
            // no dictionary entries for 1.0.0 exist after such a call, so a caller that needs the
            // parameter tree has to call again with lazyLoad false.
            if (lazyLoad)
            {
                return;
            }

            // Collects the ParameterIDs that are stored for this version in
            // ParameterBaseFWCalculation at the end. The list starts empty on every call, so IDs
            // from an earlier build cannot carry over into a new one.
            List<int> lstBaseParameterFWCalc = new List<int>();

            #region ParameterSet_DMS_v100

            // Declared here but assigned only after the whole tree is built. It then refers to the
            // same SortedList as ParameterSet_AppFirmwareIdentity and is replaced by the result of
            // SetMinMaxDataTypeLimits before anything is registered.
            SortedList<int, SParameterDefinition> ParameterSet_DMS_v100;

            #region #00 - AppFirmwareIdentity

            // Root list of the 1.0.0 set. Each int key equals that entry's PCOrder, and SortedList
            // enumerates by ascending key no matter in which order Add is called. SortedList.Add
            // throws ArgumentException for a key that is already present, so every new root entry
            // needs a key no other root entry uses.
            SortedList<int, SParameterDefinition> ParameterSet_AppFirmwareIdentity = new SortedList<int, SParameterDefinition>();
            // COMPLEX parent for the 32-bit identity word. Its header fields are set here and the
            // rest after its five children are built, where ParameterList is pointed at the
            // finished child list.
            SParameterDefinition ParameterSet_AppFirmwareIdentity_TopBranch = new SParameterDefinition();

            // ID 7100 is the lowest in this set; the five bit fields under this parent take the
            // next IDs, 7101 to 7105.
            ParameterSet_AppFirmwareIdentity_TopBranch.ParameterID = parameterOffset;
            ParameterSet_AppFirmwareIdentity_TopBranch.Description = "app_firmware_identity";
            ParameterSet_AppFirmwareIdentity_TopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            // ParameterTypeEn COMPLEX, not the classification, is what sets the parent apart from
            // its children: all six share PARAMETER classification, but only this entry receives a
            // ParameterList.
            ParameterSet_AppFirmwareIdentity_TopBranch.ParameterTypeEn = EFWParameterType.COMPLEX;

            #region #00 - ProductVariant

            // Child list of the identity word. The Bitcount and Bitoffset pairs tile 32 bits with
            // no gap: 4 bits at offset 0 (bits 0-3), 12 at 4 (4-15), 8 at 16 (16-23), 4 at 24
            // (24-27) and 4 at 28 (28-31), which adds up to the parent's Bitcount of 32. Widening
            // one field means shifting the offsets of every field after it.
            SortedList<int, SParameterDefinition> ProductVariant_BitElements = new SortedList<int, SParameterDefinition>();
            // This variable is reused for every bit element and several root entries. Each block
            // starts from a new SParameterDefinition, so a field that a block leaves unset keeps
            // the type's default instead of the value from the previous entry.
            SParameterDefinition tmpTopBranch00 = new SParameterDefinition();

            tmpTopBranch00.ParameterID = parameterOffset + 1;
            tmpTopBranch00.Description = "productVariant";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            // BITELEMENT marks a slice of the parent's word; Bitoffset and Bitcount below give the
            // slice, here the lowest 4 bits.
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            // Leaf entries carry a null ParameterList; in this set only the three COMPLEX entries
            // get a child list.
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 4 bits give this field the raw range 0 to 15.
            tmpTopBranch00.Bitcount = 4;
            tmpTopBranch00.Bitoffset = 0;
            // Min and Max are both 0 here, as on most entries in this set that have no explicit
            // range. The whole set later goes through SetMinMaxDataTypeLimits with its second
            // argument true, after these values are in place.
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            // ACL is set per entry. This field is READ_WRITE, while the eight production-info
            // words further down are READ only, and CustomerVisibility is NO_ACCESS as on the
            // other entries in this set.
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "Product Variant";
            tmpTopBranch00.TextGerman = "Product Variant";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.PCOrder = 1;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            // The combobox offers a single STANDARD choice from EInternalProductVariant_Standard.
            // EnableComboboxValueInput is true on the identity comboboxes and false on csaGain,
            // sensorType and the MON settings comboboxes.
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EInternalProductVariant_Standard.STANDARD };
            tmpTopBranch00.EnableComboboxValueInput = true;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            // Default 0 lies inside the 4-bit range 0 to 15.
            tmpTopBranch00.DefaultValue = 0;

            // Child key 1 matches PCOrder 1. The sibling keys 1 to 5 rise with the bit offsets, so
            // the children enumerate lowest slice first.
            ProductVariant_BitElements.Add(1, tmpTopBranch00);

            #endregion
            #region #01 - ProductType

            // New instance for productType. From here on each block follows the same pattern:
            // create, assign each field, then Add under a key equal to its PCOrder.
            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 2;
            tmpTopBranch00.Description = "productType";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 12 bits at offset 4 cover bits 4 to 15, giving raw values 0 to 4095.
            tmpTopBranch00.Bitcount = 12;
            tmpTopBranch00.Bitoffset = 4;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "Product Type";
            tmpTopBranch00.TextGerman = "Product Type";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.PCOrder = 2;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            // Five EInternalProductType members are offered. The numbers behind them come from
            // that enum, not from this block.
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EInternalProductType.UNKNOWN, EInternalProductType.DMS_GENERIC, EInternalProductType.DMS_DMD500, EInternalProductType.DMS_DMD660, EInternalProductType.DMS_DMG90 };
            tmpTopBranch00.EnableComboboxValueInput = true;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            // Default 13 lies within the 12-bit range 0 to 4095.
            tmpTopBranch00.DefaultValue = 13;

            ProductVariant_BitElements.Add(2, tmpTopBranch00);

            #endregion
            #region #02 - FirmwareType

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 3;
            tmpTopBranch00.Description = "firmwareType";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 8 bits at offset 16 cover bits 16 to 23, raw 0 to 255.
            tmpTopBranch00.Bitcount = 8;
            tmpTopBranch00.Bitoffset = 16;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "Firmware Type";
            tmpTopBranch00.TextGerman = "Firmware Type";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.PCOrder = 3;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            // Six EFWPlatformType members are offered for this field, with free value input
            // enabled like the other identity comboboxes.
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EFWPlatformType.UNKNOWN, EFWPlatformType.OFFICE_PLATFORM, EFWPlatformType.OFFICE_MODULEKIT, EFWPlatformType.HOME_CARE_PLATFORM, EFWPlatformType.HOME_MODULEKIT, EFWPlatformType.HANDSET_PLATFORM};
            tmpTopBranch00.EnableComboboxValueInput = true;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            // Default 2 fits the 8-bit slice.
            tmpTopBranch00.DefaultValue = 2;

            ProductVariant_BitElements.Add(3, tmpTopBranch00);

            #endregion
            #region #03 - ProductLine

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 4;
            tmpTopBranch00.Description = "productLine";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 4 bits at offset 24 cover bits 24 to 27, raw 0 to 15.
            tmpTopBranch00.Bitcount = 4;
            tmpTopBranch00.Bitoffset = 24;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "Product Line";
            tmpTopBranch00.TextGerman = "Product Line";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.PCOrder = 4;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EProductLine.UNKNOWN, EProductLine.OFFICE, EProductLine.HOME_CARE, EProductLine.HANDSET };
            tmpTopBranch00.EnableComboboxValueInput = true;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            // Default 1, within 0 to 15.
            tmpTopBranch00.DefaultValue = 1;

            ProductVariant_BitElements.Add(4, tmpTopBranch00);

            #endregion
            #region #04 - Reserved/Unused

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 5;
            tmpTopBranch00.Description = "reserved/unused";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // These last 4 bits, 28 to 31, complete the 32-bit word. Without this element no child
            // would cover the top nibble of the parent.
            tmpTopBranch00.Bitcount = 4;
            tmpTopBranch00.Bitoffset = 28;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "Reserved/Unused";
            tmpTopBranch00.TextGerman = "Reserved/Unused";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.PCOrder = 5;
            // The reserved field uses a plain TEXTBOX with an empty combobox list, unlike the four
            // comboboxes before it.
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            ProductVariant_BitElements.Add(5, tmpTopBranch00);

            #endregion
            #region TopBranch of ProductVariant

            // The child list is attached only after all five children are added. SortedList is a
            // reference type, so the parent holds the same list object, and any later change to
            // ProductVariant_BitElements would show through the parent as well.
            ParameterSet_AppFirmwareIdentity_TopBranch.ParameterList = ProductVariant_BitElements;
            ParameterSet_AppFirmwareIdentity_TopBranch.SignedEn = ESigned.UNSIGNED;
            // 32 bits is the sum of the children's widths, 4 + 12 + 8 + 4 + 4.
            ParameterSet_AppFirmwareIdentity_TopBranch.Bitcount = 32;
            ParameterSet_AppFirmwareIdentity_TopBranch.Bitoffset = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.Min = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.Max = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.Scaling = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.Multiplier = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.ACL = EAccessControls.READ_WRITE;
            ParameterSet_AppFirmwareIdentity_TopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            ParameterSet_AppFirmwareIdentity_TopBranch.TextEnglish = "";
            ParameterSet_AppFirmwareIdentity_TopBranch.TextGerman = "";
            ParameterSet_AppFirmwareIdentity_TopBranch.GroupNameEnglish = "";
            ParameterSet_AppFirmwareIdentity_TopBranch.GroupNameGerman = "";
            // PCOrder 0, together with root key 0, puts the identity word first in the root list,
            // ahead of serial at 10.
            ParameterSet_AppFirmwareIdentity_TopBranch.PCOrder = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.InputControl = EInputControl.TEXTBOX;
            ParameterSet_AppFirmwareIdentity_TopBranch.ComboboxElements = new List<System.Enum> { };
            ParameterSet_AppFirmwareIdentity_TopBranch.Unit = "";
            ParameterSet_AppFirmwareIdentity_TopBranch.NumericPrecision = 0;
            ParameterSet_AppFirmwareIdentity_TopBranch.DefaultValue = 0;

            // Root key 0 for the identity parent. Its children keep their own keys 1 to 5 inside
            // ParameterList, a separate SortedList, so those keys cannot collide with root keys.
            ParameterSet_AppFirmwareIdentity.Add(0, ParameterSet_AppFirmwareIdentity_TopBranch);

            #endregion

            SParameterDefinition tmpTopBranch = new SParameterDefinition();

            #region Serial

            tmpTopBranch = new SParameterDefinition();
            // Serial is a plain 32-bit unsigned PARAMETER rather than a COMPLEX word, with ID 7100
            // + 6 = 7106.
            tmpTopBranch.ParameterID = parameterOffset + 6;
            tmpTopBranch.Description = "serial";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            // 32 unsigned bits hold 0 to 4294967295; per the help text a value of 0 may be left in
            // place when the device has another unique ID.
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Serial";
            tmpTopBranch.TextGerman = "Serial";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            // A verbatim string keeps its line breaks and the leading spaces of its continuation
            // lines, so this help text contains those newlines and that indentation exactly as
            // typed.
            tmpTopBranch.HelpTextEnglish = 
@"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";

            tmpTopBranch.HelpTextGerman =
@"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            // PCOrder 10 leaves root keys 1 to 9 unused. Gaps do no harm, because SortedList
            // orders by key value rather than by position.
            tmpTopBranch.PCOrder = 10;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(10, tmpTopBranch);

            #endregion
            #region HardwareRevision

            tmpTopBranch = new SParameterDefinition();
            // hardwareRevision takes ID 7100 + 7 + 66 = 7173, although it sits at key 11 right
            // after serial. IDs and list keys are independent throughout this set, so IDs cannot
            // be assumed to rise with key order.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 66;
            tmpTopBranch.Description = "hardwareRevision";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            // 8 unsigned bits give the raw range 0 to 255; the default below is 1.
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Hardware Revision";
            tmpTopBranch.TextGerman = "Hardware Revision";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            // The // sequences inside this help text are characters of the verbatim string
            // literal, not C# comments, and the German text is set to the same English wording as
            // the English one.
            tmpTopBranch.HelpTextGerman =
@"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            tmpTopBranch.HelpTextEnglish =
@"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            tmpTopBranch.PCOrder = 11;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 1;

            // Root key 11 follows serial's 10.
            ParameterSet_AppFirmwareIdentity.Add(11, tmpTopBranch);

            #endregion

            #region ProductionInfo_0-3

            tmpTopBranch = new SParameterDefinition();
            // ProductionInfo_0-3 takes ID 7107. The following production-info words step the ID by
            // 4 (7111, 7115 and so on up to 7135), so 7108 to 7110 and the other values in between
            // are not used in this set.
            tmpTopBranch.ParameterID = parameterOffset + 7;
            tmpTopBranch.Description = "productionInfo_0-3";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            // READ only, unlike most of the set, so these 32-bit production-info words are the
            // entries marked as not writable through ACL.
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_0-3";
            tmpTopBranch.TextGerman = "ProductionInfo_0-3";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            // The help text describes the value as an unstructured byte stream. Accordingly the
            // entry has no scaling, no multiplier and no conversion delegates.
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            // Root keys 12, 16, 20 and so on up to 40 also step by 4 for the eight production-info
            // words, in step with the ID stride.
            tmpTopBranch.PCOrder = 12;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(12, tmpTopBranch);

            #endregion
            #region ProductionInfo_4-7

            tmpTopBranch = new SParameterDefinition();
            // Second production-info word, ID 7100 + 11 = 7111, root key 16.
            tmpTopBranch.ParameterID = parameterOffset + 11;
            tmpTopBranch.Description = "productionInfo_4-7";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_4-7";
            tmpTopBranch.TextGerman = "ProductionInfo_4-7";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.PCOrder = 16;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(16, tmpTopBranch);

            #endregion
            #region ProductionInfo_8-11

            tmpTopBranch = new SParameterDefinition();
            // Third word, ID 7115, root key 20, same READ-only 32-bit layout.
            tmpTopBranch.ParameterID = parameterOffset + 15;
            tmpTopBranch.Description = "productionInfo_8-11";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_8-11";
            tmpTopBranch.TextGerman = "ProductionInfo_8-11";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.PCOrder = 20;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(20, tmpTopBranch);

            #endregion
            #region ProductionInfo_12-15

            tmpTopBranch = new SParameterDefinition();
            // Fourth word, ID 7119, root key 24.
            tmpTopBranch.ParameterID = parameterOffset + 19;
            tmpTopBranch.Description = "productionInfo_12-15";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_12-15";
            tmpTopBranch.TextGerman = "ProductionInfo_12-15";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.PCOrder = 24;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(24, tmpTopBranch);

            #endregion
            #region ProductionInfo_16-19

            tmpTopBranch = new SParameterDefinition();
            // Fifth word, ID 7123, root key 28. From this block on the help texts are assigned
            // before the group names; each field is assigned on its own, so the order of these
            // statements does not change the result.
            tmpTopBranch.ParameterID = parameterOffset + 23;
            tmpTopBranch.Description = "productionInfo_16-19";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_16-19";
            tmpTopBranch.TextGerman = "ProductionInfo_16-19";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 28;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(28, tmpTopBranch);

            #endregion
            #region ProductionInfo_20-23

            tmpTopBranch = new SParameterDefinition();
            // Sixth word, ID 7127, root key 32.
            tmpTopBranch.ParameterID = parameterOffset + 27;
            tmpTopBranch.Description = "productionInfo_20-23";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_20-23";
            tmpTopBranch.TextGerman = "ProductionInfo_20-23";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 32;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(32, tmpTopBranch);

            #endregion
            #region ProductionInfo_24-27

            tmpTopBranch = new SParameterDefinition();
            // Seventh word, ID 7131, root key 36.
            tmpTopBranch.ParameterID = parameterOffset + 31;
            tmpTopBranch.Description = "productionInfo_24-27";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_24-27";
            tmpTopBranch.TextGerman = "ProductionInfo_24-27";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 36;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(36, tmpTopBranch);

            #endregion
            #region ProductionInfo_28-31

            tmpTopBranch = new SParameterDefinition();
            // Eighth and last word, ID 7135, root key 40. The eight 32-bit words give 256 bits, or
            // 32 bytes, which matches the 0-3 to 28-31 suffixes of their names.
            tmpTopBranch.ParameterID = parameterOffset + 35;
            tmpTopBranch.Description = "productionInfo_28-31";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "ProductionInfo_28-31";
            tmpTopBranch.TextGerman = "ProductionInfo_28-31";
            tmpTopBranch.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 40;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(40, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // Padding entries are ordinary PARAMETER definitions that carry only descriptive text.
            // This one is 8 bits wide, with ID 7178 and root key 41.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 71;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 41;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(41, tmpTopBranch);

            #endregion
            #region BillOfMaterialRevision

            tmpTopBranch = new SParameterDefinition();
            // billOfMaterialRevision has ID 7177, one below the padding entry before it (7178),
            // and sits at root key 44. This is another spot where ID order and key order differ.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 70;
            tmpTopBranch.Description = "billOfMaterialRevision";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            // 16 unsigned bits give 0 to 65535 for the revision number.
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Bill Of Material Rev";
            tmpTopBranch.TextGerman = "Bill Of Material Rev";
            tmpTopBranch.HelpTextEnglish = "Bill Of Material (BOM) Number of Product";
            tmpTopBranch.HelpTextGerman = "Bill Of Material (BOM) Number of Product";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 44;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(44, tmpTopBranch);

            #endregion
            #region FlashWriteAutoFlushTimeout


            #region FlashWriteAutoFlushTimeout_BitElements

            // Children of flashWriteAutoFlushTimeout: a 15-bit timeout at offset 0 (bits 0-14) and
            // a 1-bit override flag at offset 15. Together they make up the parent's 16 bits.
            // According to the help texts the timeout takes effect only when the flag is set.
            SortedList<int, SParameterDefinition> FlashWriteAutoFlushTimeout_BitElements = new SortedList<int, SParameterDefinition>();
            tmpTopBranch00 = new SParameterDefinition();

            // ID 7175. The parent is 7174 and the flag 7176, so this group's IDs are consecutive,
            // unlike many of the root entries around it.
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 68;
            tmpTopBranch00.Description = "AutoFlushTimeout";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 15 bits give a raw range of 0 to 32767. Per the help text a value of 0 switches the
            // write-back buffering off.
            tmpTopBranch00.Bitcount = 15;
            tmpTopBranch00.Bitoffset = 0;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "AutoFlushTimeout";
            tmpTopBranch00.TextGerman = "AutoFlushTimeout";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = 
@"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";

            tmpTopBranch00.HelpTextGerman =
@"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
            tmpTopBranch00.PCOrder = 51;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            // The unit ms is attached for display; no conversion delegates are assigned to this
            // child.
            tmpTopBranch00.Unit = "ms";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            // Child keys 51 and 52 sit right above the parent's root key 50, but they live in the
            // child list and do not occupy root keys.
            FlashWriteAutoFlushTimeout_BitElements.Add(51, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 69;
            tmpTopBranch00.Description = "AutoFlushTimeout Override";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // A single bit at offset 15, the top bit of the 16-bit word, edited as 0 or 1 through
            // the CHECKBOX set below.
            tmpTopBranch00.Bitcount = 1;
            tmpTopBranch00.Bitoffset = 15;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.TextEnglish = "AutoFlushTimeout Override";
            tmpTopBranch00.TextGerman = "AutoFlushTimeout Override";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect.";
            tmpTopBranch00.HelpTextGerman = "A boolean flag that must be set in order for the override to take effect.";
            tmpTopBranch00.PCOrder = 52;
            tmpTopBranch00.InputControl = EInputControl.CHECKBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            FlashWriteAutoFlushTimeout_BitElements.Add(52, tmpTopBranch00);

            #endregion
            #region TopBranch of FlashWriteAutoFlushTimeout

            tmpTopBranch = new SParameterDefinition();
            // Parent ID 7174. ParameterList points at the two-element child list, and Bitcount 16
            // equals 15 + 1.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 67;
            tmpTopBranch.Description = "flashWriteAutoFlushTimeout";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.COMPLEX;
            tmpTopBranch.ParameterList = FlashWriteAutoFlushTimeout_BitElements;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "";
            tmpTopBranch.TextGerman = "";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            // PCOrder and root key 50 place the flash word after the BOM revision at 44 and before
            // the padding at 55.
            tmpTopBranch.PCOrder = 50;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(50, tmpTopBranch);

            #endregion

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 16-bit padding with ID 7186 and root key 55.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 79;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 55;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(55, tmpTopBranch);

            #endregion
            #region DCACConversionFactor

            tmpTopBranch = new SParameterDefinition();
            // dcAcConversionFactor is 32-bit unsigned with ID 7153, one of the IDs collected for
            // ParameterBaseFWCalculation at the end. Scaling -16 is stored with the entry, and
            // ScaleToFWFunction and ScaleToPCFunction are attached as its ConvertFunctionToFW and
            // ConvertFunctionToPC delegates.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 46;
            tmpTopBranch.Description = "dcAcConversionFactor";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Both conversion delegates are method groups of this class. Later entries that set
            // them to null, or never assign them, carry no delegate.
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "DC/AC Conversion Factor";
            tmpTopBranch.TextGerman = "DC/AC Conversion Factor";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)";
            tmpTopBranch.HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)";
            tmpTopBranch.PCOrder = 60;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 2;
            // Default 2.82 is 2·√2 ≈ 2.828 cut to the two decimals that NumericPrecision 2 gives;
            // the help text names 2*sqrt(2) as the default.
            tmpTopBranch.DefaultValue = 2.82m;

            ParameterSet_AppFirmwareIdentity.Add(60, tmpTopBranch);

            #endregion
            #region MinCurrentSlowDrive

            tmpTopBranch = new SParameterDefinition();
            // minCurrentSlowDrive has ID 7179 and sits at root key 61; it is in the first multi-ID
            // group added to the calculation list at the end.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 72;
            tmpTopBranch.Description = "minCurrentSlowDrive";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            // SIGNED, so the 16-bit raw value spans -32768 to 32767. The other current entries
            // (currentForMaxAcceleration, additionalCurrentForStartDriving, startingCurrent) use
            // the same signed 16-bit layout with Scaling -9.
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -9;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Min Current Slow Drive";
            tmpTopBranch.TextGerman = "Min Current Slow Drive";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Current needed to make the motor in the column at least turn without load";
            tmpTopBranch.HelpTextGerman = "Current needed to make the motor in the column at least turn without load";
            tmpTopBranch.PCOrder = 61;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { }; ;
            tmpTopBranch.Unit = "A";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.8m;

            ParameterSet_AppFirmwareIdentity.Add(61, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 16-bit padding with ID 7187 and root key 62.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 80;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 62;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(62, tmpTopBranch);

            #endregion
            #region ClampToCoilResistanceFactor

            tmpTopBranch = new SParameterDefinition();
            // clampToCoilResistanceFactor has ID 7180. It shares the 32-bit unsigned, Scaling -16
            // layout of the resistance values, and it appears in several of the groups added to
            // the calculation list at the end.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 73;
            tmpTopBranch.Description = "clampToCoilResistanceFactor";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Clamp To Coil Resistance Factor";
            tmpTopBranch.TextGerman = "Clamp To Coil Resistance Factor";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology";
            tmpTopBranch.HelpTextGerman = "Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology";
            tmpTopBranch.PCOrder = 63;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.667m;

            ParameterSet_AppFirmwareIdentity.Add(63, tmpTopBranch);

            #endregion
            #region MotorDCClampResistance

            tmpTopBranch = new SParameterDefinition();
            // motorDcClampResistance has ID 7181, is 32 bits wide with Scaling -16 and unit Ω, and
            // defaults to 0.65. It enters the calculation list in the group 7153, 7179, 7180,
            // 7181.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 74;
            tmpTopBranch.Description = "motorDcClampResistance";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Motor DC Clamp Resistancer";
            tmpTopBranch.TextGerman = "Motor DC Clamp Resistancer";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "DC Resistance measured between two motor clamps";
            tmpTopBranch.HelpTextGerman = "DC Resistance measured between two motor clamps";
            tmpTopBranch.PCOrder = 64;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Ω";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.65m;

            ParameterSet_AppFirmwareIdentity.Add(64, tmpTopBranch);

            #endregion
            #region MotorAcClampResistance

            tmpTopBranch = new SParameterDefinition();
            // motorAcClampResistance has ID 7182. The help text defines it as (U_tiptip_high −
            // U_tiptip_low)/(I_rms_high − I_rms_low). For example, tip-to-tip voltages of 12 V and
            // 10 V at currents of 5 A and 1 A give 2 / 4 = 0.5 Ω, the default below.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 75;
            tmpTopBranch.Description = "motorAcClampResistance";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Motor AC Clamp Resistancer";
            tmpTopBranch.TextGerman = "Motor AC Clamp Resistancer";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )";
            tmpTopBranch.HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )";
            tmpTopBranch.PCOrder = 65;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Ω";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.5m;

            ParameterSet_AppFirmwareIdentity.Add(65, tmpTopBranch);

            #endregion
            #region CurrentForMaxAcceleration

            tmpTopBranch = new SParameterDefinition();
            // currentForMaxAcceleration has ID 7151. It uses Scaling -9 like the other currents,
            // and it first joins the calculation list in the group 7153, 7151, 7180, 7182.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 44;
            tmpTopBranch.Description = "currentForMaxAcceleration";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -9;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Current for Max Acceleration";
            tmpTopBranch.TextGerman = "Current for Max Acceleration";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 66;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "A";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 1.2m;

            ParameterSet_AppFirmwareIdentity.Add(66, tmpTopBranch);

            #endregion
            #region additionalCurrentForStartDriving

            tmpTopBranch = new SParameterDefinition();
            // additionalCurrentForStartDriving has ID 7183 and root key 67. It is the only new ID
            // in the calculation group 7153, 7183, 7180, 7181.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 76;
            tmpTopBranch.Description = "additionalCurrentForStartDriving";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -9;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Additional Current for Start Driving";
            tmpTopBranch.TextGerman = "Additional Current for Start Driving";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 67;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "A";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.5m;

            ParameterSet_AppFirmwareIdentity.Add(67, tmpTopBranch);

            #endregion
            #region InnerMotorVoltageTipTip

            tmpTopBranch = new SParameterDefinition();
            // innerMotorVoltageTipTip has ID 7147, is 16-bit unsigned with Scaling -10, and
            // defaults to 17.5 V. Its help text ties it to innerMotorVoltageSpeed (ID 7139), and
            // the two enter the calculation list as a pair.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 40;
            tmpTopBranch.Description = "innerMotorVoltageTipTip";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -10;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Inner Motor Voltage TipTip";
            tmpTopBranch.TextGerman = "Inner Motor Voltage TipTip";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.";
            tmpTopBranch.HelpTextGerman = "Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.";
            tmpTopBranch.PCOrder = 68;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "V";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 17.5m;

            ParameterSet_AppFirmwareIdentity.Add(68, tmpTopBranch);

            #endregion
            #region InnerMotorVoltageSpeed

            tmpTopBranch = new SParameterDefinition();
            // innerMotorVoltageSpeed has ID 7139 and is SIGNED 16-bit with Scaling -6, default 93
            // Rev/s. The //Inner Motor Voltage TipTip// in its help text names the entry above by
            // that entry's TextEnglish.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 32;
            tmpTopBranch.Description = "innerMotorVoltageSpeed";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -6;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Inner Motor VoltageSpeed";
            tmpTopBranch.TextGerman = "Inner Motor VoltageSpeed";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Rotor frequence where //Inner Motor Voltage TipTip// was determined.";
            tmpTopBranch.HelpTextGerman = "Rotor frequence where //Inner Motor Voltage TipTip// was determined.";
            tmpTopBranch.PCOrder = 69;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Rev/s";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 93m;

            ParameterSet_AppFirmwareIdentity.Add(69, tmpTopBranch);

            #endregion
            #region MaxAllowedMotorSpeed

            tmpTopBranch = new SParameterDefinition();
            // maxAllowedMotorSpeed has ID 7100 + 7 + 92 = 7199. The foreach at the end compares
            // against parameterOffset + 92 = 7192, without the extra 7, so it matches the
            // charge-current selector and not this entry.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 92;
            tmpTopBranch.Description = "maxAllowedMotorSpeed";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -6;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Max Motor Speed";
            tmpTopBranch.TextGerman = "Max Motor Speed";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Maximum allowed rotor frequency";
            tmpTopBranch.HelpTextGerman = "Maximum allowed rotor frequency";
            tmpTopBranch.PCOrder = 70;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Rev/s";
            tmpTopBranch.NumericPrecision = 2;
            // Default 103 Rev/s lies above the 93 Rev/s at which the inner motor voltage is given.
            tmpTopBranch.DefaultValue = 103m;

            ParameterSet_AppFirmwareIdentity.Add(70, tmpTopBranch);

            #endregion
            #region VoltageMin

            tmpTopBranch = new SParameterDefinition();
            // voltageMin has ID 7142 and is the first entry classified FW_PARAMETER. The other
            // FW_PARAMETER entries in this set are motorDcCoilResistance, motorAcCoilResistance,
            // voltageRequiredForAcceleration, motorVoltageConstant, startingCurrent, csaGain, the
            // four factor numerators and the two bridge-driver FullRange flags.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 35;
            tmpTopBranch.Description = "voltageMin";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -10;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Voltage Min";
            tmpTopBranch.TextGerman = "Voltage Min";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Minimum Voltage used to start turning the motor.";
            tmpTopBranch.HelpTextGerman = "Minimum Voltage used to start turning the motor.";
            tmpTopBranch.PCOrder = 71;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "V";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.98249m;

            ParameterSet_AppFirmwareIdentity.Add(71, tmpTopBranch);

            #endregion
            #region MotorDCCoilResistance

            tmpTopBranch = new SParameterDefinition();
            // motorDcCoilResistance has ID 7184 and FW_PARAMETER classification, and its help text
            // calls it a calculated value. The ID 7184 is not among those gathered for
            // ParameterBaseFWCalculation, while the clamp resistances 7181 and 7182 and the factor
            // 7180 are.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 77;
            tmpTopBranch.Description = "motorDcCoilResistance";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Motor DC Coil Resistance";
            tmpTopBranch.TextGerman = "Motor DC Coil Resistance";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Calculated DC Resistance";
            tmpTopBranch.HelpTextGerman = "Calculated DC Resistance";
            tmpTopBranch.PCOrder = 73;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Ω";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.4355m;

            ParameterSet_AppFirmwareIdentity.Add(73, tmpTopBranch);

            #endregion
            #region MotorACCoilResistance

            tmpTopBranch = new SParameterDefinition();
            // motorAcCoilResistance has ID 7185 and FW_PARAMETER classification, with the same
            // 32-bit Scaling -16 layout as the DC coil value above.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 78;
            tmpTopBranch.Description = "motorAcCoilResistance";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Motor AC Coil Resistance";
            tmpTopBranch.TextGerman = "Motor AC Coil Resistance";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Calculated AC Resistance";
            tmpTopBranch.HelpTextGerman = "Calculated AC Resistance";
            tmpTopBranch.PCOrder = 74;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Ω";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.335m;

            ParameterSet_AppFirmwareIdentity.Add(74, tmpTopBranch);

            #endregion
            #region VoltageRequiredForAcceleration

            tmpTopBranch = new SParameterDefinition();
            // voltageRequiredForAcceleration has ID 7149 and is 16-bit unsigned with Scaling -10,
            // like the other voltages here (innerMotorVoltageTipTip, voltageMin and the two Vcc
            // limits).
            tmpTopBranch.ParameterID = parameterOffset + 7 + 42;
            tmpTopBranch.Description = "voltageRequiredForAcceleration";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -10;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Voltage Required For Acceleration";
            tmpTopBranch.TextGerman = "Voltage Required For Acceleration";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Voltage used for acceleration of actuator";
            tmpTopBranch.HelpTextGerman = "Voltage used for acceleration of actuator";
            tmpTopBranch.PCOrder = 75;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "V";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.18817m;

            ParameterSet_AppFirmwareIdentity.Add(75, tmpTopBranch);

            #endregion
            #region MotorVoltageConstant

            tmpTopBranch = new SParameterDefinition();
            // motorVoltageConstant has ID 7148. It is 16-bit with Scaling -16 and NumericPrecision
            // 5, so the default 0.18817 Vs/Rev is shown with all five of its decimals.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 41;
            tmpTopBranch.Description = "motorVoltageConstant";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Motor Voltage Constant";
            tmpTopBranch.TextGerman = "Motor Voltage Constant";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Motor voltage constant";
            tmpTopBranch.HelpTextGerman = "Motor voltage constant";
            tmpTopBranch.PCOrder = 76;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Vs/Rev";
            tmpTopBranch.NumericPrecision = 5;
            tmpTopBranch.DefaultValue = 0.18817m;

            ParameterSet_AppFirmwareIdentity.Add(76, tmpTopBranch);

            #endregion
            #region StartingCurrent

            tmpTopBranch = new SParameterDefinition();
            // startingCurrent has ID 7152 and FW_PARAMETER classification, and uses the signed
            // 16-bit current layout with Scaling -9; its default is 0.614 A.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 45;
            tmpTopBranch.Description = "startingCurrent";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -9;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Starting Current";
            tmpTopBranch.TextGerman = "Starting Current";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Voltage used for acceleration of actuator";
            tmpTopBranch.HelpTextGerman = "Voltage used for acceleration of actuator";
            tmpTopBranch.PCOrder = 77;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "A";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 0.614m;

            ParameterSet_AppFirmwareIdentity.Add(77, tmpTopBranch);

            #endregion
            #region lowerSpeedLimitForVoltageCalculation

            tmpTopBranch = new SParameterDefinition();
            // lowerSpeedLimitForVoltageCalculation has ID 7145. Its label reads Speed Limit For
            // Constant PWM while Description keeps the field name, so a search by label and a
            // search by Description look for different strings.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 38;
            tmpTopBranch.Description = "lowerSpeedLimitForVoltageCalculation";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = -6;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Speed Limit For Constant PWM";
            tmpTopBranch.TextGerman = "Speed Limit For Constant PWM";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.";
            tmpTopBranch.HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.";
            tmpTopBranch.PCOrder = 78;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Rev/s";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 30m;

            ParameterSet_AppFirmwareIdentity.Add(78, tmpTopBranch);

            #endregion
            #region MaxAcceleration

            tmpTopBranch = new SParameterDefinition();
            // maxAcceleration has ID 7156 and is one of the few entries here with an explicit
            // range, Min 0.2 and Max 512. Those values are already set when
            // SetMinMaxDataTypeLimits runs over the whole set.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 49;
            tmpTopBranch.Description = "maxAcceleration";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0.2m;
            tmpTopBranch.Max = 512;
            tmpTopBranch.Scaling = -6;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Max Acceleration";
            tmpTopBranch.TextGerman = "Max Acceleration";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).";
            tmpTopBranch.HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).";
            tmpTopBranch.PCOrder = 79;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "Rev/s*ms";
            tmpTopBranch.NumericPrecision = 3;
            tmpTopBranch.DefaultValue = 0.625m;

            ParameterSet_AppFirmwareIdentity.Add(79, tmpTopBranch);

            #endregion
            #region OptimalMotorAngle

            tmpTopBranch = new SParameterDefinition();
            // optimalMotorAngle has ID 7157, is SIGNED 16-bit with a range of 0 to 359.9 degrees,
            // and its default 13.73292 is shown to three decimals.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 50;
            tmpTopBranch.Description = "optimalMotorAngle";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0m;
            tmpTopBranch.Max = 359.9m;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Optimal Motor Angle";
            tmpTopBranch.TextGerman = "Optimal Motor Angle";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference.";
            tmpTopBranch.HelpTextGerman = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference.";
            tmpTopBranch.PCOrder = 80;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "°";
            tmpTopBranch.NumericPrecision = 3;
            tmpTopBranch.DefaultValue = 13.73292m;

            ParameterSet_AppFirmwareIdentity.Add(80, tmpTopBranch);

            #endregion
            #region AdditionalMotorAngleForLowSpeed

            tmpTopBranch = new SParameterDefinition();
            // additionalMotorAngleForLowSpeed has ID 7198. Per its help text, a third of the value
            // applies from 2/3 of the desired speed and fades linearly to nothing at full speed.
            // With the default 65.88° that is 21.96° at 2/3 speed, falling to 0° at 3/3.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 91;
            tmpTopBranch.Description = "additionalMotorAngleForLowSpeed";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 359.9m;
            tmpTopBranch.Scaling = -16;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Additional LowSpd Motor Angle";
            tmpTopBranch.TextGerman = "Additional LowSpd Motor Angle";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed";
            tmpTopBranch.HelpTextGerman = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed";
            tmpTopBranch.PCOrder = 81;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "°";
            tmpTopBranch.NumericPrecision = 3;
            tmpTopBranch.DefaultValue = 65.880m;

            ParameterSet_AppFirmwareIdentity.Add(81, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 16-bit padding with ID 7224 and root key 82. Padding IDs in this set are scattered
            // (7159, 7164, 7167, 7170, 7178, 7186-7188, 7190, 7215, 7224, 7236), so a padding
            // entry cannot be found by ID arithmetic from its neighbours.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 117;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 82;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(82, tmpTopBranch);

            #endregion
            #region RotationsTillSlidingFriction

            tmpTopBranch = new SParameterDefinition();
            // rotationsTillSlidingFriction has ID 7200 and is SIGNED 32-bit with Min 0 and Max
            // 200. It is the only entry here that combines a non-zero Scaling (-6) with a non-zero
            // Multiplier (1000).
            tmpTopBranch.ParameterID = parameterOffset + 7 + 93;
            tmpTopBranch.Description = "rotationsTillSlidingFriction";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0m;
            tmpTopBranch.Max = 200m;
            tmpTopBranch.Scaling = -6;
            tmpTopBranch.Multiplier = 1000m;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "rotationsTillSlidingFriction";
            tmpTopBranch.TextGerman = "rotationsTillSlidingFriction";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Maximum allowed rotor frequency";
            tmpTopBranch.HelpTextGerman = "Maximum allowed rotor frequency";
            tmpTopBranch.PCOrder = 83;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "rev";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 3m;

            ParameterSet_AppFirmwareIdentity.Add(83, tmpTopBranch);

            #endregion
            #region CsaGain

            tmpTopBranch = new SParameterDefinition();
            // csaGain has ID 7158 and FW_PARAMETER classification, and is 8-bit with Min 10 and
            // Max 20. The combobox offers ECSAGainValue.Gain_10 and Gain_20 with free input off,
            // and the default is 20. At the end it heads four calculation groups, each paired with
            // the shunt value 7161.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 51;
            tmpTopBranch.Description = "csaGain";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 10;
            tmpTopBranch.Max = 20;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Csa Gain";
            tmpTopBranch.TextGerman = "Csa Gain";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Gain for current sense amplifier";
            tmpTopBranch.HelpTextGerman = "Gain for current sense amplifier";
            tmpTopBranch.PCOrder = 90;
            tmpTopBranch.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { ECSAGainValue.Gain_10, ECSAGainValue.Gain_20 };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 20;

            ParameterSet_AppFirmwareIdentity.Add(90, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding after csaGain, with ID 7159 and root key 91.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 52;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 91;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(91, tmpTopBranch);

            #endregion
            #region InitialOffset

            tmpTopBranch = new SParameterDefinition();
            // initialOffset has ID 7160 and is SIGNED 16-bit with a range of 0 to 100 % and
            // default 40. Scaling is 0, yet the conversion delegates are still attached.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 53;
            tmpTopBranch.Description = "initialOffset";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Initial Offset";
            tmpTopBranch.TextGerman = "Initial Offset";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Initial offset value of current sense amplifier.";
            tmpTopBranch.HelpTextGerman = "Initial offset value of current sense amplifier.";
            tmpTopBranch.PCOrder = 92;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "%";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 40;

            ParameterSet_AppFirmwareIdentity.Add(92, tmpTopBranch);

            #endregion
            #region ShuntValueCalibration

            tmpTopBranch = new SParameterDefinition();
            // shuntValueCalibration has ID 7161 and is 16-bit unsigned with Scaling -12, a range
            // of 0 to 20 mΩ and default 3.5, shown with five decimals. It appears in five of the
            // calculation groups at the end, once on its own.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 54;
            tmpTopBranch.Description = "shuntValueCalibration";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 20;
            tmpTopBranch.Scaling = -12;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Shunt Value Calibration";
            tmpTopBranch.TextGerman = "Shunt Value Calibration";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
            tmpTopBranch.HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
            tmpTopBranch.PCOrder = 93;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "mΩ";
            tmpTopBranch.NumericPrecision = 5;
            tmpTopBranch.DefaultValue = 3.5m;

            ParameterSet_AppFirmwareIdentity.Add(93, tmpTopBranch);

            #endregion
            #region FactorIDcNumerator

            tmpTopBranch = new SParameterDefinition();
            // factorIDc_numerator has ID 7162 and defaults to 292. With factorIDc_denominator's
            // default 13 and the 2^value rule in that entry's help text, the factor is 292 / 2^13
            // = 292 / 8192 ≈ 0.0356.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 55;
            tmpTopBranch.Description = "factorIDc_numerator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "FactorIDc Numerator";
            tmpTopBranch.TextGerman = "FactorIDc Numerator";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.";
            tmpTopBranch.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.";
            tmpTopBranch.PCOrder = 94;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 292;

            ParameterSet_AppFirmwareIdentity.Add(94, tmpTopBranch);

            #endregion
            #region FactorIDcDenominator

            tmpTopBranch = new SParameterDefinition();
            // factorIDc_denominator has ID 7163 and is 8-bit with no conversion delegates. Per its
            // help text the stored value is the exponent itself, here 13, not 2^13 = 8192.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 56;
            tmpTopBranch.Description = "factorIDc_denominator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "FactorIDc Denominator";
            tmpTopBranch.TextGerman = "FactorIDc Denominator";
            tmpTopBranch.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 95;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 13;

            ParameterSet_AppFirmwareIdentity.Add(95, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding after the denominator, with ID 7164 and root key 96.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 57;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 96;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(96, tmpTopBranch);

            #endregion
            #region FactorNumerator

            tmpTopBranch = new SParameterDefinition();
            // factor_numerator has ID 7165 and defaults to 285. With factor_denominator's 3 and
            // the help-text rule, the factor is 285 / 2^3 = 285 / 8 = 35.625.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 58;
            tmpTopBranch.Description = "factor_numerator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Factor Numerator";
            tmpTopBranch.TextGerman = "Factor Numerator";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            tmpTopBranch.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            tmpTopBranch.PCOrder = 97;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 285;

            ParameterSet_AppFirmwareIdentity.Add(97, tmpTopBranch);

            #endregion
            #region FactorDenominator

            tmpTopBranch = new SParameterDefinition();
            // factor_denominator has ID 7166 and PARAMETER classification, while its numerator is
            // FW_PARAMETER. The denominator, not the numerator, is the ID put in the calculation
            // list, in a group with csaGain 7158 and the shunt value 7161.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 59;
            tmpTopBranch.Description = "factor_denominator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Factor Denominator";
            tmpTopBranch.TextGerman = "Factor Denominator";
            tmpTopBranch.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 98;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 3;

            ParameterSet_AppFirmwareIdentity.Add(98, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding with ID 7167 and root key 99.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 60;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 99;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(99, tmpTopBranch);

            #endregion
            #region Factor1Numerator

            tmpTopBranch = new SParameterDefinition();
            // factor1_numerator has ID 7168 and defaults to 4464. With factor1_denominator's 6 the
            // factor is 4464 / 2^6 = 4464 / 64 = 69.75.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 61;
            tmpTopBranch.Description = "factor1_numerator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Factor1 Numerator";
            tmpTopBranch.TextGerman = "Factor1 Numerator";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
            tmpTopBranch.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
            tmpTopBranch.PCOrder = 100;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 4464;

            ParameterSet_AppFirmwareIdentity.Add(100, tmpTopBranch);

            #endregion
            #region Factor1Denominator

            tmpTopBranch = new SParameterDefinition();
            // factor1_denominator has ID 7169 and defaults to 6; it is grouped with 7158 and 7161
            // in the calculation list.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 62;
            tmpTopBranch.Description = "factor1_denominator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Factor1 Denominator";
            tmpTopBranch.TextGerman = "Factor1 Denominator";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.PCOrder = 101;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 6;

            ParameterSet_AppFirmwareIdentity.Add(101, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding with ID 7170 and root key 102.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 63;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 102;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(102, tmpTopBranch);

            #endregion
            #region Factor2Numerator

            tmpTopBranch = new SParameterDefinition();
            // factor2_numerator has ID 7171 and defaults to 1578. With factor2_denominator's 5 the
            // factor is 1578 / 2^5 = 1578 / 32 = 49.3125.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 64;
            tmpTopBranch.Description = "factor2_numerator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Factor2 Numerator";
            tmpTopBranch.TextGerman = "Factor2 Numerator";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
            tmpTopBranch.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
            tmpTopBranch.PCOrder = 103;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 1578;

            ParameterSet_AppFirmwareIdentity.Add(103, tmpTopBranch);

            #endregion
            #region Factor2Denominator

            tmpTopBranch = new SParameterDefinition();
            // factor2_denominator has ID 7172 and defaults to 5. It is the last of the four
            // denominator IDs (7163, 7166, 7169, 7172), each of which forms a calculation group
            // with csaGain and the shunt value.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 65;
            tmpTopBranch.Description = "factor2_denominator";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Factor2 Denominator";
            tmpTopBranch.TextGerman = "Factor2 Denominator";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tmpTopBranch.PCOrder = 104;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 5;

            ParameterSet_AppFirmwareIdentity.Add(104, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding with ID 7190 and root key 105.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 83;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 105;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(105, tmpTopBranch);

            #endregion
            #region NumberOfPolePairs

            tmpTopBranch = new SParameterDefinition();
            // numberOfPolePairs has ID 7191 and is 8-bit with Min 1 and Max 255, so 0 lies outside
            // the declared range; the default is 2.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 84;
            tmpTopBranch.Description = "numberOfPolePairs";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 1;
            tmpTopBranch.Max = 255;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Number Of Pole Pairs";
            tmpTopBranch.TextGerman = "Number Of Pole Pairs";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Number of pole pairs of rotor of the motor.";
            tmpTopBranch.HelpTextGerman = "Number of pole pairs of rotor of the motor.";
            tmpTopBranch.PCOrder = 110;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 2;

            ParameterSet_AppFirmwareIdentity.Add(110, tmpTopBranch);

            #endregion
            #region BdrvChargeCurrent

            // The bridge-driver entries reuse tmpTopBranch00, but they are added straight to the
            // root list as ordinary PARAMETER entries, not as bit elements of a COMPLEX parent.
            tmpTopBranch00 = new SParameterDefinition();

            // ID 7100 + 7 + 85 = 7192. This is the value the foreach near the end compares with
            // parameterOffset + 92, so this entry's combobox list is filled there.
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 85;
            tmpTopBranch00.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 8;
            tmpTopBranch00.Bitoffset = 0;
            tmpTopBranch00.Min = 0;
            // Max 59 bounds the trim selector stored in its 8-bit field.
            tmpTopBranch00.Max = 59;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch00.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch00.TextEnglish = "Bridge Driver Charge Current";
            tmpTopBranch00.TextGerman = "Bridge Driver Charge Current";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            tmpTopBranch00.HelpTextGerman = "Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            tmpTopBranch00.PCOrder = 120;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.EnableComboboxValueEnter = true;
            tmpTopBranch00.DisableComboboxShowValue = true;
            // ComboboxTextFormat turns an enum member name into a displayed number. A name shaped
            // like Current_12_5mA first loses Current_ and becomes 12_5mA, then loses mA and
            // becomes 12_5, and the remaining underscore becomes the current culture's decimal
            // separator, giving 12.5 or 12,5. Current_ is removed first so that its own underscore
            // is not turned into a separator. NumberFormatInfo.CurrentInfo is read on every call,
            // so a culture change is picked up.
            tmpTopBranch00.ComboboxTextFormat = (value) => { return value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator); };
            // Left empty here. The foreach that runs after the tree is complete adds every
            // EChargeDischargeCurrent value to this list, matched by ParameterID 7192.
            tmpTopBranch00.ComboboxElements = new List<System.Enum> ();
            tmpTopBranch00.Unit = "mA";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 25;

            // Root key 120 matches PCOrder 120, and the FullRange flag follows at 121.
            ParameterSet_AppFirmwareIdentity.Add(120, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            // bdrvIchargeFullRange has ID 7193 and FW_PARAMETER classification, and is 8 bits wide
            // with range 0 to 1. The trim selector's help text says the current is halved when
            // this flag is FALSE; the flag's own help texts are empty strings.
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 86;
            tmpTopBranch00.Description = "bdrvChargeCurrent_bdrvIchargeFullRange";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 8;
            tmpTopBranch00.Bitoffset = 0;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 1;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch00.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch00.TextEnglish = "bdrvIchargeFullRange";
            tmpTopBranch00.TextGerman = "bdrvIchargeFullRange";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "";
            tmpTopBranch00.HelpTextGerman = "";
            tmpTopBranch00.PCOrder = 121;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(121, tmpTopBranch00);

            #endregion
            #region BdrvDischargeCurrent

            tmpTopBranch00 = new SParameterDefinition();

            // ID 7100 + 7 + 87 = 7194, which the foreach's parameterOffset + 94 check matches, so
            // this list is also filled from EChargeDischargeCurrent.
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 87;
            tmpTopBranch00.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 8;
            tmpTopBranch00.Bitoffset = 0;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 59;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch00.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch00.TextEnglish = "Bridge Driver Discharge Current";
            tmpTopBranch00.TextGerman = "Bridge Driver Discharge Current";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            tmpTopBranch00.HelpTextGerman = "Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            tmpTopBranch00.PCOrder = 122;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.EnableComboboxValueEnter = true;
            tmpTopBranch00.DisableComboboxShowValue = true;
            // Same formatting lambda as for the charge current, but it is a separate delegate
            // instance, so a change to one of them does not affect the other.
            tmpTopBranch00.ComboboxTextFormat = (value) => { return value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator); };
            tmpTopBranch00.ComboboxElements = new List<System.Enum> ();
            tmpTopBranch00.Unit = "mA";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 25;

            // Root key 122, with the discharge FullRange flag following at 123.
            ParameterSet_AppFirmwareIdentity.Add(122, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            // bdrvIdischargeFullRange has ID 7195 and FW_PARAMETER classification, range 0 to 1,
            // default 0. It mirrors the charge-current flag.
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 88;
            tmpTopBranch00.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 8;
            tmpTopBranch00.Bitoffset = 0;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 1;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch00.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch00.TextEnglish = "bdrvIdischargeFullRange";
            tmpTopBranch00.TextGerman = "bdrvIdischargeFullRange";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "";
            tmpTopBranch00.HelpTextGerman = "";
            tmpTopBranch00.PCOrder = 123;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(123, tmpTopBranch00);

            #endregion
            #region BdrvDeadTime

            tmpTopBranch = new SParameterDefinition();
            // bdrvDeadTime has ID 7196 and is 8-bit unsigned with Multiplier 10 and Max 25.5. Note
            // that 25.5 × 10 = 255, the largest 8-bit unsigned value, and the default 3.6 × 10 =
            // 36. The help text counts processor ticks at 10 ticks per microsecond and halves the
            // effective time because of centre alignment.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 89;
            tmpTopBranch.Description = "bdrvDeadTime";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 25.5m;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 10m;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Dead Time";
            tmpTopBranch.TextGerman = "Dead Time";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.";
            tmpTopBranch.HelpTextGerman = "Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.";
            tmpTopBranch.PCOrder = 124;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "0.5µs";
            tmpTopBranch.NumericPrecision = 1;
            tmpTopBranch.DefaultValue = 3.6m;

            ParameterSet_AppFirmwareIdentity.Add(124, tmpTopBranch);

            #endregion
            #region ProductionTestMode

            tmpTopBranch = new SParameterDefinition();
            // productionTestMode has ID 7197 and is 8-bit, 0 to 255, with no conversion delegates.
            // Per its help text 0 disables production test support, and 0 is also the default.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 90;
            tmpTopBranch.Description = "productionTestMode";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 255;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Production Test Mode";
            tmpTopBranch.TextGerman = "Production Test Mode";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)";
            tmpTopBranch.HelpTextGerman = "Selects specific production test mode (0 to disable production test support)";
            tmpTopBranch.PCOrder = 130;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(130, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding with ID 7188 and root key 131.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 81;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 131;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(131, tmpTopBranch);

            #endregion
            #region SensorType

            tmpTopBranch = new SParameterDefinition();
            // sensorType has ID 7201 and is 8-bit. It offers a three-item ESensorType combobox
            // (NONE, SINGLE, DUAL) with free input off and default 2; Max 255 is only the raw
            // field limit.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 94;
            tmpTopBranch.Description = "sensorType";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 255;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Sensor Type";
            tmpTopBranch.TextGerman = "Sensor Type";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
            tmpTopBranch.HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
            tmpTopBranch.PCOrder = 140;
            tmpTopBranch.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { ESensorType.NONE, ESensorType.SINGLE, ESensorType.DUAL };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 2;

            ParameterSet_AppFirmwareIdentity.Add(140, tmpTopBranch);

            #endregion
            #region InvertSensor

            tmpTopBranch = new SParameterDefinition();
            // invertSensor has ID 7202 and is a CHECKBOX over an 8-bit field, range 0 to 1,
            // default 1.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 95;
            tmpTopBranch.Description = "invertSensor";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 1;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Invert Sensor";
            tmpTopBranch.TextGerman = "Invert Sensor";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
            tmpTopBranch.HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
            tmpTopBranch.PCOrder = 141;
            tmpTopBranch.InputControl = EInputControl.CHECKBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 1;

            ParameterSet_AppFirmwareIdentity.Add(141, tmpTopBranch);

            #endregion
            #region SpeedFactorSlow

            tmpTopBranch = new SParameterDefinition();
            // speedFactorSlow has ID 7203 and is 16-bit unsigned with Scaling -7, a range of 0 to
            // 100 % and default 0.95 shown to three decimals.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 96;
            tmpTopBranch.Description = "speedFactorSlow";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = -7;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Speed Factor Slow Mode";
            tmpTopBranch.TextGerman = "Speed Factor Slow Mode";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            tmpTopBranch.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            tmpTopBranch.PCOrder = 142;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "%";
            tmpTopBranch.NumericPrecision = 3;
            tmpTopBranch.DefaultValue = 0.95m;

            ParameterSet_AppFirmwareIdentity.Add(142, tmpTopBranch);

            #endregion
            #region SpeedFactorFast

            tmpTopBranch = new SParameterDefinition();
            // speedFactorFast has ID 7204. It has the same range, unit and default as the slow
            // factor but Scaling 0, so the two are carried with different scalings.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 97;
            tmpTopBranch.Description = "speedFactorFast";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Speed Factor Fast Mode";
            tmpTopBranch.TextGerman = "Speed Factor Fast Mode";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            tmpTopBranch.HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            tmpTopBranch.PCOrder = 143;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "%";
            tmpTopBranch.NumericPrecision = 3;
            tmpTopBranch.DefaultValue = 0.95m;

            ParameterSet_AppFirmwareIdentity.Add(143, tmpTopBranch);

            #endregion
            #region ImpulseTimeoutInTicks

            tmpTopBranch = new SParameterDefinition();
            // impulseTimeoutInTicks has ID 7205 and is 16-bit with Max 1000 and default 800 ms.
            // The help text says 0 turns timeout detection off.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 98;
            tmpTopBranch.Description = "impulseTimeoutInTicks";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 1000;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Impulse Timeout";
            tmpTopBranch.TextGerman = "Impulse Timeout";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            tmpTopBranch.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            tmpTopBranch.PCOrder = 144;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "ms";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 800;

            ParameterSet_AppFirmwareIdentity.Add(144, tmpTopBranch);

            #endregion
            #region ImpulseTimeoutAfterStartInTicks

            tmpTopBranch = new SParameterDefinition();
            // impulseTimeoutAfterStartInTicks has ID 7206. Its Max of 0xFFFF = 65535 is the full
            // 16-bit unsigned range, and the default is 1200 ms.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 99;
            tmpTopBranch.Description = "impulseTimeoutAfterStartInTicks";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0xFFFF;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Impulse Timeout After Start";
            tmpTopBranch.TextGerman = "Impulse Timeout After Start";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            tmpTopBranch.HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            tmpTopBranch.PCOrder = 145;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "ms";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 1200;

            ParameterSet_AppFirmwareIdentity.Add(145, tmpTopBranch);

            #endregion
            #region DirectionMismatchTimeoutInTicks

            tmpTopBranch = new SParameterDefinition();
            // directionMismatchTimeoutInTicks has ID 7207, also allows up to 0xFFFF, and defaults
            // to 3000 ms.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 100;
            tmpTopBranch.Description = "directionMismatchTimeoutInTicks";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0xFFFF;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Direction Mismatch Timeout";
            tmpTopBranch.TextGerman = "Direction Mismatch Timeout";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Direction mismatch timeout";
            tmpTopBranch.HelpTextGerman = "Direction mismatch timeout";
            tmpTopBranch.PCOrder = 146;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "ms";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 3000;

            ParameterSet_AppFirmwareIdentity.Add(146, tmpTopBranch);

            #endregion
            #region FactAdaptiveTimeoutOn

            tmpTopBranch = new SParameterDefinition();
            // factAdaptiveTimeoutOn has ID 7208 and is a CHECKBOX, 0 to 1, defaulting to 1. Per
            // its help text it chooses between the adaptive threshold (factAdaptiveTimeout times
            // the last hall time) and the fixed timeout.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 101;
            tmpTopBranch.Description = "factAdaptiveTimeoutOn";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 1;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Adaptive Timeout";
            tmpTopBranch.TextGerman = "Adaptive Timeout";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
            tmpTopBranch.HelpTextGerman = "If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
            tmpTopBranch.PCOrder = 147;
            tmpTopBranch.InputControl = EInputControl.CHECKBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 1;

            ParameterSet_AppFirmwareIdentity.Add(147, tmpTopBranch);

            #endregion
            #region FactAdaptiveTimeout

            tmpTopBranch = new SParameterDefinition();
            // factAdaptiveTimeout has ID 7209 and is 8-bit with Scaling -3, Max 31.87 and default
            // 2. The help text's example reads an input of 5 as a 500 % speed change before a
            // timeout is detected, so the default 2 stands for 200 %.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 102;
            tmpTopBranch.Description = "factAdaptiveTimeout";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 31.87m;
            tmpTopBranch.Scaling = -3;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Factor Adaptive Timeout";
            tmpTopBranch.TextGerman = "Factor Adaptive Timeout";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
            tmpTopBranch.HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
            tmpTopBranch.PCOrder = 148;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "ms";
            tmpTopBranch.NumericPrecision = 3;
            tmpTopBranch.DefaultValue = 2;

            ParameterSet_AppFirmwareIdentity.Add(148, tmpTopBranch);

            #endregion
            #region MinSpeedFastMode

            tmpTopBranch = new SParameterDefinition();
            // minSpeedFastMode has ID 7210 and is a 16-bit field with Max 255, no conversion
            // delegates and default 25 imp/s. Per the help text it is the threshold for switching
            // the pulse driver between SLOW and FAST mode.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 103;
            tmpTopBranch.Description = "minSpeedFastMode";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 255;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Min Speed Fast Mode";
            tmpTopBranch.TextGerman = "Min Speed Fast Mode";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
            tmpTopBranch.HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
            tmpTopBranch.PCOrder = 149;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "imp/s";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 25;

            ParameterSet_AppFirmwareIdentity.Add(149, tmpTopBranch);

            #endregion
            #region FactFromLastSpeed1Imp

            tmpTopBranch = new SParameterDefinition();
            // factFromLastSpeed1Imp has ID 7211 and uses Scaling -7 and a range of 0 to 100 % like
            // speedFactorSlow. Its default is 10 %, which per the help text applies before the
            // first edge is seen.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 104;
            tmpTopBranch.Description = "factFromLastSpeed1Imp";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = -7;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Fact Last Speed - 1st Imp";
            tmpTopBranch.TextGerman = "Fact Last Speed - 1st Imp";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
            tmpTopBranch.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
            tmpTopBranch.PCOrder = 150;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "%";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 10m;

            ParameterSet_AppFirmwareIdentity.Add(150, tmpTopBranch);

            #endregion
            #region FactFromLastSpeed2Imp

            tmpTopBranch = new SParameterDefinition();
            // factFromLastSpeed2Imp has ID 7212 and defaults to 25 %. It is the factor for the
            // span between the first and the second edge, following the 10 % factor above.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 105;
            tmpTopBranch.Description = "factFromLastSpeed2Imp";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = -7;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Fact Last Speed - 2nd Imp";
            tmpTopBranch.TextGerman = "Fact Last Speed - 2nd Imp";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
            tmpTopBranch.HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
            tmpTopBranch.PCOrder = 151;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "%";
            tmpTopBranch.NumericPrecision = 2;
            tmpTopBranch.DefaultValue = 25m;

            ParameterSet_AppFirmwareIdentity.Add(151, tmpTopBranch);

            #endregion
            #region SleepModeSampleDelay

            tmpTopBranch = new SParameterDefinition();
            // sleepModeSampleDelay has ID 7213 and is 16-bit unsigned in µs with default 2001. Min
            // and Max stay 0 on this entry.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 106;
            tmpTopBranch.Description = "sleepModeSampleDelay";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Sleep Mode Sample Delay";
            tmpTopBranch.TextGerman = "Sleep Mode Sample Delay";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
            tmpTopBranch.HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
            tmpTopBranch.PCOrder = 152;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "µs";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 2001;

            ParameterSet_AppFirmwareIdentity.Add(152, tmpTopBranch);

            #endregion
            #region ImpulsesPerMechanicalRevolution

            tmpTopBranch = new SParameterDefinition();
            // impulsesPerMechanicalRevolution has ID 7214 and is 8-bit with no conversion
            // delegates and default 2 imp/rev.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 107;
            tmpTopBranch.Description = "impulsesPerMechanicalRevolution";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Impulses per Mech Rev";
            tmpTopBranch.TextGerman = "Impulses per Mech Rev";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Conversion factor impulses to motor revolutions";
            tmpTopBranch.HelpTextGerman = "Conversion factor impulses to motor revolutions";
            tmpTopBranch.PCOrder = 153;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "imp/rev";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 2;

            ParameterSet_AppFirmwareIdentity.Add(153, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 8-bit padding with ID 7215 and root key 154. The 16-bit padding at key 155 follows
            // directly.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 108;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 154;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(154, tmpTopBranch);

            #endregion
            #region Unused/Padding

            tmpTopBranch = new SParameterDefinition();
            // 16-bit padding with ID 7236, the highest ID in this set (7100 + 7 + 129).
            tmpTopBranch.ParameterID = parameterOffset + 7 + 129;
            tmpTopBranch.Description = "Unused/Padding";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.TextEnglish = "Unused/Padding";
            tmpTopBranch.TextGerman = "Unused/Padding";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 155;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(155, tmpTopBranch);

            #endregion
            #region VCPOffset

            tmpTopBranch = new SParameterDefinition();
            // calibrationValuesVcp.offset has ID 7216 and is SIGNED 8-bit, so its raw value spans
            // -128 to 127. The four VCP and VMON calibration entries (IDs 7216-7219) share this
            // layout, carry no conversion delegates and default to 0.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 109;
            tmpTopBranch.Description = "calibrationValuesVcp.offset";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "VCP Offset";
            tmpTopBranch.TextGerman = "VCP Offset";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement";
            tmpTopBranch.HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement";
            tmpTopBranch.PCOrder = 160;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(160, tmpTopBranch);

            #endregion
            #region VCPGain


            tmpTopBranch = new SParameterDefinition();
            // VCP gain, ID 7217, next to the offset at root keys 160 and 161.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 110;
            tmpTopBranch.Description = "calibrationValuesVcp.gain";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "VCP Gain";
            tmpTopBranch.TextGerman = "VCP Gain";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement";
            tmpTopBranch.HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement";
            tmpTopBranch.PCOrder = 161;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(161, tmpTopBranch);

            #endregion
            #region VMONOffset

            tmpTopBranch = new SParameterDefinition();
            // VMON offset, ID 7218, root key 162.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 111;
            tmpTopBranch.Description = "calibrationValuesVmon.offset";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Vmon Offset";
            tmpTopBranch.TextGerman = "Vmon Offset";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement";
            tmpTopBranch.HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement";
            tmpTopBranch.PCOrder = 162;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(162, tmpTopBranch);

            #endregion
            #region VMONGain


            tmpTopBranch = new SParameterDefinition();
            // VMON gain, ID 7219, root key 163.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 112;
            tmpTopBranch.Description = "calibrationValuesVmon.gain";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.SIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Vmon Gain";
            tmpTopBranch.TextGerman = "Vmon Gain";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement";
            tmpTopBranch.HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement";
            tmpTopBranch.PCOrder = 163;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(163, tmpTopBranch);

            #endregion
            #region MCalMeasurementCore.Mon.Settings

            #region MCalMeasurementCore.Mon.Settings_BitElements

            // Children of the 32-bit MON settings word, placed by Bitoffset: calibEnable at bit 0,
            // outputFilterSelect at 1, lowerTriggerLevel at 2-9, upperTriggerLevel at 10-17,
            // filterCoefficients at 18-19, lowerTriggerTime at 20-22, lowerHysteresis at 23-24,
            // upperTriggerTime at 25-27, upperHysteresis at 28-29 and measurementMode at 30-31.
            // The widths 1+1+8+8+2+3+2+3+2+2 add up to 32 with no gap or overlap.
            SortedList<int, SParameterDefinition> mCalMeasurementCoreMonSettings = new SortedList<int, SParameterDefinition>();
            tmpTopBranch00 = new SParameterDefinition();

            // calibEnable has ID 7226. The ten children take the consecutive IDs 7226 to 7235, and
            // the parent gets 7225.
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 119;
            tmpTopBranch00.Description = "calibEnable";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // A single bit, edited through a CHECKBOX, with default 1.
            tmpTopBranch00.Bitcount = 1;
            tmpTopBranch00.Bitoffset = 0;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "calibEnable";
            tmpTopBranch00.TextGerman = "calibEnable";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
            tmpTopBranch00.PCOrder = 171;
            tmpTopBranch00.InputControl = EInputControl.CHECKBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 1;

            mCalMeasurementCoreMonSettings.Add(171, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 120;
            tmpTopBranch00.Description = "outputFilterSelect";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 1;
            // outputFilterSelect occupies bit 1, directly after calibEnable, so the next field has
            // to start at offset 2.
            tmpTopBranch00.Bitoffset = 1;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 0;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "outputFilterSelect";
            tmpTopBranch00.TextGerman = "outputFilterSelect";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
            tmpTopBranch00.PCOrder = 172;
            tmpTopBranch00.InputControl = EInputControl.CHECKBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 1;

            mCalMeasurementCoreMonSettings.Add(172, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 121;
            tmpTopBranch00.Description = "lowerTriggerLevel";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 8;
            tmpTopBranch00.Bitoffset = 2;
            // Min 24 and Max 226 restrict the 8-bit register value. The default 115 lies inside
            // that range, and so does upperTriggerLevel's 145.
            tmpTopBranch00.Min = 24;
            tmpTopBranch00.Max = 226;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "lowerTriggerLevel";
            tmpTopBranch00.TextGerman = "lowerTriggerLevel";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            // In this verbatim string the //t and //s sequences are literal characters, and the
            // line breaks are part of the text.
            tmpTopBranch00.HelpTextEnglish =
@"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula.
That//s why the option of directly parameterizing the register value is provided.";
            tmpTopBranch00.HelpTextGerman =
@"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula.
That//s why the option of directly parameterizing the register value is provided.";
            tmpTopBranch00.PCOrder = 173;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 115;

            mCalMeasurementCoreMonSettings.Add(173, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 122;
            tmpTopBranch00.Description = "upperTriggerLevel";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch00.Bitcount = 8;
            // upperTriggerLevel starts at bit 10, right after bits 2 to 9 of lowerTriggerLevel.
            tmpTopBranch00.Bitoffset = 10;
            tmpTopBranch00.Min = 24;
            tmpTopBranch00.Max = 226;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "upperTriggerLevel";
            tmpTopBranch00.TextGerman = "upperTriggerLevel";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish =
@"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula.
That//s why the option of directly parameterizing the register value is provided.";
            tmpTopBranch00.HelpTextGerman =
@"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula.
That//s why the option of directly parameterizing the register value is provided.";
            tmpTopBranch00.PCOrder = 174;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 145;

            mCalMeasurementCoreMonSettings.Add(174, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 123;
            tmpTopBranch00.Description = "filterCoefficients";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 2 bits at offset 18 hold 0 to 3, one value for each of the four
            // EFilterCoefficientsWeight choices offered below; the default is 2.
            tmpTopBranch00.Bitcount = 2;
            tmpTopBranch00.Bitoffset = 18;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 3;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "filterCoefficients";
            tmpTopBranch00.TextGerman = "filterCoefficients";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
            tmpTopBranch00.PCOrder = 175;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EFilterCoefficientsWeight.ONE_HALF, EFilterCoefficientsWeight.ONE_QUARTER, EFilterCoefficientsWeight.ONE_EIGHTH, EFilterCoefficientsWeight.ONE_SIXTEENTH };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 2;

            mCalMeasurementCoreMonSettings.Add(175, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 124;
            tmpTopBranch00.Description = "lowerTriggerTime";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 3 bits at offset 20 (bits 20-22) hold 0 to 7. Per the help text the sample count is
            // 1 << value, so 0 means 1 sample, 3 means 8 and 7 means 128.
            tmpTopBranch00.Bitcount = 3;
            tmpTopBranch00.Bitoffset = 20;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 7;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "lowerTriggerTime";
            tmpTopBranch00.TextGerman = "lowerTriggerTime";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            tmpTopBranch00.PCOrder = 176;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            mCalMeasurementCoreMonSettings.Add(176, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 125;
            tmpTopBranch00.Description = "lowerHysteresis";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // 2 bits at offset 23 (bits 23-24) cover the four EHysteresis choices; the default is
            // 1.
            tmpTopBranch00.Bitcount = 2;
            tmpTopBranch00.Bitoffset = 23;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 3;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "lowerHysteresis";
            tmpTopBranch00.TextGerman = "lowerHysteresis";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
            tmpTopBranch00.PCOrder = 177;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 1;

            mCalMeasurementCoreMonSettings.Add(177, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 126;
            tmpTopBranch00.Description = "upperTriggerTime";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // upperTriggerTime occupies bits 25 to 27 and follows the same 1 << value rule as the
            // lower trigger time.
            tmpTopBranch00.Bitcount = 3;
            tmpTopBranch00.Bitoffset = 25;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 7;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "upperTriggerTime";
            tmpTopBranch00.TextGerman = "upperTriggerTime";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            tmpTopBranch00.PCOrder = 178;
            tmpTopBranch00.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            mCalMeasurementCoreMonSettings.Add(178, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 127;
            tmpTopBranch00.Description = "upperHysteresis";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // upperHysteresis occupies bits 28 to 29 and offers the same four EHysteresis choices
            // as the lower one.
            tmpTopBranch00.Bitcount = 2;
            tmpTopBranch00.Bitoffset = 28;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 3;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "upperHysteresis";
            tmpTopBranch00.TextGerman = "upperHysteresis";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
            tmpTopBranch00.PCOrder = 179;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 1;

            mCalMeasurementCoreMonSettings.Add(179, tmpTopBranch00);

            tmpTopBranch00 = new SParameterDefinition();
            tmpTopBranch00.ParameterID = parameterOffset + 7 + 128;
            tmpTopBranch00.Description = "measurementMode";
            tmpTopBranch00.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch00.ParameterTypeEn = EFWParameterType.BITELEMENT;
            tmpTopBranch00.ParameterList = null;
            tmpTopBranch00.SignedEn = ESigned.UNSIGNED;
            // measurementMode takes the top two bits, 30 and 31. The field could hold 0 to 3, but
            // Max is 2, matching the three EMeasurementMode items offered.
            tmpTopBranch00.Bitcount = 2;
            tmpTopBranch00.Bitoffset = 30;
            tmpTopBranch00.Min = 0;
            tmpTopBranch00.Max = 2;
            tmpTopBranch00.Scaling = 0;
            tmpTopBranch00.Multiplier = 0;
            tmpTopBranch00.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch00.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch00.ConvertFunctionToFW = null;
            tmpTopBranch00.ConvertFunctionToPC = null;
            tmpTopBranch00.TextEnglish = "measurementMode";
            tmpTopBranch00.TextGerman = "measurementMode";
            tmpTopBranch00.GroupNameEnglish = "";
            tmpTopBranch00.GroupNameGerman = "";
            tmpTopBranch00.HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
            tmpTopBranch00.HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
            tmpTopBranch00.PCOrder = 180;
            tmpTopBranch00.InputControl = EInputControl.COMBOBOX;
            tmpTopBranch00.ComboboxElements = new List<System.Enum> { EMeasurementMode.UPPER_LOWER_VOLT_LMT, EMeasurementMode.LOWER_VOLT_LIMIT, EMeasurementMode.UPPER_VOLT_LIMIT };
            tmpTopBranch00.EnableComboboxValueInput = false;
            tmpTopBranch00.Unit = "";
            tmpTopBranch00.NumericPrecision = 0;
            tmpTopBranch00.DefaultValue = 0;

            mCalMeasurementCoreMonSettings.Add(180, tmpTopBranch00);

            #endregion
            tmpTopBranch = new SParameterDefinition();
            // Parent of the MON settings word: ID 7225, COMPLEX, Bitcount 32 covering the ten
            // children above, root key 170.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 118;
            tmpTopBranch.Description = "mcalmeasurementcore_mon_settings";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.COMPLEX;
            // The child list is attached by reference, after all ten children have been added.
            tmpTopBranch.ParameterList = mCalMeasurementCoreMonSettings;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 32;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 0;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "";
            tmpTopBranch.TextGerman = "";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.PCOrder = 170;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.Unit = "";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 0;

            ParameterSet_AppFirmwareIdentity.Add(170, tmpTopBranch);

            #endregion
            #region UpperVccLimit

            tmpTopBranch = new SParameterDefinition();
            // upperVccLimit has ID 7220 and is 16-bit unsigned with Scaling -10, a range of 0 to
            // 100 V and default 31.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 113;
            tmpTopBranch.Description = "upperVccLimit";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = -10;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Upper Vcc Limit";
            tmpTopBranch.TextGerman = "Upper Vcc Limit";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Upper VCC voltage limit for fault triggering. It//s used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]";
            tmpTopBranch.HelpTextGerman = "Upper VCC voltage limit for fault triggering. It//s used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]";
            tmpTopBranch.PCOrder = 190;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "V";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 31;

            ParameterSet_AppFirmwareIdentity.Add(190, tmpTopBranch);

            #endregion
            #region LowerVccLimit

            tmpTopBranch = new SParameterDefinition();
            // lowerVccLimit has ID 7221 and defaults to 15 V. With the upper limit's 31 V, the
            // default pair brackets the 27.01 to 29.93 V supply range quoted in the upper limit's
            // help text.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 114;
            tmpTopBranch.Description = "lowerVccLimit";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = -10;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "Lower Vcc Limit";
            tmpTopBranch.TextGerman = "Lower Vcc Limit";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Lower VCC voltage limit for fault triggering. It//s the lower limit for a working microcontroller.";
            tmpTopBranch.HelpTextGerman = "Lower VCC voltage limit for fault triggering. It//s the lower limit for a working microcontroller.";
            tmpTopBranch.PCOrder = 191;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "V";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 15;

            ParameterSet_AppFirmwareIdentity.Add(191, tmpTopBranch);

            #endregion
            #region BOOTERRORDetectionTimeout

            tmpTopBranch = new SParameterDefinition();
            // bootErrorDetectionTimeout has ID 7222 and a range of 0 to 10000 ms with no
            // conversion delegates; the default is 5000.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 115;
            tmpTopBranch.Description = "bootErrorDetectionTimeout";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 16;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 10000;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = null;
            tmpTopBranch.ConvertFunctionToPC = null;
            tmpTopBranch.TextEnglish = "Boot Error Detection Time";
            tmpTopBranch.TextGerman = "Boot Error Detection Time";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage.";
            tmpTopBranch.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage.";
            tmpTopBranch.PCOrder = 192;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "ms";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 5000;

            ParameterSet_AppFirmwareIdentity.Add(192, tmpTopBranch);

            #endregion
            #region LockInAmpMaxAmplitude

            tmpTopBranch = new SParameterDefinition();
            // lockInAmpMaxAmplitude has ID 7223 and is an 8-bit percentage from 0 to 100, default
            // 14. It is the last root entry, at key 193.
            tmpTopBranch.ParameterID = parameterOffset + 7 + 116;
            tmpTopBranch.Description = "lockInAmpMaxAmplitude";
            tmpTopBranch.ParamClassificationEn = EParameterClassification.PARAMETER;
            tmpTopBranch.ParameterTypeEn = EFWParameterType.PARAMETER;
            tmpTopBranch.ParameterList = null;
            tmpTopBranch.SignedEn = ESigned.UNSIGNED;
            tmpTopBranch.Bitcount = 8;
            tmpTopBranch.Bitoffset = 0;
            tmpTopBranch.Min = 0;
            tmpTopBranch.Max = 100;
            tmpTopBranch.Scaling = 0;
            tmpTopBranch.Multiplier = 0;
            tmpTopBranch.ACL = EAccessControls.READ_WRITE;
            tmpTopBranch.CustomerVisibility = EAccessControls.NO_ACCESS;
            tmpTopBranch.ConvertFunctionToFW = ScaleToFWFunction;
            tmpTopBranch.ConvertFunctionToPC = ScaleToPCFunction;
            tmpTopBranch.TextEnglish = "lockInAmpMaxAmplitude";
            tmpTopBranch.TextGerman = "lockInAmpMaxAmplitude";
            tmpTopBranch.GroupNameEnglish = "";
            tmpTopBranch.GroupNameGerman = "";
            tmpTopBranch.HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.";
            tmpTopBranch.HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.";
            tmpTopBranch.PCOrder = 193;
            tmpTopBranch.InputControl = EInputControl.TEXTBOX;
            tmpTopBranch.ComboboxElements = new List<System.Enum> { };
            tmpTopBranch.EnableComboboxValueInput = false;
            tmpTopBranch.Unit = "%";
            tmpTopBranch.NumericPrecision = 0;
            tmpTopBranch.DefaultValue = 14;

            ParameterSet_AppFirmwareIdentity.Add(193, tmpTopBranch);

            #endregion

            #endregion

            // A plain reference assignment. Both names now refer to the same SortedList, so the
            // foreach below changes the list that ParameterSet_DMS_v100 also refers to.
            ParameterSet_DMS_v100 = ParameterSet_AppFirmwareIdentity;

            // Only root entries are scanned. Children inside the three COMPLEX parents are not
            // visited, and both entries this loop looks for are root entries.
            foreach (KeyValuePair<int, SParameterDefinition> kvp in ParameterSet_AppFirmwareIdentity)
            {
                // parameterOffset + 92 = 7192 and parameterOffset + 94 = 7194 are the charge and
                // discharge trim selectors (7100 + 7 + 85 and 7100 + 7 + 87).
                // maxAllowedMotorSpeed's 7100 + 7 + 92 = 7199 does not match.
                if (kvp.Value.ParameterID == parameterOffset + 92 || kvp.Value.ParameterID == parameterOffset + 94)
                {
                    // Adds every EChargeDischargeCurrent value to the empty list created for that
                    // entry, in the order Enum.GetValues returns them, which is sorted by the
                    // unsigned size of the underlying values. Each build creates new lists, so
                    // rebuilding does not add the items twice.
                    kvp.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrent)).Cast<Enum>().ToList());
                }
            }

            // 7 + 7100 + 85 = 7192, the charge-current trim selector. Each of these AddRange calls
            // skips IDs the list already holds.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 85 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7194, the discharge-current trim selector.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 87 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // This filter skips IDs already present, like the filters around it.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 46, 7 + parameterOffset + 72, 7 + parameterOffset + 73, 7 + parameterOffset + 74 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7180 and 7181 were both added by the group above, so this call adds nothing.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 73, 7 + parameterOffset + 74 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7180 and 7182; only 7182, the AC clamp resistance, is new here.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 73, 7 + parameterOffset + 75 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7153, 7151, 7180 and 7182; only 7151, currentForMaxAcceleration, is new.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 46, 7 + parameterOffset + 44, 7 + parameterOffset + 73, 7 + parameterOffset + 75 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // This filter also skips IDs already present.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 40, 7 + parameterOffset + 32 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7153, 7183, 7180 and 7181; only 7183, additionalCurrentForStartDriving, is new. At
            // this point the list holds, in insertion order, 7192, 7194, 7153, 7179, 7180, 7181,
            // 7182, 7151, 7147, 7139 and 7183.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 46, 7 + parameterOffset + 76, 7 + parameterOffset + 73, 7 + parameterOffset + 74 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // csaGain 7158, shunt value 7161 and factorIDc_denominator 7163. The next three calls
            // repeat 7158 and 7161, so each of them adds only its denominator.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 51, 7 + parameterOffset + 54, 7 + parameterOffset + 56 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7166, factor_denominator.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 51, 7 + parameterOffset + 54, 7 + parameterOffset + 59 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7169, factor1_denominator.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 51, 7 + parameterOffset + 54, 7 + parameterOffset + 62 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7172, factor2_denominator.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 51, 7 + parameterOffset + 54, 7 + parameterOffset + 65 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7161 on its own is already present, so nothing is added.
            lstBaseParameterFWCalc.AddRange(new int[] { 7 + parameterOffset + 54 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Distinct keeps the first occurrence of each ID in order, so the result is the same
            // 17 IDs. It also keeps the list unique if one of the filtered calls above is later
            // edited in a way that lets a duplicate through.
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();

            // The limits pass runs once every entry and combobox list is complete and before
            // either dictionary is written, so the flat and the nested forms are both built from
            // its result. The second argument is passed as true.
            ParameterSet_DMS_v100 = SetMinMaxDataTypeLimits(ParameterSet_DMS_v100, true);

            // Removing first and then adding replaces any version entry left by an earlier call,
            // so rebuilding 1.0.0 does not collide with an existing key.
            if (oParameterSetDefinitionsDict.ContainsKey(specVersion))
            {
                oParameterSetDefinitionsDict.Remove(specVersion);
            }

            // GetFlatParameterStructure is applied to the processed tree and its result is stored
            // per version, next to the nested tree stored below.
            oParameterSetDefinitionsDict.Add(specVersion, GetFlatParameterStructure(ParameterSet_DMS_v100, specVersion));

            if (oParameterSetDefinitions.ContainsKey(specVersion))
            {
                oParameterSetDefinitions.Remove(specVersion);
            }

            // The nested tree, in which the COMPLEX parents still hold their child lists, is
            // stored under the same version key.
            oParameterSetDefinitions.Add(specVersion, ParameterSet_DMS_v100);

            if (ParameterBaseFWCalculation.ContainsKey(specVersion))
            {
                ParameterBaseFWCalculation.Remove(specVersion);
            }

            // The 17 deduplicated IDs are stored for the version; like the two entries above, a
            // rebuild replaces them.
            ParameterBaseFWCalculation.Add(specVersion, lstBaseParameterFWCalc);
            #endregion
        }
    }
}
