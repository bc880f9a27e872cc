/*
 * Builds the table of factory parameter definitions for one board variant and returns it as a
 * SortedList of SParameterDefinition entries. Each entry gives a wire ID as a fixed offset from
 * the caller's base ID, along with a bit width, signedness, range, default, access rights, the
 * display and help texts, and the input control used to edit it. Entries are filled one at a time
 * through the reused para and bitPara variables and added under explicit keys. Each key equals the
 * entry's PCOrder except for the two hall offsets. Four entries are COMPLEX containers whose own
 * ParameterList holds BITELEMENT sub-entries, packed by Bitoffset and Bitcount into the
 * container's width, while values that need scaling name the ScaleToFWFunction_DMDinline4xx and
 * ScaleToPCFunction_DMDinline4xx pair. The method reads no instance state: it only builds and
 * returns data, and the out list it creates stays empty.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using GarroVik.FlashTool.DataTypes;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        /// <summary>
        /// Builds the factory parameter table for this board variant. Each top-level entry is keyed
        /// by an index in a sorted list, so entries come back ordered by that key and not by the
        /// order of the code. The wire ID of every entry is iParameterID plus a fixed offset. The
        /// offsets are not sequential and are not unique per block, so read each one as written.
        /// The out list is created empty and stays empty in this variant.
        /// </summary>
        private SortedList<int, SParameterDefinition> GetParameter_DMDinline400(int iParameterID, out List<int> lstBaseParameterFWCalc)
        {
            // Assigned before anything else so the out parameter is always set, even though no
            // entry is added to it here.
            lstBaseParameterFWCalc = new List<int>();
            // SortedList.Add throws an ArgumentException on a duplicate key. Every key below must
            // therefore be distinct, including the two hall offset keys, which sit apart from
            // their PCOrder.
            SortedList<int, SParameterDefinition> lstParameter = new SortedList<int, SParameterDefinition>();
            // Used only as the key of the identity block, which is 0, so identity sorts first.
            int iParamIndex = 0;
            // Holds the top-level entry being built. Every block assigns a fresh new
            // SParameterDefinition before setting any field, so nothing written for one entry
            // carries over into the next. A field that a block skips, such as the help texts on
            // the padding entries, keeps whatever value a new instance starts with.
            SParameterDefinition para;
            // Reused for the identity block only. Later composite blocks use their own lists, so
            // this one is never shared.
            SortedList<int, SParameterDefinition> lstCombinedValues = null;
            // Holds the sub-element being built inside a composite block. Like para, it is renewed
            // before each sub-element. Fields a block leaves out keep the starting value of the
            // new instance, for example EnableComboboxValueInput on the four applicable flags and
            // on the two trigger-time fields of the ADC2 container.
            SParameterDefinition bitPara;
            // Sub-entry keys inside a composite block. They start at 1 for identity, but later
            // blocks reuse their PCOrder numbers as keys.
            int subParameterIndex;

            #region Parameter identity
            // The identity word packs eight bit fields into one 32-bit value. The widths are
            // 4+12+8+4+1+1+1+1 = 32 at offsets 0, 4, 16, 24, 28, 29, 30 and 31, so the fields tile
            // the word with no gap or overlap. Changing any width or offset means shifting its
            // neighbours as well.
            para = new SParameterDefinition();
            // The container takes the bare base ID, that is offset 0. Across the whole table,
            // sub-elements included, each offset from 0 to 191 is used at most once, with 79
            // definitions in all. A new entry must therefore pick an offset not already taken
            // anywhere in this method, not just in its own block.
            para.ParameterID = iParameterID;
            para.Responsibility = "IE";
            // Description carries the identifier-style name of the value. The display texts are
            // set separately further down, and for this container they stay empty.
            para.Description = "app_firmware_identity";
            // PARAMETER is the classification on most entries. FW_PARAMETER appears only on
            // csaGain, on the two numerators of the current factors, and on the full-range
            // container together with its two bits.
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            // COMPLEX marks this entry as a container whose value is split across the BITELEMENT
            // entries in its ParameterList.
            para.ParameterTypeEn = EFWParameterType.COMPLEX;

            // Collects the eight identity sub-elements. Their keys run 1 to 8 and equal each
            // sub-element's PCOrder, so the sorted order of this list and the display order inside
            // the container agree.
            lstCombinedValues = new SortedList<int, SParameterDefinition>();

            // Set before each sub-element and then passed to Add. If a new block forgot to change
            // it, the previous key would be reused and Add would throw on the duplicate.
            subParameterIndex = 1;
            // Each sub-element gets its own instance before its fields are set, so the eight
            // entries added to the identity list are independent of one another.
            bitPara = new SParameterDefinition();
            // Sub-elements get IDs +1 to +4 here and +151 to +154 for the applicable flags further
            // down. The IDs are therefore not contiguous with the bit positions.
            bitPara.ParameterID = iParameterID + 1;
            // Responsibility tags in this table are IE, FW, EL, EL;FW, ME;FW and FAE;ME, with an
            // empty string only on the padding entries. The tag is kept as written and is not
            // interpreted here.
            bitPara.Responsibility = "IE";
            bitPara.Description = "productVariant";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            // Sub-elements carry no list of their own. Only the four containers set ParameterList,
            // so nesting in this table stops at one level.
            bitPara.ParameterList = null;
            // Every bit field in this table is UNSIGNED. The signed entries are all plain
            // top-level values, such as initialOffset, currentSampleShift and the lock-in
            // coefficients.
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Bits 0 to 3 give 16 possible variants. Only STANDARD is offered, but value input is
            // enabled, so other numbers can still be typed in.
            bitPara.Bitcount = 4;
            // Offset 0 puts productVariant in the lowest nibble, bits 0 to 3. productType starts
            // at bit 4, exactly where this field ends.
            bitPara.Bitoffset = 0;
            // With Min and Max both 0, no narrower limit is declared. The 4-bit width, 0 to 15, is
            // the only bound that this definition shows.
            bitPara.Min = 0;
            bitPara.Max = 0;
            // Scaling and Multiplier stay 0 wherever no converter is set. In the whole table,
            // every entry with a nonzero Scaling or Multiplier also names the converter pair. Some
            // converted entries, such as csaGain and chargePumpStartupTimeMs, still leave both at
            // 0.
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            // READ_WRITE lets the field be written as well as read. The only entries that differ
            // are the eight productionInfo words, which are READ.
            bitPara.ACL = EAccessControls.READ_WRITE;
            // NO_ACCESS is the customer visibility of every entry in this table, containers and
            // sub-elements alike, so none of these values is marked for customer view.
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Both converter delegates are null, so the identity fields are taken as raw numbers
            // with no scaling step between the PC value and the stored bits.
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            // On every entry of this table the German texts hold the same strings as the English
            // ones, help texts included. An edit to one must be copied to the other to keep them
            // equal.
            bitPara.TextEnglish = "Product Variant";
            bitPara.TextGerman = "Product Variant";
            bitPara.HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            bitPara.HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            // Group names are empty on every entry here, so this table declares no grouping of its
            // own.
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            // PCOrder 1 equals this sub-element's key in the container list. Every sub-element in
            // the table keeps that same pairing.
            bitPara.PCOrder = 1;
            bitPara.InputControl = EInputControl.COMBOBOX;
            // The array is typed as Enum, so the list holds boxed enum values rather than strings.
            // Lists in this table can use any enum type, but each field draws all of its choices
            // from a single type.
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EInternalProductVariant_DynamicMotionInline.STANDARD
            });
            bitPara.EnableComboboxValueInput = true;
            bitPara.Unit = string.Empty;
            // NumericPrecision 0 shows whole numbers only. The fields with decimals are the scaled
            // entries further down, such as the shunt value with 5 places and the lock-in
            // coefficients with 4.
            bitPara.NumericPrecision = 0;
            // With the other identity defaults, the packed word is 0 | 17<<4 | 2<<16 | 1<<24 =
            // 0x01020110 = 16908560, with all applicable flags clear.
            bitPara.DefaultValue = 0;
            // Key 1 in the identity list. The other sub-elements follow with keys 2 to 8, and a
            // duplicate key would throw here just as it would in the top-level list.
            lstCombinedValues.Add(subParameterIndex, bitPara);

            subParameterIndex = 2;
            // A fresh instance for productType, so nothing from productVariant above carries over.
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 2;
            bitPara.Responsibility = "IE";
            bitPara.Description = "productType";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Twelve bits at offset 4 cover bits 4 to 15, so values up to 4095 are possible. The
            // combobox lists only four named types.
            bitPara.Bitcount = 12;
            // Offset 4 starts right after productVariant's four bits. Example: a productType of 3
            // would add 3 << 4 = 48 to the identity word. The default 17 adds 272.
            bitPara.Bitoffset = 4;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Product Type";
            bitPara.TextGerman = "Product Type";
            bitPara.HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            bitPara.HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.PCOrder = 2;
            bitPara.InputControl = EInputControl.COMBOBOX;
            // Four named types are offered. Because value input is enabled, the stored number need
            // not match any of them, and the 12-bit field accepts anything up to 4095.
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EInternalProductType.UNKNOWN,
                EInternalProductType.DM_INLINE_GENERIC,
                EInternalProductType.DM_INLINE_SINGLESTAGE,
                EInternalProductType.DM_INLINE_DUALSTAGE
            });
            bitPara.EnableComboboxValueInput = true;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The default 17 is stored in bits 4 to 15 and contributes 17 << 4 = 0x110 to the
            // identity word.
            bitPara.DefaultValue = 17;
            // Key 2, directly after productVariant at key 1.
            lstCombinedValues.Add(subParameterIndex, bitPara);

            subParameterIndex = 3;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 3;
            bitPara.Responsibility = "IE";
            bitPara.Description = "firmwareType";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Bits 16 to 23.
            bitPara.Bitcount = 8;
            // Offset 16 follows the 4 + 12 bits below it, so this field covers bits 16 to 23 and
            // holds values 0 to 255.
            bitPara.Bitoffset = 16;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Firmware Type";
            bitPara.TextGerman = "Firmware Type";
            bitPara.HelpTextEnglish = "Firmware Type";
            bitPara.HelpTextGerman = "Firmware Type";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.PCOrder = 3;
            bitPara.InputControl = EInputControl.COMBOBOX;
            // Six platform types are listed for an 8-bit field. Because value input is enabled,
            // the other codes up to 255 can still be typed in.
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EFWPlatformType.UNKNOWN,
                EFWPlatformType.OFFICE_PLATFORM,
                EFWPlatformType.OFFICE_MODULEKIT,
                EFWPlatformType.HOME_CARE_PLATFORM,
                EFWPlatformType.HOME_MODULEKIT,
                EFWPlatformType.HANDSET_PLATFORM
            });
            bitPara.EnableComboboxValueInput = true;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The default 2 contributes 2 << 16 = 0x20000.
            bitPara.DefaultValue = 2;
            // Key 3 in the identity list.
            lstCombinedValues.Add(subParameterIndex, bitPara);

            subParameterIndex = 4;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 4;
            bitPara.Responsibility = "IE";
            bitPara.Description = "productLine";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Bits 24 to 27. The four applicable flags take the remaining top nibble.
            bitPara.Bitcount = 4;
            // Offset 24 follows the 16 + 8 bits below it. Example: a productLine of 1 sets only
            // bit 24 and adds 16777216 to the word.
            bitPara.Bitoffset = 24;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Product Line";
            bitPara.TextGerman = "Product Line";
            bitPara.HelpTextEnglish = "Product Line";
            bitPara.HelpTextGerman = "Product Line";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.PCOrder = 4;
            bitPara.InputControl = EInputControl.COMBOBOX;
            // Four product lines are listed for a 4-bit field whose codes run from 0 to 15.
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EProductLine.UNKNOWN,
                EProductLine.OFFICE,
                EProductLine.HOME_CARE,
                EProductLine.HANDSET
            });
            bitPara.EnableComboboxValueInput = true;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The default 1 contributes 1 << 24 = 0x1000000.
            bitPara.DefaultValue = 1;
            // Key 4. The applicable flags take keys 5 to 8 next, completing the identity list.
            lstCombinedValues.Add(subParameterIndex, bitPara);

            // The four applicable flags sit in bits 28 to 31, one per identity field, in the same
            // order as the fields above. Each flag marks whether its field may be evaluated in
            // consistency checks. All default to 0, so by default none of the four fields is
            // marked applicable.
            subParameterIndex = 5;
            bitPara = new SParameterDefinition();
            // This ID jumps to +151, away from the +1 to +4 range of the fields it qualifies.
            bitPara.ParameterID = iParameterID + 151;
            bitPara.Responsibility = "IE";
            bitPara.Description = "productVariantApplicable";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Single-bit flags are edited with a checkbox, so only 0 or 1 can be entered.
            bitPara.Bitcount = 1;
            // Bit 28 is the first bit after productLine's nibble (24 + 4). It qualifies
            // productVariant, the field at bit 0, so the flags run in the same order as the fields
            // they belong to.
            bitPara.Bitoffset = 28;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            // Unlike the four fields above, the flags show their identifier as display text, so
            // TextEnglish equals Description here.
            bitPara.TextEnglish = "productVariantApplicable";
            bitPara.TextGerman = "productVariantApplicable";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            // In these flag blocks the help texts are set after the group names, while the fields
            // above set them before. The order of these assignments makes no difference to the
            // result.
            bitPara.HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            bitPara.HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            bitPara.PCOrder = 5;
            bitPara.InputControl = EInputControl.CHECKBOX;
            // Every entry in the table gets a non-null ComboboxElements list, empty where there
            // are no choices. This holds even when the control is a checkbox or a text box.
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Cleared by default. Example: setting only this flag to 1 adds 1 << 28 = 268435456 to
            // the identity word.
            bitPara.DefaultValue = 0;
            lstCombinedValues.Add(subParameterIndex, bitPara);

            subParameterIndex = 6;
            bitPara = new SParameterDefinition();
            // The flag offsets continue +151, +152, +153, +154 in the same order as the bit
            // positions 28 to 31.
            bitPara.ParameterID = iParameterID + 152;
            bitPara.Responsibility = "IE";
            bitPara.Description = "productTypeApplicable";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 29, the flag for productType.
            bitPara.Bitoffset = 29;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "productTypeApplicable";
            bitPara.TextGerman = "productTypeApplicable";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks).";
            bitPara.HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks).";
            bitPara.PCOrder = 6;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            lstCombinedValues.Add(subParameterIndex, bitPara);

            subParameterIndex = 7;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 153;
            bitPara.Responsibility = "IE";
            bitPara.Description = "firmwareTypeApplicable";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 30, the flag for firmwareType.
            bitPara.Bitoffset = 30;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "firmwareTypeApplicable";
            bitPara.TextGerman = "firmwareTypeApplicable";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            bitPara.HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            bitPara.PCOrder = 7;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            lstCombinedValues.Add(subParameterIndex, bitPara);

            subParameterIndex = 8;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 154;
            bitPara.Responsibility = "IE";
            bitPara.Description = "productLineApplicable";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 31 is the top bit of the 32-bit word. With it set, the word exceeds 2147483647:
            // 1 << 31 alone is 2147483648. Such a value fits only an unsigned 32-bit or wider
            // type.
            bitPara.Bitoffset = 31;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "productLineApplicable";
            bitPara.TextGerman = "productLineApplicable";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            bitPara.HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            bitPara.PCOrder = 8;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            // Key 8 completes the identity list. The eight widths now add up to the container's 32
            // bits.
            lstCombinedValues.Add(subParameterIndex, bitPara);

            // The container itself declares the full 32 bits. The sub-element widths must keep
            // adding up to this.
            para.ParameterList = lstCombinedValues;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            // The container starts at bit 0 of its own value, and the sub-element offsets are
            // measured from there.
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "";
            para.TextGerman = "";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 0 with empty texts: the container has no display text of its own, and its
            // sub-elements carry the labels.
            para.PCOrder = 0;
            // A plain text box is set as the container's control. The sub-elements declare their
            // own combobox and checkbox controls.
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // The container's own default stays 0. Each sub-element carries its own DefaultValue
            // on its bit entry.
            para.DefaultValue = 0;
            // Key 0, taken from iParamIndex.
            lstParameter.Add(iParamIndex, para);
            #endregion


            // Serial starts a run of plain top-level values that are not split into bit fields.
            // ParameterList stays null for all of these.
            para = new SParameterDefinition();
            // Serial is a plain 32-bit value. The help text allows zero to mean "unused" when the
            // firmware has another unique ID, so 0 is a valid stored value and not an error.
            para.ParameterID = iParameterID + 6;
            para.Responsibility = "IE";
            para.Description = "serial";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            // PARAMETER type with a null ParameterList marks a single value of its own width, as
            // opposed to the COMPLEX containers with their BITELEMENT parts.
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // 32 unsigned bits hold values from 0 to 4294967295.
            para.Bitcount = 32;
            para.Bitoffset = 0;
            // No range is declared here, since Min and Max are both 0, so the 32-bit width is the
            // only bound that this definition shows.
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Serial";
            para.TextGerman = "Serial";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // The literal joins three parts with \r\n, and the second and third parts begin with
            // long runs of spaces. The help text therefore keeps that indentation at the start of
            // each of its later lines.
            para.HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. \r\n" +
                                   "                                            It may be left unused (zero) in case the firmware supports another means of unique identification\r\n" +
                                   "                                            (such as falling back on a hardware-supplied device unique ID).";
            para.HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. \r\n" +
                                  "                                            It may be left unused (zero) in case the firmware supports another means of unique identification\r\n" +
                                  "                                            (such as falling back on a hardware-supplied device unique ID).";
            // PCOrder 10 leaves 1 to 9 unused at the top level. Those numbers appear only as
            // identity sub-element keys, which live in the container's own list.
            para.PCOrder = 10;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // From here on, each entry is keyed by an explicit number instead of iParamIndex. So
            // far each key equals its PCOrder.
            lstParameter.Add(10, para);


            para = new SParameterDefinition();
            // Offset +73 for the hardware revision. IDs do not follow PCOrder, so the next entry
            // in display order, productionInfo, jumps back to +7.
            para.ParameterID = iParameterID + 73;
            para.Responsibility = "IE";
            para.Description = "hardwareRevision";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // Eight bits allow revisions 0 to 255. The default is 2.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Hardware Revision";
            para.TextGerman = "Hardware Revision";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // The German help text is assigned before the English one here. Both receive the same
            // string, so the order has no effect.
            para.HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.\r\n" +
                                  "                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware \r\n" +
                                  "                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,\r\n" +
                                  "                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            para.HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.\r\n" +
                                   "                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware \r\n" +
                                   "                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,\r\n" +
                                   "                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            para.PCOrder = 11;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default revision 2. Any value above 255 would not fit the 8-bit width.
            para.DefaultValue = 2;
            lstParameter.Add(11, para);


            // The eight productionInfo entries split one 32-byte block into 4-byte words. Their
            // names give byte ranges 0-3 through 28-31, and their keys step by 4, from 12 to 40.
            para = new SParameterDefinition();
            // The productionInfo offsets also step by 4, from +7 to +35, so each one equals its
            // key minus 5. Here that is 12 - 5 = 7.
            para.ParameterID = iParameterID + 7;
            para.Responsibility = "IE";
            para.Description = "productionInfo_0-3";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // 32 bits per entry, so each of the eight entries holds exactly the four bytes named
            // in its Description.
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            // READ only, unlike the surrounding entries. Production data can be read through this
            // table but not written back from it.
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_0-3";
            para.TextGerman = "ProductionInfo_0-3";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            // PCOrder 12 equals key 12. The next word is at 16.
            para.PCOrder = 12;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // Added under key 12, the first of the keys 12, 16, 20, 24, 28, 32, 36 and 40 that
            // make up this block.
            lstParameter.Add(12, para);


            para = new SParameterDefinition();
            // Offset +11, which is key 16 minus 5. This word holds bytes 4 to 7.
            para.ParameterID = iParameterID + 11;
            para.Responsibility = "IE";
            para.Description = "productionInfo_4-7";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            // Read-only, like the first word. All eight productionInfo words share READ.
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_4-7";
            para.TextGerman = "ProductionInfo_4-7";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.PCOrder = 16;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // Key 16, the second word.
            lstParameter.Add(16, para);


            para = new SParameterDefinition();
            // Offset +15, which is key 20 minus 5. This word holds bytes 8 to 11.
            para.ParameterID = iParameterID + 15;
            para.Responsibility = "IE";
            para.Description = "productionInfo_8-11";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_8-11";
            para.TextGerman = "ProductionInfo_8-11";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.PCOrder = 20;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(20, para);


            para = new SParameterDefinition();
            // Offset +19, which is key 24 minus 5. This word holds bytes 12 to 15.
            para.ParameterID = iParameterID + 19;
            para.Responsibility = "IE";
            para.Description = "productionInfo_12-15";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_12-15";
            para.TextGerman = "ProductionInfo_12-15";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.PCOrder = 24;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(24, para);


            para = new SParameterDefinition();
            // Offset +23, which is key 28 minus 5. From this word on, the help texts are assigned
            // before the group names, which changes nothing.
            para.ParameterID = iParameterID + 23;
            para.Responsibility = "IE";
            para.Description = "productionInfo_16-19";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_16-19";
            para.TextGerman = "ProductionInfo_16-19";
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.PCOrder = 28;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(28, para);


            para = new SParameterDefinition();
            // Offset +27, which is key 32 minus 5. This word holds bytes 20 to 23.
            para.ParameterID = iParameterID + 27;
            para.Responsibility = "IE";
            para.Description = "productionInfo_20-23";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_20-23";
            para.TextGerman = "ProductionInfo_20-23";
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.PCOrder = 32;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(32, para);


            para = new SParameterDefinition();
            // Offset +31, which is key 36 minus 5. This word holds bytes 24 to 27.
            para.ParameterID = iParameterID + 31;
            para.Responsibility = "IE";
            para.Description = "productionInfo_24-27";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_24-27";
            para.TextGerman = "ProductionInfo_24-27";
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.PCOrder = 36;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(36, para);


            para = new SParameterDefinition();
            // Offset +35, which is key 40 minus 5, the last of the eight words. Bytes 28 to 31
            // close the 32-byte block.
            para.ParameterID = iParameterID + 35;
            para.Responsibility = "IE";
            para.Description = "productionInfo_28-31";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "ProductionInfo_28-31";
            para.TextGerman = "ProductionInfo_28-31";
            para.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.PCOrder = 40;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // Key 40 ends the productionInfo run, and the first padding entry takes 41.
            lstParameter.Add(40, para);


            para = new SParameterDefinition();
            // One of several Unused/Padding entries. They have an empty Responsibility, no texts
            // and a default of 0, and carry only a width. Keep them in place so the widths around
            // them stay as listed.
            para.ParameterID = iParameterID + 183;
            // Responsibility is empty only on the padding entries. Every other entry names one.
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // This pad is one byte wide. All padding entries here are 8 bits except the one at key
            // 175, which is 16.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            // Padding stays READ_WRITE like most entries. No help text is assigned, so both help
            // fields keep their starting value.
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 41 comes directly after the last productionInfo word at 40.
            para.PCOrder = 41;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // Key 41. The BOM revision follows at 44.
            lstParameter.Add(41, para);


            para = new SParameterDefinition();
            // Sixteen bits for the BOM revision. Min and Max are both 0 here, as in most unbounded
            // entries.
            para.ParameterID = iParameterID + 77;
            para.Responsibility = "IE";
            para.Description = "billOfMaterialRevision";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // 16 unsigned bits hold BOM revisions from 0 to 65535.
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Bill Of Material Rev";
            para.TextGerman = "Bill Of Material Rev";
            para.HelpTextEnglish = "Bill Of Material (BOM) Number of Product";
            para.HelpTextGerman = "Bill Of Material (BOM) Number of Product";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 44 leaves 42 and 43 unused.
            para.PCOrder = 44;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(44, para);


            // The two hall offsets are keyed 50 and 51 but ordered 220 and 221 in PCOrder. The
            // sorted list and the display order therefore place them differently.
            para = new SParameterDefinition();
            // Offsets +190 and +191 for the two hall offsets are the highest in the table.
            para.ParameterID = iParameterID + 190;
            para.Responsibility = "FW";
            para.Description = "hallOffsetHall1";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // 16 bits are stored, while the declared range needs only 10 of them. The upper 6 bits
            // of any value inside the range are 0.
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // The range 0 to 1023 fits 10 bits, although 16 are stored. The default 512 is the
            // middle of 0 to 1023. The help text says 0 makes the firmware use its own default.
            para.Max = 1023;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Offset Hall 1";
            para.TextGerman = "Offset Hall 1";
            para.HelpTextEnglish = "Hall1 offset for hall signals correction. If zero, a default value is considered in FW.";
            para.HelpTextGerman = "Hall1 offset for hall signals correction. If zero, a default value is considered in FW.";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 220 puts this entry after the broken-sensor block, which ends at 211, in
            // display order. Its key 50 sorts it before csaGain in the returned list.
            para.PCOrder = 220;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 512;
            // Key 50, not 220. A new entry must not take 50 or 51.
            lstParameter.Add(50, para);


            para = new SParameterDefinition();
            // Hall 2 repeats hall 1's width, range, default and responsibility at the next offset,
            // +191.
            para.ParameterID = iParameterID + 191;
            para.Responsibility = "FW";
            para.Description = "hallOffsetHall2";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 1023;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Offset Hall 2";
            para.TextGerman = "Offset Hall 2";
            para.HelpTextEnglish = "Hall2 offset for hall signals correction. If zero, a default value is considered in FW.";
            para.HelpTextGerman = "Hall2 offset for hall signals correction. If zero, a default value is considered in FW.";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 221, one after hall 1 and the largest PCOrder in the table.
            para.PCOrder = 221;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 512;
            // Key 51. The next top-level key used is 90, so 52 to 89 are free.
            lstParameter.Add(51, para);


            para = new SParameterDefinition();
            // Offset +58 for csaGain. Offset +59 is not used in this table.
            para.ParameterID = iParameterID + 58;
            para.Responsibility = "EL";
            para.Description = "csaGain";
            // FW_PARAMETER classification, and the value passes through the variant converter pair
            // in both directions.
            para.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // Eight bits, of which the gain choices use only the values 10 and 20.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            // Only 10 and 20 are listed as gain choices. Min and Max bracket exactly those two,
            // and the default is 20.
            para.Min = 10;
            para.Max = 20;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            // The same two converter methods are assigned to every converted entry in this table.
            // They are passed as method groups and are not called here.
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Csa Gain";
            para.TextGerman = "Csa Gain";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Gain for current sense amplifier";
            para.HelpTextGerman = "Gain for current sense amplifier";
            para.PCOrder = 90;
            para.InputControl = EInputControl.COMBOBOX;
            // Value input is off, unlike the identity comboboxes, so the gain is picked from the
            // two listed values and cannot be typed.
            para.EnableComboboxValueInput = false;
            para.ComboboxElements = new List<Enum>(new Enum[]
            {
                ECSAGainValue.Gain_10,
                ECSAGainValue.Gain_20
            });
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default 20, the upper of the two choices.
            para.DefaultValue = 20;
            // Key 90. Key 91 is padding.
            lstParameter.Add(90, para);


            para = new SParameterDefinition();
            // Offset +186 for this pad. The padding offsets are +183 to +189, a contiguous run of
            // IDs even though the pads are spread across the table.
            para.ParameterID = iParameterID + 186;
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;

            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 91, between csaGain and initialOffset.
            para.PCOrder = 91;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(91, para);


            para = new SParameterDefinition();
            // Offset +60. It is followed by +61 for the shunt value, so the two current-sense
            // calibration entries sit on adjacent IDs.
            para.ParameterID = iParameterID + 60;
            para.Responsibility = "EL";
            para.Description = "initialOffset";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            // Stored as signed 16-bit, but the allowed range is 0 to 100 in percent. The converter
            // maps between percent and the stored number.
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // The upper limit 100 matches the percent unit. The signed 16-bit storage could hold
            // values up to 32767.
            para.Max = 100;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Initial Offset";
            para.TextGerman = "Initial Offset";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Initial offset value of current sense amplifier.";
            para.HelpTextGerman = "Initial offset value of current sense amplifier.";
            para.PCOrder = 92;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            // The unit is shown beside the value. The number itself stays within 0 to 100.
            para.Unit = "%";
            para.NumericPrecision = 0;
            // Default 40 %, inside the 0 to 100 range.
            para.DefaultValue = 40;
            lstParameter.Add(92, para);


            para = new SParameterDefinition();
            // Offset +61, right after initialOffset's +60.
            para.ParameterID = iParameterID + 61;
            para.Responsibility = "EL";
            para.Description = "shuntValueCalibration";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 20;
            // Scaling -12 and precision 5 pass through the converter pair. The PC side shows
            // milliohms to five decimals, with 5 mΩ as the default and 20 mΩ as the upper limit.
            para.Scaling = -12;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Shunt Value Calibration";
            para.TextGerman = "Shunt Value Calibration";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "SCA shunt resistor value";
            para.HelpTextGerman = "SCA shunt resistor value";
            para.PCOrder = 93;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            // The unit contains a non-ASCII character, the ohm sign, so the source file's encoding
            // has to preserve it. The same holds for the µs unit of the dead time further down.
            para.Unit = "mΩ";
            para.NumericPrecision = 5;
            para.DefaultValue = 5;
            lstParameter.Add(93, para);


            // The current factor is numerator / 2^denominator. With the defaults 355 and 13, that
            // gives 355 / 8192 ≈ 0.04333.
            para = new SParameterDefinition();
            // Offset +165 for the numerator and +166 for its denominator. The two halves of each
            // current factor sit on adjacent offsets, as do +167 and +168 for the phase-current
            // pair.
            para.ParameterID = iParameterID + 165;
            para.Responsibility = "FW";
            para.Description = "factorIDc_numerator";
            // The numerator is FW_PARAMETER while its denominator is PARAMETER, so the two halves
            // of one factor carry different classifications.
            para.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // 16 bits for the numerator, so values up to 65535.
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "FactorIDc Numerator";
            para.TextGerman = "FactorIDc Numerator";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.";
            para.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.";
            para.PCOrder = 94;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default numerator 355, which needs 9 of the 16 bits. Example: 177 with the exponent
            // lowered to 12 would give 177 / 4096 ≈ 0.0432, close to the default factor.
            para.DefaultValue = 355;
            lstParameter.Add(94, para);


            para = new SParameterDefinition();
            // Offset +166, next to the numerator's +165.
            para.ParameterID = iParameterID + 166;
            para.Responsibility = "FW";
            para.Description = "factorIDc_denominator";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // This is an exponent, not a divisor. A value of 13 means divide by 8192, and each
            // step of one halves the factor.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converter is set, so the exponent is written as typed. The numerator, by
            // contrast, goes through the converter pair.
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "FactorIDc Denominator";
            para.TextGerman = "FactorIDc Denominator";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            para.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            para.PCOrder = 95;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default exponent 13. Example: using 12 instead doubles the factor to 355 / 4096 ≈
            // 0.0867, and 14 halves it to 355 / 16384 ≈ 0.0217.
            para.DefaultValue = 13;
            lstParameter.Add(95, para);


            para = new SParameterDefinition();
            // Offset +187 for this pad.
            para.ParameterID = iParameterID + 187;
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 96 separates the DC link factor pair at 94 and 95 from the phase-current
            // pair at 97 and 98.
            para.PCOrder = 96;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(96, para);


            // The phase-current factor is numerator / 2^denominator. With the defaults 463 and 7,
            // that gives 463 / 128 ≈ 3.617 counts per ampere.
            para = new SParameterDefinition();
            // Offset +167, paired with +168 for the denominator.
            para.ParameterID = iParameterID + 167;
            para.Responsibility = "FW";
            para.Description = "phasecurrentToCountsFactor_numerator";
            // FW_PARAMETER like the other numerator. Its denominator is again PARAMETER.
            para.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // 16 bits, like the other numerator.
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "PhaseCurrentToCounts Factor Numerator";
            para.TextGerman = "PhaseCurrentToCounts Factor Numerator";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Numerator of factor to convert effective phase currents in Ampere into internal current measurement values.";
            para.HelpTextGerman = "Numerator of factor to convert effective phase currents in Ampere into internal current measurement values.";
            para.PCOrder = 97;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default 463. Example: with the default exponent 7, a phase current of 2 A gives 2 ×
            // 463 / 128 ≈ 7.23 counts.
            para.DefaultValue = 463;
            lstParameter.Add(97, para);


            para = new SParameterDefinition();
            // Offset +168, next to its numerator.
            para.ParameterID = iParameterID + 168;
            para.Responsibility = "FW";
            para.Description = "phasecurrentToCountsFactor_denominator";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // Eight bits for the exponent, as for the DC link denominator.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converter is set, so the exponent is stored as entered, the same as for the other
            // denominator.
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "PhaseCurrentToCounts Factor Denominator";
            para.TextGerman = "PhaseCurrentToCounts Factor Denominator";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Denominator of factor to convert effective phase currents in Ampere into internal current measurement values. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            para.HelpTextGerman = "Denominator of factor to convert effective phase currents in Ampere into internal current measurement values. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            para.PCOrder = 98;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // The default exponent 7 means divide by 128.
            para.DefaultValue = 7;
            lstParameter.Add(98, para);


            para = new SParameterDefinition();
            // Offset +188 for this pad.
            para.ParameterID = iParameterID + 188;
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 99 closes the factor block. The next entry in display order is at 106.
            para.PCOrder = 99;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(99, para);


            para = new SParameterDefinition();
            // Offset +159 for the sampling shift.
            para.ParameterID = iParameterID + 159;
            para.Responsibility = "FW";
            para.Description = "currentSampleShift";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            // Signed 8-bit, using the full -128 to 127 range. The help text gives the unit as 20
            // MHz ticks, so one step is 50 ns and the range spans about -6.4 µs to +6.35 µs.
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            // Min -128 and Max 127 span the whole signed 8-bit range, so the declared limits
            // coincide with what the width allows.
            para.Min = -128;
            para.Max = 127;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "currentSampleShift";
            para.TextGerman = "currentSampleShift";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks";
            para.HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks";
            para.PCOrder = 106;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default 0 leaves the sampling point unshifted. Example: 10 ticks would move it by 10
            // × 50 ns = 500 ns, and -10 would move it 500 ns the other way.
            para.DefaultValue = 0;
            lstParameter.Add(106, para);


            para = new SParameterDefinition();
            // Offset +189, the last of the padding offsets.
            para.ParameterID = iParameterID + 189;
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 107, after currentSampleShift at 106.
            para.PCOrder = 107;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(107, para);


            // The charge current is selected by index 0 to 29 into a table of currents. The final
            // current is halved when the matching FullRange bit in key 122 is 0.
            para = new SParameterDefinition();
            // Offset +92. The charge and discharge pair interleaves with the range bits: +92 is
            // the charge selector, +93 its bit, +94 the discharge selector and +95 its bit.
            para.ParameterID = iParameterID + 92;
            para.Responsibility = "EL";
            para.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            // Max 29 gives 30 selector indices, 0 to 29, well inside the 8-bit width.
            para.Max = 29;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            // The converter pair is set on the selector even though Scaling and Multiplier are
            // both 0.
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Bridge Driver Charge Current";
            para.TextGerman = "Bridge Driver Charge Current";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            para.HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            para.PCOrder = 120;
            // A combobox whose choices are not listed in this definition, as the empty
            // ComboboxElements below shows.
            para.InputControl = EInputControl.COMBOBOX;
            para.EnableComboboxValueInput = false;
            // With value input disabled but value entry enabled and the value hidden, the user
            // picks by label while the stored number is the selector index.
            para.EnableComboboxValueEnter = true;
            para.DisableComboboxShowValue = true;
            // Strips the enum text down to the bare number for display. For example, a label of
            // Current_5mA is shown as 5, and the unit column adds mA.
            para.ComboboxTextFormat = value => value.Replace("Current_", "").Replace("mA", "");
            // The element list is empty here, so the selectable entries must come from somewhere
            // other than this definition.
            para.ComboboxElements = new List<Enum>();
            // The unit is shown next to the formatted label. It is not the unit of the stored
            // number, which is an index.
            para.Unit = "mA";
            para.NumericPrecision = 0;
            // This is a selector index, not milliamps. Charge defaults to index 1 and discharge to
            // index 18.
            para.DefaultValue = 1;
            // Key 120. The discharge selector follows at 121.
            lstParameter.Add(120, para);


            para = new SParameterDefinition();
            // Offset +94, between the charge range bit at +93 and the discharge range bit at +95.
            para.ParameterID = iParameterID + 94;
            para.Responsibility = "EL";
            para.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            // Same 0 to 29 index range as the charge selector.
            para.Max = 29;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Bridge Driver Discharge Current";
            para.TextGerman = "Bridge Driver Discharge Current";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            para.HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            para.PCOrder = 121;
            para.InputControl = EInputControl.COMBOBOX;
            para.EnableComboboxValueInput = false;
            para.EnableComboboxValueEnter = true;
            para.DisableComboboxShowValue = true;
            // Same formatter as the charge selector. The two Replace calls run in order, first
            // removing "Current_" and then every "mA", not only a trailing one. A label that
            // contains neither part passes through unchanged.
            para.ComboboxTextFormat = value => value.Replace("Current_", "").Replace("mA", "");
            para.ComboboxElements = new List<Enum>();
            para.Unit = "mA";
            para.NumericPrecision = 0;
            // Default index 18 for discharge, against 1 for charge. Both are indices, so the
            // currents they pick depend on the entries offered for selection.
            para.DefaultValue = 18;
            // Key 121. The range-bit container follows at 122.
            lstParameter.Add(121, para);


            // Container for the two range bits of the charge and discharge selectors above. Only
            // bits 0 and 1 of its 8 bits are used, and the rest stay 0.
            para = new SParameterDefinition();
            // Offset +162 for the container, apart from the +93 and +95 used by its two bits.
            para.ParameterID = iParameterID + 162;
            para.Responsibility = "EL";
            para.Description = "bdrvIchargeDischargeFullRange";
            // FW_PARAMETER on the container and on both of its bits.
            para.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            para.ParameterTypeEn = EFWParameterType.COMPLEX;
            // Declared at first use, so this list belongs to this block alone. Each later
            // composite declares its own list the same way.
            SortedList<int, SParameterDefinition> lstCombinedValues_181190 = new SortedList<int, SParameterDefinition>();

            // Sub-keys 123 and 124 reuse the PCOrder numbers and lie outside the top-level keys.
            // They live in their own list, so they cannot collide with keys 122 or 125.
            subParameterIndex = 123;
            bitPara = new SParameterDefinition();
            // Offset +93, right after the charge selector's +92.
            bitPara.ParameterID = iParameterID + 93;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvChargeCurrent_bdrvIchargeFullRange";
            bitPara.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // One bit at offset 0 of the container byte.
            bitPara.Bitcount = 1;
            bitPara.Bitoffset = 0;
            bitPara.Min = 0;
            // The bit is inverted relative to its effect. 1 means full range with no division, and
            // 0 means the selected current is halved. With the default 0, the selected charge
            // current is halved.
            bitPara.Max = 1;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            // The converter pair is set on both single-bit range fields, unlike the identity bits
            // and the drain-source bits, which have none.
            bitPara.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            bitPara.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            bitPara.TextEnglish = "bdrvIchargeFullRange";
            bitPara.TextGerman = "bdrvIchargeFullRange";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            bitPara.HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            bitPara.PCOrder = 123;
            // A text box with Min 0 and Max 1 rather than a checkbox as used for the identity
            // flags, so 0 and 1 are the only values inside the declared range.
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 0, so both range bits start cleared and the container byte packs to 0.
            // Example: setting both bits to 1 gives 1 | 1 << 1 = 3.
            bitPara.DefaultValue = 0;
            lstCombinedValues_181190.Add(subParameterIndex, bitPara);

            subParameterIndex = 124;
            bitPara = new SParameterDefinition();
            // Offset +95, right after the discharge selector's +94.
            bitPara.ParameterID = iParameterID + 95;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange";
            bitPara.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Offset 1, directly above the charge bit at offset 0.
            bitPara.Bitoffset = 1;
            bitPara.Min = 0;
            bitPara.Max = 1;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            bitPara.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            bitPara.TextEnglish = "bdrvIdischargeFullRange";
            bitPara.TextGerman = "bdrvIdischargeFullRange";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            // The help text repeats the wording of the charge bit but applies to the discharge
            // selector. The inversion is the same: 0 halves the current.
            bitPara.HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            bitPara.HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            bitPara.PCOrder = 124;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 0, so the selected discharge current is also halved by default.
            bitPara.DefaultValue = 0;
            lstCombinedValues_181190.Add(subParameterIndex, bitPara);

            // Attaches the two bits. The container is added to the top-level list only after its
            // own fields are complete.
            para.ParameterList = lstCombinedValues_181190;
            para.SignedEn = ESigned.UNSIGNED;
            // Eight bits declared, although only two sub-elements are defined.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "";
            para.TextGerman = "";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 122 places the container between the selectors at 120 and 121 and the dead
            // time at 125, with its own bits at 123 and 124.
            para.PCOrder = 122;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // Key 122. Keys 123 and 124 exist only inside the container, so the top-level list
            // continues at 125.
            lstParameter.Add(122, para);


            para = new SParameterDefinition();
            // Offset +96, right after the discharge range bit's +95.
            para.ParameterID = iParameterID + 96;
            para.Responsibility = "EL";
            para.Description = "bdrvDeadTime";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            // Max 12.75 µs with Multiplier 20: 12.75 × 20 = 255, the largest 8-bit value. The
            // default 1 µs is stored as 20.
            para.Max = (decimal)12.75;
            para.Scaling = 0;
            // Multiplier 20 links the shown microseconds to the stored count. Example: 2.5 µs
            // becomes 2.5 × 20 = 50 in storage, and one stored step is 0.05 µs.
            para.Multiplier = 20;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Dead Time";
            para.TextGerman = "Dead Time";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.";
            para.HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.";
            para.PCOrder = 125;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            // A non-ASCII unit, like the ohm sign on the shunt value.
            para.Unit = "µs";
            // Two decimals, so steps of 0.05 µs (1/20) can be shown exactly.
            para.NumericPrecision = 2;
            // Default 1 µs, inside the 0 to 12.75 range.
            para.DefaultValue = 1;
            lstParameter.Add(125, para);


            para = new SParameterDefinition();
            // Offset +137. The drain-source container takes +138 next.
            para.ParameterID = iParameterID + 137;
            para.Responsibility = "EL";
            para.Description = "chargePumpStartupTimeMs";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            // The full 8-bit range, 0 to 255 ms. The default is 30 ms. The help text says this
            // must cover the worst case, so lowering it shortens the wait before the FET driver is
            // used.
            para.Max = 255;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Converters are set here although Scaling and Multiplier are both 0.
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Charge Pump ON Time";
            para.TextGerman = "Charge Pump ON Time";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
            para.HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
            para.PCOrder = 126;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = "ms";
            para.NumericPrecision = 0;
            // Default 30 ms, well within the 8-bit range.
            para.DefaultValue = 30;
            lstParameter.Add(126, para);


            para = new SParameterDefinition();
            // Offset +184 for this pad.
            para.ParameterID = iParameterID + 184;
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 130, between the charge-pump time at 126 and the drain-source container at
            // 147.
            para.PCOrder = 130;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(130, para);


            // A 16-bit container for drain-source monitoring and cross-current protection. The
            // widths are 1+2+2+2+3+1+1+2+2 = 16 at offsets 0, 1, 3, 5, 7, 10, 11, 12 and 14, which
            // tile the word exactly.
            para = new SParameterDefinition();
            // Offset +138 for the container. Its nine sub-elements take +139 to +147 in bit order,
            // so here the IDs do follow the layout.
            para.ParameterID = iParameterID + 138;
            para.Responsibility = "EL";
            para.Description = "drain_source_mon_settings";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.COMPLEX;
            // Own list for the nine sub-elements, keyed 148 to 156.
            SortedList<int, SParameterDefinition> lstCombinedValues_131155 = new SortedList<int, SParameterDefinition>();

            // Sub-keys 148 to 156 start one above the container's PCOrder 147 and match each
            // sub-element's PCOrder.
            subParameterIndex = 148;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 139;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvDsmonOverrideEnabled";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 0, the lowest bit of the 16-bit word.
            bitPara.Bitoffset = 0;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Bridge Drv Drain-Source Mon";
            bitPara.TextGerman = "Bridge Drv Drain-Source Mon";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring.";
            bitPara.HelpTextGerman = "Enable override values for bridge driver drain-source monitoring.";
            bitPara.PCOrder = 148;
            // The one-bit flags in this container use a checkbox, while the wider selectors use
            // text boxes.
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The override bit defaults to 0, so by default none of the override values is flagged
            // for use.
            bitPara.DefaultValue = 0;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 149;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 140;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvDsmonHSFilterTime";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Two-bit selectors take codes 0 to 3. Min and Max are 0, so no narrower limit is
            // declared here.
            bitPara.Bitcount = 2;
            // Offset 1, after the one-bit override flag, so the field spans bits 1 and 2.
            bitPara.Bitoffset = 1;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Drain-Source Mon High Side Filter Time";
            bitPara.TextGerman = "Drain-Source Mon High Side Filter Time";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection.";
            bitPara.HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection.";
            bitPara.PCOrder = 149;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 150;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 141;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvDsmonLSFilterTime";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 3, after the high-side filter time, so the field spans bits 3 and 4.
            bitPara.Bitoffset = 3;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Drain-Source Mon Low Side Filter Time";
            bitPara.TextGerman = "Drain-Source Mon Low Side Filter Time";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection.";
            bitPara.HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection.";
            bitPara.PCOrder = 150;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 0. Example: a low-side filter code of 2 would add 2 << 3 = 16, giving 4560
            // instead of 4544 with the other defaults.
            bitPara.DefaultValue = 0;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 151;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 142;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvDsmonBlankingTime";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 5, so the field spans bits 5 and 6.
            bitPara.Bitoffset = 5;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Drain-Source Mon Blanking Time";
            bitPara.TextGerman = "Drain-Source Mon Blanking Time";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection.";
            bitPara.HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection.";
            bitPara.PCOrder = 151;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The default blanking code is 2 in bits 5 and 6.
            bitPara.DefaultValue = 2;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 152;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 143;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvDsmonVThresh";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Three bits give codes 0 to 7. The default code is 3, in bits 7 to 9.
            bitPara.Bitcount = 3;
            // Offset 7, after the blanking time's bits 5 and 6.
            bitPara.Bitoffset = 7;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Drain-Source Mon Voltage Threshold";
            bitPara.TextGerman = "Drain-Source Mon Voltage Threshold";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection.";
            bitPara.HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection.";
            bitPara.PCOrder = 152;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default code 3 contributes 3 << 7 = 384 to the word.
            bitPara.DefaultValue = 3;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 153;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 144;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvCcpOverrideEnabled";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 10, right after the three threshold bits 7 to 9.
            bitPara.Bitoffset = 10;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Cross-Current Protection Override";
            bitPara.TextGerman = "Cross-Current Protection Override";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver cross-current protection override enable.";
            bitPara.HelpTextGerman = "Bridge driver cross-current protection override enable.";
            bitPara.PCOrder = 153;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The cross-current override enable and the disable bit are separate, in bits 10 and
            // 11, and both default to 0.
            bitPara.DefaultValue = 0;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 154;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 145;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvCcpDisable";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 11, next to the override flag at bit 10.
            bitPara.Bitoffset = 11;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Disable Cross-Current Protection";
            bitPara.TextGerman = "Disable Cross-Current Protection";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver cross-current protection disable.";
            bitPara.HelpTextGerman = "Bridge driver cross-current protection disable.";
            bitPara.PCOrder = 154;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 155;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 146;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvCcpTimsel";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 12, so the field spans bits 12 and 13.
            bitPara.Bitoffset = 12;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Cross-Current Prot Time";
            bitPara.TextGerman = "Cross-Current Prot Time";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver cross-current protection time selection.";
            bitPara.HelpTextGerman = "Bridge driver cross-current protection time selection.";
            bitPara.PCOrder = 155;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The default time code is 1, in bits 12 and 13. The multiplier code in bits 14 and 15
            // defaults to 0.
            bitPara.DefaultValue = 1;
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            subParameterIndex = 156;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 147;
            bitPara.Responsibility = "EL";
            bitPara.Description = "bdrvCcpTimmul";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 14, so the field spans bits 14 and 15, the top of the word.
            bitPara.Bitoffset = 14;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "Cross-Current Prot Time Multiplier";
            bitPara.TextGerman = "Cross-Current Prot Time Multiplier";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection.";
            bitPara.HelpTextGerman = "Bridge driver cross-current protection time multiplier selection.";
            bitPara.PCOrder = 156;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            // Key 156 closes the list. The nine widths now fill the container's 16 bits.
            lstCombinedValues_131155.Add(subParameterIndex, bitPara);

            // Attaches the sub-element list. A change to any sub-element width must keep the total
            // at this container's 16 bits.
            para.ParameterList = lstCombinedValues_131155;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "";
            para.TextGerman = "";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 147, one below its first sub-element at 148.
            para.PCOrder = 147;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // With the sub-defaults, the packed word is 2<<5 | 3<<7 | 1<<12 = 64 + 384 + 4096 =
            // 4544.
            para.DefaultValue = 0;
            // Key 147. The next top-level key is 170.
            lstParameter.Add(147, para);


            para = new SParameterDefinition();
            // Offset +169. The Vs and Vdh calibration entries take +169 to +172 in the order
            // offset, gain, offset, gain.
            para.ParameterID = iParameterID + 169;
            para.Responsibility = "EL";
            para.Description = "calibrationValuesVs.offset";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            // Signed 8-bit, whose largest value is 127. The help text reserves 127 for "use the
            // chip's stored calibration", so the default selects that path instead of a correction
            // of +127.
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            // No range is declared, so the signed 8-bit width, -128 to 127, is the only bound this
            // definition shows.
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Vs Offset";
            para.TextGerman = "Vs Offset";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Offset correction of Vs (supply voltage) measurement\r\n" +
                                   "                                            If set to 127, Infineon default calibration values from 100TP page are used.";
            para.HelpTextGerman = "Offset correction of Vs (supply voltage) measurement\r\n" +
                                  "                                            If set to 127, Infineon default calibration values from 100TP page are used.";
            para.PCOrder = 170;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // 127 here is the sentinel described in the help text, not an offset value.
            para.DefaultValue = 127;
            // Key 170. The gain follows at 171, and 172 is unused.
            lstParameter.Add(170, para);


            para = new SParameterDefinition();
            // Offset +170, next to the Vs offset.
            para.ParameterID = iParameterID + 170;
            para.Responsibility = "EL";
            para.Description = "calibrationValuesVs.gain";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 8;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Vs Gain";
            para.TextGerman = "Vs Gain";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // This help literal indents its second line with fewer spaces than the Vs offset's
            // literal does, so the two texts differ in layout when shown.
            para.HelpTextEnglish = "Gain correction of Vs (supply voltage) measurement\r\n" +
                                   "                        If set to 127, Infineon default calibration values from 100TP page are used.";
            para.HelpTextGerman = "Gain correction of Vs (supply voltage) measurement\r\n" +
                                  "                        If set to 127, Infineon default calibration values from 100TP page are used.";
            para.PCOrder = 171;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Same sentinel as the Vs offset: 127 leaves the gain to the stored calibration.
            para.DefaultValue = 127;
            lstParameter.Add(171, para);


            para = new SParameterDefinition();
            // Offset +171.
            para.ParameterID = iParameterID + 171;
            para.Responsibility = "EL";
            para.Description = "calibrationValuesVdh.offset";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            // Signed 16-bit with Scaling -10 through the converters. The PC range is -32 to 31.9
            // at one decimal, and the default 0 means no offset correction.
            para.Min = -32;
            para.Max = (decimal)31.9;
            para.Scaling = -10;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Vdh Offset";
            para.TextGerman = "Vdh Offset";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Offset correction of Vdh voltage measurement.";
            para.HelpTextGerman = "Offset correction of Vdh voltage measurement.";
            para.PCOrder = 173;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            // One decimal is shown, matching the range limit 31.9.
            para.NumericPrecision = 1;
            para.DefaultValue = 0;
            lstParameter.Add(173, para);


            para = new SParameterDefinition();
            // Offset +172, the last of the calibration offsets.
            para.ParameterID = iParameterID + 172;
            para.Responsibility = "EL";
            para.Description = "calibrationValuesVdh.gain";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            // Signed 16-bit with Scaling -14 through the converters. The PC range is -2 to 1.99,
            // and the default gain of 1 means no gain correction.
            para.Min = -2;
            para.Max = (decimal)1.99;
            para.Scaling = -14;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Vdh Gain";
            para.TextGerman = "Vdh Gain";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Gain correction of Vdh (monitoring voltage) measurement.";
            para.HelpTextGerman = "Gain correction of Vdh (monitoring voltage) measurement.";
            para.PCOrder = 174;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            // Precision 2 matches the two decimals of the range limit 1.99, so fractional gains
            // such as 1.5 can be shown and entered.
            para.NumericPrecision = 2;
            para.DefaultValue = 1;
            // Key 174. Padding takes 175.
            lstParameter.Add(174, para);


            para = new SParameterDefinition();
            // Offset +185. At 16 bits this is the widest padding entry in the table.
            para.ParameterID = iParameterID + 185;
            para.Responsibility = "";
            para.Description = "Unused/Padding";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Unused/Padding";
            para.TextGerman = "Unused/Padding";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 175, after the Vdh gain at 174.
            para.PCOrder = 175;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            lstParameter.Add(175, para);


            // A 32-bit ADC2 channel 1 (Vs) configuration word. The widths are 1+1+8+8+2+3+2+3+2+2
            // = 32 at offsets 0, 1, 2, 10, 18, 20, 23, 25, 28 and 30, which fill the word with no
            // gap.
            para = new SParameterDefinition();
            // Offset +125 for the container, while its ten sub-elements take +173 to +182, so the
            // container's ID sits far from those of its parts.
            para.ParameterID = iParameterID + 125;
            para.Responsibility = "EL";
            para.Description = "mcalmeasurementcore_mon_settings";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.COMPLEX;
            // Own list for the ten sub-elements, keyed 181 to 190.
            SortedList<int, SParameterDefinition> lstCombinedValues_181200 = new SortedList<int, SParameterDefinition>();

            // Key 181, one above the container's PCOrder 180.
            subParameterIndex = 181;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 173;
            bitPara.Responsibility = "EL";
            bitPara.Description = "calibEnable";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            // Bit 0 of the configuration word.
            bitPara.Bitcount = 1;
            bitPara.Bitoffset = 0;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "calibEnable";
            bitPara.TextGerman = "calibEnable";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel.";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel.";
            bitPara.PCOrder = 181;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 1 turns calibration use on and contributes 1 to the packed default.
            bitPara.DefaultValue = 1;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 182;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 174;
            bitPara.Responsibility = "EL";
            bitPara.Description = "outputFilterSelect";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 1;
            // Bit 1, above calibEnable.
            bitPara.Bitoffset = 1;
            bitPara.Min = 0;
            bitPara.Max = 0;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "outputFilterSelect";
            bitPara.TextGerman = "outputFilterSelect";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel.";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel.";
            bitPara.PCOrder = 182;
            bitPara.InputControl = EInputControl.CHECKBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 1 enables filtering. Together with calibEnable, the two low bits give 3.
            bitPara.DefaultValue = 1;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 183;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 175;
            // Responsibility is shared. The semicolon separates the two owner tags.
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "lowerTriggerLevel";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 8;
            // Offset 2 with eight bits, so the code fills bits 2 to 9.
            bitPara.Bitoffset = 2;
            // The raw 8-bit ADC register code, limited to 24 to 226. The help text explains that
            // raw codes are used because a linear voltage formula does not match the generated
            // values, so do not convert these to volts.
            bitPara.Min = 24;
            // Max 226. Both trigger levels share the range 24 to 226.
            bitPara.Max = 226;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "lowerTriggerLevel";
            bitPara.TextGerman = "lowerTriggerLevel";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. \r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. \r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.";
            bitPara.PCOrder = 183;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The undervoltage code 71 sits below the upper code 101. The lower level must stay
            // below the upper one for the two thresholds to bracket a band.
            bitPara.DefaultValue = 71;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 184;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 176;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "upperTriggerLevel";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 8;
            // Offset 10 follows the lower level's bits 2 to 9, so this code covers bits 10 to 17.
            bitPara.Bitoffset = 10;
            bitPara.Min = 24;
            bitPara.Max = 226;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "upperTriggerLevel";
            bitPara.TextGerman = "upperTriggerLevel";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            // Despite its name, this is the lower "voltage good" threshold, as the help text
            // states.
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)\r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)\r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.";
            bitPara.PCOrder = 184;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 101 contributes 101 << 10 = 103424 to the packed word.
            bitPara.DefaultValue = 101;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 185;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 177;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "filterCoefficients";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 18, so the field spans bits 18 and 19.
            bitPara.Bitoffset = 18;
            bitPara.Min = 0;
            // Two bits select one of four IIR weights, from one half to one sixteenth. The default
            // code 2 selects the third entry, one eighth.
            bitPara.Max = 3;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "filterCoefficients";
            bitPara.TextGerman = "filterCoefficients";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal.";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal.";
            bitPara.PCOrder = 185;
            bitPara.InputControl = EInputControl.COMBOBOX;
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EFilterCoefficientsWeight.ONE_HALF,
                EFilterCoefficientsWeight.ONE_QUARTER,
                EFilterCoefficientsWeight.ONE_EIGHTH,
                EFilterCoefficientsWeight.ONE_SIXTEENTH
            });
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default code 2 adds 2 << 18 = 524288.
            bitPara.DefaultValue = 2;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 186;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 178;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "lowerTriggerTime";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 3;
            // Offset 20, so the three bits span 20 to 22.
            bitPara.Bitoffset = 20;
            bitPara.Min = 0;
            // The sample count is 1 << value: 0 gives 1 sample, 3 gives 8, and 7 gives 128. The
            // default 0 reacts on a single sample.
            bitPara.Max = 7;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "lowerTriggerTime";
            bitPara.TextGerman = "lowerTriggerTime";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            bitPara.PCOrder = 186;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            bitPara.DefaultValue = 0;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 187;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 179;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "lowerHysteresis";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 23, so the field spans bits 23 and 24.
            bitPara.Bitoffset = 23;
            bitPara.Min = 0;
            bitPara.Max = 3;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "lowerHysteresis";
            bitPara.TextGerman = "lowerHysteresis";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold";
            bitPara.PCOrder = 187;
            bitPara.InputControl = EInputControl.COMBOBOX;
            // Four hysteresis settings for a 2-bit field, so every code from 0 to 3 has an entry.
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EHysteresis.OFF,
                EHysteresis.FOUR,
                EHysteresis.EIGHT,
                EHysteresis.SIXTEEN
            });
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // The default hysteresis code is 1, the second entry, FOUR. The upper hysteresis uses
            // the same default.
            bitPara.DefaultValue = 1;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 188;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 180;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "upperTriggerTime";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 3;
            // Offset 25, so the field spans bits 25 to 27.
            bitPara.Bitoffset = 25;
            bitPara.Min = 0;
            bitPara.Max = 7;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "upperTriggerTime";
            bitPara.TextGerman = "upperTriggerTime";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            bitPara.PCOrder = 188;
            bitPara.InputControl = EInputControl.TEXTBOX;
            bitPara.ComboboxElements = new List<Enum>();
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 0, one sample, the same as the lower trigger time.
            bitPara.DefaultValue = 0;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 189;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 181;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "upperHysteresis";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 28, so the field spans bits 28 and 29.
            bitPara.Bitoffset = 28;
            bitPara.Min = 0;
            bitPara.Max = 3;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "upperHysteresis";
            bitPara.TextGerman = "upperHysteresis";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold";
            bitPara.PCOrder = 189;
            bitPara.InputControl = EInputControl.COMBOBOX;
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EHysteresis.OFF,
                EHysteresis.FOUR,
                EHysteresis.EIGHT,
                EHysteresis.SIXTEEN
            });
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default code 1, matching the lower hysteresis. It contributes 1 << 28 = 268435456.
            bitPara.DefaultValue = 1;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            subParameterIndex = 190;
            bitPara = new SParameterDefinition();
            bitPara.ParameterID = iParameterID + 182;
            bitPara.Responsibility = "EL;FW";
            bitPara.Description = "measurementMode";
            bitPara.ParamClassificationEn = EParameterClassification.PARAMETER;
            bitPara.ParameterTypeEn = EFWParameterType.BITELEMENT;
            bitPara.ParameterList = null;
            bitPara.SignedEn = ESigned.UNSIGNED;
            bitPara.Bitcount = 2;
            // Offset 30, the top two bits 30 and 31.
            bitPara.Bitoffset = 30;
            bitPara.Min = 0;
            // Only codes 0 to 2 are valid, although the two bits could hold 3. The three combobox
            // entries map to 0, 1 and 2.
            bitPara.Max = 2;
            bitPara.Scaling = 0;
            bitPara.Multiplier = 0;
            bitPara.ACL = EAccessControls.READ_WRITE;
            bitPara.CustomerVisibility = EAccessControls.NO_ACCESS;
            bitPara.ConvertFunctionToFW = null;
            bitPara.ConvertFunctionToPC = null;
            bitPara.TextEnglish = "measurementMode";
            bitPara.TextGerman = "measurementMode";
            bitPara.GroupNameEnglish = string.Empty;
            bitPara.GroupNameGerman = string.Empty;
            bitPara.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal";
            bitPara.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal";
            bitPara.PCOrder = 190;
            bitPara.InputControl = EInputControl.COMBOBOX;
            bitPara.ComboboxElements = new List<Enum>(new Enum[]
            {
                EMeasurementMode.UPPER_LOWER_VOLT_LMT,
                EMeasurementMode.LOWER_VOLT_LIMIT,
                EMeasurementMode.UPPER_VOLT_LIMIT
            });
            bitPara.EnableComboboxValueInput = false;
            bitPara.Unit = string.Empty;
            bitPara.NumericPrecision = 0;
            // Default 0 selects the first listed mode. Example: code 2 would add 2 << 30 =
            // 2147483648, giving 2424935711 with the other defaults, a number that fits only an
            // unsigned 32-bit or wider type.
            bitPara.DefaultValue = 0;
            lstCombinedValues_181200.Add(subParameterIndex, bitPara);

            // Attaches the ten sub-elements. Their widths must keep adding up to the 32 bits
            // declared below.
            para.ParameterList = lstCombinedValues_181200;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 32;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "";
            para.TextGerman = "";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            // PCOrder 180, one below its first sub-element at 181.
            para.PCOrder = 180;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Packed with the defaults, the word is 1 | 1<<1 | 71<<2 | 101<<10 | 2<<18 | 1<<23 |
            // 1<<28 = 1 + 2 + 284 + 103424 + 524288 + 8388608 + 268435456 = 277452063.
            para.DefaultValue = 0;
            // Key 180. The voltage limits follow at 200.
            lstParameter.Add(180, para);


            para = new SParameterDefinition();
            // Offset +120, with +121 and +122 for the next two entries.
            para.ParameterID = iParameterID + 120;
            para.Responsibility = "EL";
            para.Description = "upperVsLimit";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // Unsigned 16-bit with Scaling -10 through the converters. The PC side is 0 to 100 V
            // at one decimal.
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 100;
            para.Scaling = -10;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Upper VS Limit";
            para.TextGerman = "Upper VS Limit";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
            para.HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
            para.PCOrder = 200;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            // Volts, shown with one decimal.
            para.Unit = "V";
            para.NumericPrecision = 1;
            // The upper limit defaults to 29 V. It must stay above the lower limit of 11.5 V for a
            // usable operating window.
            para.DefaultValue = 29;
            // Key 200.
            lstParameter.Add(200, para);


            para = new SParameterDefinition();
            // Offset +121, next to the upper limit.
            para.ParameterID = iParameterID + 121;
            para.Responsibility = "EL";
            para.Description = "lowerVsLimit";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // Same 0 to 100 V range as the upper limit. Nothing in these two definitions ties one
            // limit to the other, so their order rests on the chosen values alone.
            para.Max = 100;
            para.Scaling = -10;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "Lower VS Limit";
            para.TextGerman = "Lower VS Limit";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
            para.HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
            para.PCOrder = 201;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = "V";
            para.NumericPrecision = 1;
            // The decimal cast keeps 11.5 exact. The limit applies to Vs, which the help text puts
            // about 5 V below Vcc, so the supply near 16.5 V corresponds to this limit.
            para.DefaultValue = (decimal)11.5;
            // Key 201.
            lstParameter.Add(201, para);


            para = new SParameterDefinition();
            // Offset +122.
            para.ParameterID = iParameterID + 122;
            para.Responsibility = "FW";
            para.Description = "bootErrorDetectionTimeout";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // A blanking time in milliseconds, 0 to 10000, which fits 16 bits. The default is 5000
            // ms, so voltage-setting errors are ignored for 5 s after boot.
            para.Max = 10000;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "Boot Error Detection Time";
            para.TextGerman = "Boot Error Detection Time";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage.";
            para.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage.";
            para.PCOrder = 202;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = "ms";
            para.NumericPrecision = 0;
            // Default 5000 ms, half of the 10000 maximum.
            para.DefaultValue = 5000;
            // Key 202. The lock-in block starts at 205.
            lstParameter.Add(202, para);


            // The three lock-in coefficients form y = a·x² + b·x + c on the raw value. With the
            // defaults a = 0, b = 1 and c = 0, y = x, which passes the raw value through
            // unchanged.
            para = new SParameterDefinition();
            // Offsets +148, +149 and +150 hold the quadratic, linear and constant terms, in that
            // order.
            para.ParameterID = iParameterID + 148;
            para.Responsibility = "FAE;ME";
            para.Description = "lockInAmpQuadraticCoefficient";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            // A tight range of ±0.0015, with Scaling -15 and four decimals. Per the help text, 0.0
            // reduces the polynomial to linear.
            para.Min = (decimal)-0.0015;
            para.Max = (decimal)0.0015;
            para.Scaling = -15;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "lockInAmpQuadraticCoefficient";
            para.TextGerman = "lockInAmpQuadraticCoefficient";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
            para.HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
            para.PCOrder = 205;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            // Four decimals give a smallest step of 0.0001, so the ±0.0015 range holds 31 shown
            // values from -0.0015 to 0.0015.
            para.NumericPrecision = 4;
            // Default 0. Example: with a = 0.001, b = 1 and c = 0, a raw value of 10 maps to 0.001
            // × 100 + 10 = 10.1.
            para.DefaultValue = 0;
            lstParameter.Add(205, para);


            para = new SParameterDefinition();
            // Offset +149.
            para.ParameterID = iParameterID + 149;
            para.Responsibility = "FAE;ME";
            para.Description = "lockInAmpLinearCoefficient";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            // Range ±7 with Scaling -12. The help text requires 1.0 when raw values are to be used
            // as-is.
            para.Min = -7;
            para.Max = 7;
            para.Scaling = -12;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = ScaleToFWFunction_DMDinline4xx;
            para.ConvertFunctionToPC = ScaleToPCFunction_DMDinline4xx;
            para.TextEnglish = "lockInAmpLinearCoefficient";
            para.TextGerman = "lockInAmpLinearCoefficient";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
            para.HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
            para.PCOrder = 206;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            // Four decimals, as for the quadratic term.
            para.NumericPrecision = 4;
            para.DefaultValue = 1;
            lstParameter.Add(206, para);


            para = new SParameterDefinition();
            // Offset +150.
            para.ParameterID = iParameterID + 150;
            para.Responsibility = "FAE;ME";
            para.Description = "lockInAmpConstant";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.SIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // No converter and no range, so the constant is stored as a raw signed 16-bit integer.
            // Unlike a and b, it is not scaled.
            para.Max = 0;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "lockInAmpConstant";
            para.TextGerman = "lockInAmpConstant";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Constant term for quadratic polynomial calculation.";
            para.HelpTextGerman = "Constant term for quadratic polynomial calculation.";
            para.PCOrder = 207;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 0;
            // Key 207. The broken-sensor limits follow at 208 to 211.
            lstParameter.Add(207, para);


            para = new SParameterDefinition();
            // Offset +155. The four broken-sensor entries take +155 to +158.
            para.ParameterID = iParameterID + 155;
            para.Responsibility = "ME;FW";
            para.Description = "brokenSensorAbsLimit";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // 32767 is the largest positive signed 16-bit value, so the limits stay comparable
            // with a signed raw value even though they are stored unsigned.
            para.Max = 32767;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "brokenSensorAbsLimit";
            para.TextGerman = "brokenSensorAbsLimit";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.";
            para.HelpTextGerman = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.";
            para.PCOrder = 208;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // The absolute limit 29490 is about 90 % of 32767. The delta limit 9830 is about 30 %.
            para.DefaultValue = 29490;
            lstParameter.Add(208, para);


            para = new SParameterDefinition();
            // Offset +156.
            para.ParameterID = iParameterID + 156;
            para.Responsibility = "ME;FW";
            para.Description = "brokenSensorDeltaLimit";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            // Same 0 to 32767 range as the absolute limit.
            para.Max = 32767;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "brokenSensorDeltaLimit";
            para.TextGerman = "brokenSensorDeltaLimit";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.";
            para.HelpTextGerman = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.";
            para.PCOrder = 209;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 9830;
            lstParameter.Add(209, para);


            para = new SParameterDefinition();
            // Offset +157.
            para.ParameterID = iParameterID + 157;
            para.Responsibility = "ME;FW";
            para.Description = "brokenSensorHighpassFilterLimit";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            para.Bitcount = 16;
            para.Bitoffset = 0;
            para.Min = 0;
            para.Max = 32767;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            para.TextEnglish = "brokenSensorHighpassFilterLimit";
            para.TextGerman = "brokenSensorHighpassFilterLimit";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.";
            para.HelpTextGerman = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.";
            para.PCOrder = 210;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            // Default 1500, about 4.6 % of 32767.
            para.DefaultValue = 1500;
            lstParameter.Add(210, para);


            para = new SParameterDefinition();
            // Offset +158, the last of the broken-sensor block.
            para.ParameterID = iParameterID + 158;
            para.Responsibility = "ME;FW";
            para.Description = "brokenSensorHighpassFilterFactor";
            para.ParamClassificationEn = EParameterClassification.PARAMETER;
            para.ParameterTypeEn = EFWParameterType.PARAMETER;
            para.ParameterList = null;
            para.SignedEn = ESigned.UNSIGNED;
            // Eight bits, although the allowed factors 1 to 16 need only five.
            para.Bitcount = 8;
            para.Bitoffset = 0;
            // A filter factor of 1 to 16 for a first-order high-pass. Zero is excluded by Min, and
            // the default is 1.
            para.Min = 1;
            para.Max = 16;
            para.Scaling = 0;
            para.Multiplier = 0;
            para.ACL = EAccessControls.READ_WRITE;
            para.CustomerVisibility = EAccessControls.NO_ACCESS;
            para.ConvertFunctionToFW = null;
            para.ConvertFunctionToPC = null;
            // Both texts carry a trailing space. Any lookup that matches on this text must include
            // it.
            para.TextEnglish = "brokenSensorHighpassFilterFactor ";
            para.TextGerman = "brokenSensorHighpassFilterFactor ";
            para.GroupNameEnglish = string.Empty;
            para.GroupNameGerman = string.Empty;
            para.HelpTextEnglish = "Filter factor of the 1. order high-pass filter for the broken sensor detection.";
            para.HelpTextGerman = "Filter factor of the 1. order high-pass filter for the broken sensor detection.";
            para.PCOrder = 211;
            para.InputControl = EInputControl.TEXTBOX;
            para.ComboboxElements = new List<Enum>();
            para.EnableComboboxValueInput = false;
            para.Unit = string.Empty;
            para.NumericPrecision = 0;
            para.DefaultValue = 1;
            // Key 211 is the largest top-level key. Only the hall PCOrders 220 and 221 are higher
            // in display order.
            lstParameter.Add(211, para);


            // The returned list is ordered by key. Composite entries hold their sub-elements in
            // their own ParameterList rather than as top-level keys.
            return lstParameter;
        }
    }
}
