/*
 * Builds the complete set of parameter definitions for the DMDinline500 layout and returns it as a
 * SortedList keyed by a running number. Each entry's ParameterID is the caller's base ID plus a
 * fixed offset. Each entry also records bit width and position, signedness, limits, access rights,
 * input control, texts and a default. Packed words are built in two steps. Their bit fields go
 * into a child SortedList first, and then a COMPLEX entry holding that list is added to the outer
 * table. Some entries bind this instance's ScaleToFWFunction_DMDinline5xx and
 * ScaleToPCFunction_DMDinline5xx as converters, and the rest leave both null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.LIN.Base;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        /// <summary>
        /// Every call builds a new table from scratch, and no state is kept between calls.
        /// iParameterID is only added to and never checked. With a base close to int.MaxValue, the
        /// largest offset used here (+204) would overflow and wrap to negative IDs in unchecked
        /// arithmetic. Outer keys run from 0 to 222 with gaps. SortedList enumerates them in
        /// ascending key order, whatever order the Add calls come in.
        /// </summary>
        private SortedList<int, SParameterDefinition> GetParameter_DMDinline500(int iParameterID, out List<int> lstBaseParameterFWCalc)
        {
            // Set first because C# requires an out parameter to be assigned on every return path.
            // Nothing is added to it anywhere in this method, so the caller always receives a list
            // with zero entries.
            lstBaseParameterFWCalc = new List<int>();
            // The outer table that is returned. Its keys fix the enumeration order. Add throws
            // ArgumentException when a key is already present, so each new entry must get a
            // running number not yet used in this list.
            SortedList<int, SParameterDefinition> lstParameters = new SortedList<int, SParameterDefinition>();
            // Holds the key for the next Add and is overwritten before each use. Its starting
            // value 0 is never read as a key, because the identity word is added under the literal
            // 0 instead.
            int nParameterRunningNumber = 0;
            
            // Parent of the 32-bit identity word, built in two stages. Only ID, responsibility,
            // description and type are set in this initializer. All other fields are assigned
            // after the eight children exist. With offset +0, the parent carries the caller's base
            // ID itself.
            SParameterDefinition oProductVariantTmp = new SParameterDefinition()
            {
                ParameterID = iParameterID + 0,
                Responsibility = "IE",
                Description = "app_firmware_identity",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX,
            };
            // Child table for the identity word. The children sit back to back: 4 bits at bit 0,
            // 12 at bit 4, 8 at bit 16, 4 at bit 24, then four 1-bit flags at bits 28 to 31. Their
            // widths add up to exactly the 32 bits given to the parent later.
            SortedList<int, SParameterDefinition> lstProductVariantList = new SortedList<int, SParameterDefinition>();

            // Child keys run from 1 to 8. They are kept in their own SortedList, so they cannot
            // collide with the outer keys, even though the outer table has no keys in that range
            // either.
            nParameterRunningNumber = 1;
            // Bits 0 to 3, so the field can hold 0 to 15, with default 0. The combobox offers a
            // single element, STANDARD, and EnableComboboxValueInput is set to true. Min and Max
            // are both left at 0 rather than 0 and 15.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 1,
                Responsibility = "IE",
                Description = "productVariant",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 4,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Product Variant",
                TextGerman = "Product Variant",
                HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.",
                HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 1,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EInternalProductVariant_DynamicMotionInline.STANDARD
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Child key 2 matches the ID offset +2. That agreement holds for the first four
            // children only.
            nParameterRunningNumber = 2;
            // Bits 4 to 15: 12 bits holding 0 to 4095. The default of 17 fits that range. Four
            // enum members are listed for the combobox, but nothing in this method ties the
            // default to one of them.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 2,
                Responsibility = "IE",
                Description = "productType",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 12,
                Bitoffset = 4,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Product Type",
                TextGerman = "Product Type",
                HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.",
                HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 2,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EInternalProductType.UNKNOWN,
                    EInternalProductType.DM_INLINE_GENERIC,
                    EInternalProductType.DM_INLINE_SINGLESTAGE,
                    EInternalProductType.DM_INLINE_DUALSTAGE
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 17
            });

            // Child key 3 with ID offset +3 and PCOrder 3. All three agree, as for the two
            // children before it.
            nParameterRunningNumber = 3;
            // Bits 16 to 23: 8 bits holding 0 to 255, with default 2 and six platform choices. Its
            // neighbours end at bit 15 and begin at bit 24. Widening this field or moving its
            // Bitoffset would overlap productType or productLine unless those are shifted too.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 3,
                Responsibility = "IE",
                Description = "firmwareType",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 16,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Firmware Type",
                TextGerman = "Firmware Type",
                HelpTextEnglish = "Firmware Type",
                HelpTextGerman = "Firmware Type",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 3,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EFWPlatformType.UNKNOWN,
                    EFWPlatformType.OFFICE_PLATFORM,
                    EFWPlatformType.OFFICE_MODULEKIT,
                    EFWPlatformType.HOME_CARE_PLATFORM,
                    EFWPlatformType.HOME_MODULEKIT,
                    EFWPlatformType.HANDSET_PLATFORM
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 2
            });

            // Last of the multi-bit identity fields. Key 4 and ID offset +4 still agree here.
            nParameterRunningNumber = 4;
            // Bits 24 to 27: 4 bits holding 0 to 15, with default 1 and four product line choices.
            // The flag at key 5 starts at bit 28, so this field cannot grow past 4 bits without
            // moving the flags.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 4,
                Responsibility = "IE",
                Description = "productLine",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 4,
                Bitoffset = 24,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Product Line",
                TextGerman = "Product Line",
                HelpTextEnglish = "Product Line",
                HelpTextGerman = "Product Line",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 4,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EProductLine.UNKNOWN,
                    EProductLine.OFFICE,
                    EProductLine.HOME_CARE,
                    EProductLine.HANDSET
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1
            });

            // From here on, child keys and ID offsets part ways: key 5 carries ID offset +151.
            // Keys and offsets are two independent numbering schemes.
            nParameterRunningNumber = 5;
            // First of four 1-bit CHECKBOX flags at bits 28 to 31, one for each multi-bit field
            // above, all defaulting to 0. Offsets +151 to +154 follow the field order variant,
            // type, firmware type, line.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 151,
                Responsibility = "IE",
                Description = "productVariantApplicable",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 28,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "productVariantApplicable",
                TextGerman = "productVariantApplicable",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)",
                HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)",
                PCOrder = 5,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 6, offset +152. The flag offsets rise by one in step with the keys.
            nParameterRunningNumber = 6;
            // Bit 29, holding 0 or 1. Only the description and help text link it to productType;
            // no code in this method connects the two entries.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 152,
                Responsibility = "IE",
                Description = "productTypeApplicable",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 29,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "productTypeApplicable",
                TextGerman = "productTypeApplicable",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks).",
                HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks).",
                PCOrder = 6,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 7, offset +153, PCOrder 7. PCOrder still equals the child key.
            nParameterRunningNumber = 7;
            // Bit 30, the third flag. Like every flag here it is READ_WRITE with
            // CustomerVisibility NO_ACCESS, and it has an empty combobox list.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 153,
                Responsibility = "IE",
                Description = "firmwareTypeApplicable",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 30,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "firmwareTypeApplicable",
                TextGerman = "firmwareTypeApplicable",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks).",
                HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks).",
                PCOrder = 7,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 8 is the last child. The running number still holds 8 when the parent is
            // finished below.
            nParameterRunningNumber = 8;
            // Bit 31, the highest bit of the word. A word with only this flag set reads as
            // 2147483648 when taken as unsigned, which is one more than int.MaxValue.
            lstProductVariantList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 154,
                Responsibility = "IE",
                Description = "productLineApplicable",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 31,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "productLineApplicable",
                TextGerman = "productLineApplicable",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks).",
                HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks).",
                PCOrder = 8,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });


            // The child list is attached only after all eight children are in it. SortedList is a
            // reference type, so the parent holds the same list object, and later changes to
            // lstProductVariantList would show through the parent.
            oProductVariantTmp.ParameterList = lstProductVariantList;
            // The whole word is UNSIGNED, which matches every child's own signedness.
            oProductVariantTmp.SignedEn = ESigned.UNSIGNED;
            // 32 bits, the sum of the children's widths: 4 + 12 + 8 + 4 + 4 × 1 = 32.
            oProductVariantTmp.Bitcount = 32;
            // Offset 0: the identity word starts at the beginning of its own slot. Children place
            // themselves inside it through their own Bitoffset values.
            oProductVariantTmp.Bitoffset = 0;
            // Min and Max are both 0 on the parent as well. The individual limits belong to the
            // children, some of which also leave them at 0.
            oProductVariantTmp.Min = 0;
            oProductVariantTmp.Max = 0;
            oProductVariantTmp.Scaling = 0;
            oProductVariantTmp.Multiplier = 0;
            // READ_WRITE on the parent. Each child carries its own ACL, and all eight children
            // here are READ_WRITE too.
            oProductVariantTmp.ACL = EAccessControls.READ_WRITE;
            oProductVariantTmp.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No converters on the identity word or on any of its children. Values cross between
            // PC and firmware as they are.
            oProductVariantTmp.ConvertFunctionToFW = null;
            oProductVariantTmp.ConvertFunctionToPC = null;
            // Empty texts, unlike the children, which carry English and German labels.
            oProductVariantTmp.TextEnglish = "";
            oProductVariantTmp.TextGerman = "";
            oProductVariantTmp.GroupNameEnglish = "";
            oProductVariantTmp.GroupNameGerman = "";
            // PCOrder 0 is smaller than any other PCOrder in this method. The children start at 1
            // and the outer entries at 10.
            oProductVariantTmp.PCOrder = 0;
            // A TEXTBOX with an empty combobox list on the parent, while the children use COMBOBOX
            // and CHECKBOX controls.
            oProductVariantTmp.InputControl = EInputControl.TEXTBOX;
            oProductVariantTmp.ComboboxElements = new List<Enum>();
            oProductVariantTmp.Unit = "";
            oProductVariantTmp.NumericPrecision = 0;
            // Default 0 for the packed word as a whole. The children carry their own defaults (17,
            // 2, 1 and others).
            oProductVariantTmp.DefaultValue = 0;
            // Key 0 is the smallest outer key, so the identity word is enumerated first. The
            // literal 0 is used here because nParameterRunningNumber still holds 8 from the last
            // child.
            lstParameters.Add(0, oProductVariantTmp);

            // Key 10 leaves 1 to 9 unused in the outer table. Key gaps do not follow field sizes:
            // this 32-bit word at 10 is followed by key 11.
            nParameterRunningNumber = 10;
            // A plain 32-bit unsigned word with offset +6. Its help text allows zero to mean
            // unused, and zero is also its default. No limits or converters are set.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 6,
                Responsibility = "IE",
                Description = "serial",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Serial",
                TextGerman = "Serial",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).",
                HelpTextGerman = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).",
                PCOrder = 10,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 11 with offset +73. Keys and ID offsets are numbered independently in the outer
            // table too.
            nParameterRunningNumber = 11;
            // An 8-bit field holding 0 to 255, with default 2. The German and English help texts
            // are assigned in the reverse of the usual order. That changes nothing, because object
            // initializer assignments to separate properties are independent.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 73,
                Responsibility = "IE",
                Description = "hardwareRevision",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Hardware Revision",
                TextGerman = "Hardware Revision",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextGerman = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)",
                HelpTextEnglish = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)",
                PCOrder = 11,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 2
            });

            // Key 12 starts the production words. Their keys step by 4: 12, 16, 20, … 40.
            nParameterRunningNumber = 12;
            // First of eight read-only 32-bit words. Together they hold 8 × 4 = 32 bytes, matching
            // the byte ranges 0-3 to 28-31 in their descriptions. READ appears on these eight
            // entries only; every other entry in this method is READ_WRITE.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 7,
                Responsibility = "IE",
                Description = "productionInfo_0-3",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_0-3",
                TextGerman = "ProductionInfo_0-3",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                PCOrder = 12,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 16 is 12 + 4, and the ID offset +11 is 7 + 4. Keys and offsets both step by 4
            // through all eight words.
            nParameterRunningNumber = 16;
            // Bytes 4 to 7. Like its siblings it has Min and Max of 0, default 0 and no converter
            // delegates, so the raw 32-bit value is what gets stored in the definition.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 11,
                Responsibility = "IE",
                Description = "productionInfo_4-7",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_4-7",
                TextGerman = "ProductionInfo_4-7",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                PCOrder = 16,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 20 and offset +15 continue the step-by-4 pattern.
            nParameterRunningNumber = 20;
            // Bytes 8 to 11. The help text is the same string as on the other seven words. Editing
            // one copy leaves the others unchanged, because each is a separate literal in this
            // initializer.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 15,
                Responsibility = "IE",
                Description = "productionInfo_8-11",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_8-11",
                TextGerman = "ProductionInfo_8-11",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                PCOrder = 20,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 24 and offset +19. With this word, bytes 0 to 15 of the production data are
            // covered.
            nParameterRunningNumber = 24;
            // Bytes 12 to 15, a READ-only 32-bit unsigned word like the three before it.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 19,
                Responsibility = "IE",
                Description = "productionInfo_12-15",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_12-15",
                TextGerman = "ProductionInfo_12-15",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                PCOrder = 24,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 28 and offset +23. From here on the help texts are assigned before the group
            // names, which has no effect on the result.
            nParameterRunningNumber = 28;
            // Bytes 16 to 19, the fifth of the eight production words.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 23,
                Responsibility = "IE",
                Description = "productionInfo_16-19",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_16-19",
                TextGerman = "ProductionInfo_16-19",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 28,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 32 and offset +27 keep the stride of 4.
            nParameterRunningNumber = 32;
            // Bytes 20 to 23, with the same READ access and NO_ACCESS visibility as its siblings.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 27,
                Responsibility = "IE",
                Description = "productionInfo_20-23",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_20-23",
                TextGerman = "ProductionInfo_20-23",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 32,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 36 and offset +31.
            nParameterRunningNumber = 36;
            // Bytes 24 to 27, the seventh production word.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 31,
                Responsibility = "IE",
                Description = "productionInfo_24-27",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_24-27",
                TextGerman = "ProductionInfo_24-27",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 36,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Last production word: key 40 and offset +35, which is 7 + 7 × 4.
            nParameterRunningNumber = 40;
            // Bytes 28 to 31, which completes the 32 production bytes.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 35,
                Responsibility = "IE",
                Description = "productionInfo_28-31",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "ProductionInfo_28-31",
                TextGerman = "ProductionInfo_28-31",
                HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 40,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 41 follows directly after the last production word.
            nParameterRunningNumber = 41;
            // 8-bit filler with an empty Responsibility and no help texts, default 0 and
            // READ_WRITE access. Filler entries in this method take ID offsets +183 to +189 and
            // +204, outside the ranges used by named fields.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 183,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 41,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 44 follows the filler at 41. The gap of 3 does not match the filler's single
            // byte, which shows again that keys are not byte positions.
            nParameterRunningNumber = 44;
            // 16 bits holding 0 to 65535, with no limits set and default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 77,
                Responsibility = "IE",
                Description = "billOfMaterialRevision",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Bill Of Material Rev",
                TextGerman = "Bill Of Material Rev",
                HelpTextEnglish = "Bill Of Material (BOM) Number of Product",
                HelpTextGerman = "Bill Of Material (BOM) Number of Product",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 44,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 50 opens a group whose PCOrder values do not follow the key.
            nParameterRunningNumber = 50;
            // Limits 0 to 1023 inside a 16-bit field, with default 512. Its PCOrder is 220, not
            // its key 50. Ordering by key puts it before csaGain at 90, while ordering by PCOrder
            // puts it after every entry up to 202.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 190,
                Responsibility = "FW",
                Description = "hallOffsetHall1",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 1023,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Offset Hall 1",
                TextGerman = "Offset Hall 1",
                HelpTextEnglish = "Hall1 offset for hall signals correction. If zero, a default value is considered in FW.",
                HelpTextGerman = "Hall1 offset for hall signals correction. If zero, a default value is considered in FW.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 220,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 512
            });

            // Key 51 and offset +191. The two hall entries are adjacent in key, ID offset and
            // PCOrder.
            nParameterRunningNumber = 51;
            // Same layout as Hall 1: 0 to 1023 in 16 bits, default 512, no converters, PCOrder
            // 221.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 191,
                Responsibility = "FW",
                Description = "hallOffsetHall2",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 1023,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Offset Hall 2",
                TextGerman = "Offset Hall 2",
                HelpTextEnglish = "Hall2 offset for hall signals correction. If zero, a default value is considered in FW.",
                HelpTextGerman = "Hall2 offset for hall signals correction. If zero, a default value is considered in FW.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 221,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 512
            });

            // Key 90 begins the block that uses the converter delegates.
            nParameterRunningNumber = 90;
            // FW_PARAMETER with both converters bound. The delegates are made from instance
            // methods, so each holds a reference to this factory object. The limits 10 and 20
            // match the two combobox members, the default is 20, and EnableComboboxValueInput is
            // false.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 58,
                Responsibility = "EL",
                Description = "csaGain",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 10,
                Max = 20,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Csa Gain",
                TextGerman = "Csa Gain",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Gain for current sense amplifier",
                HelpTextGerman = "Gain for current sense amplifier",
                PCOrder = 90,
                InputControl = EInputControl.COMBOBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>()
                {
                    ECSAGainValue.Gain_10,
                    ECSAGainValue.Gain_20
                },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 20
            });

            // Key 91 puts the filler directly after the 8-bit csaGain.
            nParameterRunningNumber = 91;
            // 8-bit filler with offset +186, default 0 and an empty Responsibility.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 186,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 91,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 92 with offset +60. Offset +59 is not used in this method.
            nParameterRunningNumber = 92;
            // Declared SIGNED in 16 bits, while its limits on the PC side are 0 to 100 with unit
            // %. The default is 40, and both converters are bound.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 60,
                Responsibility = "EL",
                Description = "initialOffset",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Initial Offset",
                TextGerman = "Initial Offset",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Initial offset value of current sense amplifier.",
                HelpTextGerman = "Initial offset value of current sense amplifier.",
                PCOrder = 92,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "%",
                NumericPrecision = 0,
                DefaultValue = 40
            });

            // Key 93 with offset +61.
            nParameterRunningNumber = 93;
            // Scaling is -12 here. NumericPrecision 5 allows five decimals for values between 0
            // and 20 mΩ, and the default is 5.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 61,
                Responsibility = "EL",
                Description = "shuntValueCalibration",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 20,
                Scaling = -12,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Shunt Value Calibration",
                TextGerman = "Shunt Value Calibration",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "SCA shunt resistor value",
                HelpTextGerman = "SCA shunt resistor value",
                PCOrder = 93,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "mΩ",
                NumericPrecision = 5,
                DefaultValue = 5
            });

            // Key 94 starts a pair of numerator and exponent.
            nParameterRunningNumber = 94;
            // A 16-bit numerator with default 355. Combined with the exponent at key 95 (default
            // 13), as that entry's help text describes, the factor is 355 / 2^13 = 355 / 8192 ≈
            // 0.0433. The numerator is FW_PARAMETER with converters; the exponent has neither.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 165,
                Responsibility = "FW",
                Description = "factorIDc_numerator",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "FactorIDc Numerator",
                TextGerman = "FactorIDc Numerator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.",
                HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.",
                PCOrder = 94,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 355
            });

            // Key 95 sits directly after the numerator's key.
            nParameterRunningNumber = 95;
            // An 8-bit exponent, not a divisor: per its help text the denominator is 2^value. A
            // value of 0 gives 2^0 = 1, so zero cannot cause a division by zero. Each step of 1
            // halves the factor: 13 gives 8192 and 14 gives 16384.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 166,
                Responsibility = "FW",
                Description = "factorIDc_denominator",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "FactorIDc Denominator",
                TextGerman = "FactorIDc Denominator",
                HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 95,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 13
            });

            // Key 96 follows the 8-bit exponent.
            nParameterRunningNumber = 96;
            // 8-bit filler with offset +187, default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 187,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 96,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 97 starts the second numerator and exponent pair, with the same shape as 94/95.
            nParameterRunningNumber = 97;
            // A 16-bit numerator with default 463, FW_PARAMETER and both converters. With the
            // exponent default 7 at key 98, the help text's rule gives 463 / 2^7 = 463 / 128 ≈
            // 3.617.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 167,
                Responsibility = "FW",
                Description = "phasecurrentToCountsFactor_numerator",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "PhaseCurrentToCounts Factor Numerator",
                TextGerman = "PhaseCurrentToCounts Factor Numerator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Numerator of factor to convert effective phase currents in Ampere into internal current measurement values.",
                HelpTextGerman = "Numerator of factor to convert effective phase currents in Ampere into internal current measurement values.",
                PCOrder = 97,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 463
            });

            // Key 98 holds the exponent that belongs to the numerator at 97.
            nParameterRunningNumber = 98;
            // An 8-bit exponent with default 7, classed PARAMETER and with no converters, just
            // like the exponent at key 95.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 168,
                Responsibility = "FW",
                Description = "phasecurrentToCountsFactor_denominator",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "PhaseCurrentToCounts Factor Denominator",
                TextGerman = "PhaseCurrentToCounts Factor Denominator",
                HelpTextEnglish = "Denominator of factor to convert effective phase currents in Ampere into internal current measurement values. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                HelpTextGerman = "Denominator of factor to convert effective phase currents in Ampere into internal current measurement values. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 98,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 7
            });

            // Key 99 follows the second exponent.
            nParameterRunningNumber = 99;
            // 8-bit filler with offset +188, default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 188,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 99,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 106 leaves 100 to 105 unused.
            nParameterRunningNumber = 106;
            // SIGNED 8-bit with Min -128 and Max 127, exactly the range of a two's-complement
            // byte, so every value allowed here fits the field. The default is 0, and Unit stays
            // empty.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 159,
                Responsibility = "FW",
                Description = "currentSampleShift",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = -128,
                Max = 127,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "currentSampleShift",
                TextGerman = "currentSampleShift",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks",
                HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks",
                PCOrder = 106,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 107 follows the signed byte.
            nParameterRunningNumber = 107;
            // 8-bit filler with offset +189, default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 189,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 107,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 120 starts the bridge driver entries. The charge and discharge selectors take
            // keys 120 and 121, and their range bits are grouped under key 122.
            nParameterRunningNumber = 120;
            // An 8-bit selector holding 0 to 29, which is 30 choices, with default 1 and
            // converters bound. ComboboxElements is left empty, so this method supplies no choices
            // itself. Only this entry and key 121 set EnableComboboxValueEnter,
            // DisableComboboxShowValue and a ComboboxTextFormat.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 92,
                Responsibility = "EL",
                Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 29,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Bridge Driver Charge Current",
                TextGerman = "Bridge Driver Charge Current",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                PCOrder = 120,
                InputControl = EInputControl.COMBOBOX,
                EnableComboboxValueInput = false,
                EnableComboboxValueEnter = true,
                DisableComboboxShowValue = true,
                ComboboxTextFormat = (value) =>
                {
                    // Removes every occurrence of "Current_" and "mA" from the text: "Current_5mA"
                    // becomes "5", and text containing neither passes through unchanged. ToString
                    // on a string returns the same string. A null text would throw
                    // NullReferenceException at the first Replace.
                    return value.Replace("Current_", "").Replace("mA", "").ToString();
                },
                ComboboxElements = new List<Enum>(),
                Unit = "mA",
                NumericPrecision = 0,
                DefaultValue = 1
            });

            // Key 121 mirrors key 120 for the discharge side.
            nParameterRunningNumber = 121;
            // Same shape as the charge selector: 8 bits, 0 to 29, converters bound and an empty
            // combobox list. It uses offset +94 and default 18. Both defaults, 1 and 18, lie
            // inside 0 to 29.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 94,
                Responsibility = "EL",
                Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 29,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Bridge Driver Discharge Current",
                TextGerman = "Bridge Driver Discharge Current",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                PCOrder = 121,
                InputControl = EInputControl.COMBOBOX,
                EnableComboboxValueInput = false,
                EnableComboboxValueEnter = true,
                DisableComboboxShowValue = true,
                ComboboxTextFormat = (value) =>
                {
                    // The same formatting as at key 120, written as a separate lambda. Changing
                    // one of the two does not change the other.
                    return value.Replace("Current_", "").Replace("mA", "").ToString();
                },
                ComboboxElements = new List<Enum>(),
                Unit = "mA",
                NumericPrecision = 0,
                DefaultValue = 18
            });

            // Child table for the byte holding the two range bits: charge at bit 0 and discharge
            // at bit 1. Bits 2 to 7 of the 8-bit parent have no child entry.
            SortedList<int, SParameterDefinition> lstbdrvIchargeDischargeFullRangeList = new SortedList<int, SParameterDefinition>();
            // Child keys 123 and 124 sit next to the parent's key 122 in value but live in the
            // child list. The outer table still has no 123 or 124, and its next key is 125.
            nParameterRunningNumber = 123;
            // A 1-bit flag holding 0 or 1, with default 0. Per its help text, 0 means half range,
            // so the default halves the current chosen by the selector at key 120. It is
            // FW_PARAMETER with converters.
            lstbdrvIchargeDischargeFullRangeList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 93,
                Responsibility = "EL",
                Description = "bdrvChargeCurrent_bdrvIchargeFullRange",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 0,
                Min = 0,
                Max = 1,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "bdrvIchargeFullRange",
                TextGerman = "bdrvIchargeFullRange",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide",
                HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide",
                PCOrder = 123,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });
            // Key 124 is the second and last child of this byte.
            nParameterRunningNumber = 124;
            // Bit 1, default 0, also FW_PARAMETER with converters. Most other bit fields in this
            // method have no converters; the other exception is the identity word, whose children
            // have none either.
            lstbdrvIchargeDischargeFullRangeList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 95,
                Responsibility = "EL",
                Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 1,
                Min = 0,
                Max = 1,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "bdrvIdischargeFullRange",
                TextGerman = "bdrvIdischargeFullRange",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide",
                HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide",
                PCOrder = 124,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Added after its children because it needs the finished list. Key 122 still places it
            // between 121 and 125, since SortedList orders by key and not by the order of Add
            // calls.
            nParameterRunningNumber = 122;
            // A COMPLEX, FW_PARAMETER entry spanning 8 bits, with offset +162 and empty texts. Its
            // ParameterList is the two-bit child table built just above.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 162,
                Responsibility = "EL",
                Description = "bdrvIchargeDischargeFullRange",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX,
                ParameterList = lstbdrvIchargeDischargeFullRangeList,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "",
                TextGerman = "",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 122,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });
            // Key 125 follows the complex entry at 122. Keys 123 and 124 exist only in the child
            // list.
            nParameterRunningNumber = 125;
            // Max 12.75 is 255 divided by the Multiplier of 20, and 255 is the largest 8-bit
            // unsigned value; changing one without the other breaks that match. This is the only
            // entry with a non-zero Multiplier. Steps of 1/20 = 0.05 need two decimals, which
            // matches NumericPrecision 2. The default is 1 µs.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 96,
                Responsibility = "EL",
                Description = "bdrvDeadTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 12.75m,
                Scaling = 0,
                Multiplier = 20,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Dead Time",
                TextGerman = "Dead Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.",
                HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.",
                PCOrder = 125,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "µs",
                NumericPrecision = 2,
                DefaultValue = 1
            });

            // Key 126 follows the dead time entry.
            nParameterRunningNumber = 126;
            // Limits 0 to 255 ms cover the whole 8-bit unsigned range. The default is 30 ms, and
            // both converters are bound.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 137,
                Responsibility = "EL",
                Description = "chargePumpStartupTimeMs",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 255,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Charge Pump ON Time",
                TextGerman = "Charge Pump ON Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
                HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
                PCOrder = 126,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "ms",
                NumericPrecision = 0,
                DefaultValue = 30
            });

            // Key 130 leaves 127 to 129 unused.
            nParameterRunningNumber = 130;
            // 8-bit filler with offset +184, default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 184,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 130,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Child table of the 16-bit drain-source word. The layout is 1 bit at 0, then 2 at 1,
            // 2 at 3, 2 at 5, 3 at 7, 1 at 10, 1 at 11, 2 at 12 and 2 at 14, which ends exactly at
            // bit 16.
            SortedList<int, SParameterDefinition> lstdrain_source_mon_settingsList = new SortedList<int, SParameterDefinition>();

            // Child keys 148 to 156 follow the parent's outer key 147, in a separate list.
            nParameterRunningNumber = 148;
            // Bit 0, a CHECKBOX with default 0. Every child of this word sets
            // EnableComboboxValueInput to false, even though none of them uses a COMBOBOX.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 139,
                Responsibility = "EL",
                Description = "bdrvDsmonOverrideEnabled",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Bridge Drv Drain-Source Mon",
                TextGerman = "Bridge Drv Drain-Source Mon",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring.",
                HelpTextGerman = "Enable override values for bridge driver drain-source monitoring.",
                PCOrder = 148,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 149 with offset +140. Child keys and ID offsets both rise by 1 through this
            // word.
            nParameterRunningNumber = 149;
            // Bits 1 and 2, holding 0 to 3, with default 0 and shown as a TEXTBOX. Min and Max are
            // both 0, so the 0 to 3 range is set only by Bitcount.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 140,
                Responsibility = "EL",
                Description = "bdrvDsmonHSFilterTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 1,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Drain-Source Mon High Side Filter Time",
                TextGerman = "Drain-Source Mon High Side Filter Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection.",
                HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection.",
                PCOrder = 149,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 150 with offset +141.
            nParameterRunningNumber = 150;
            // Bits 3 and 4, holding 0 to 3, with default 0. It is laid out like the high-side
            // filter field, two bits higher.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 141,
                Responsibility = "EL",
                Description = "bdrvDsmonLSFilterTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 3,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Drain-Source Mon Low Side Filter Time",
                TextGerman = "Drain-Source Mon Low Side Filter Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection.",
                HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection.",
                PCOrder = 150,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 151 with offset +142.
            nParameterRunningNumber = 151;
            // Bits 5 and 6, holding 0 to 3, with default 2.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 142,
                Responsibility = "EL",
                Description = "bdrvDsmonBlankingTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 5,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Drain-Source Mon Blanking Time",
                TextGerman = "Drain-Source Mon Blanking Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection.",
                HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection.",
                PCOrder = 151,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 2
            });

            // Key 152 with offset +143.
            nParameterRunningNumber = 152;
            // Bits 7 to 9: three bits holding 0 to 7, with default 3. It is the widest child of
            // this word.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 143,
                Responsibility = "EL",
                Description = "bdrvDsmonVThresh",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 3,
                Bitoffset = 7,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Drain-Source Mon Voltage Threshold",
                TextGerman = "Drain-Source Mon Voltage Threshold",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection.",
                HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection.",
                PCOrder = 152,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 3
            });

            // Key 153 with offset +144.
            nParameterRunningNumber = 153;
            // Bit 10, a CHECKBOX with default 0.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 144,
                Responsibility = "EL",
                Description = "bdrvCcpOverrideEnabled",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 10,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Cross-Current Protection Override",
                TextGerman = "Cross-Current Protection Override",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver cross-current protection override enable.",
                HelpTextGerman = "Bridge driver cross-current protection override enable.",
                PCOrder = 153,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 154 with offset +145.
            nParameterRunningNumber = 154;
            // Bit 11, a CHECKBOX with default 0. Its value is independent of the override flag at
            // bit 10; no code here links them.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 145,
                Responsibility = "EL",
                Description = "bdrvCcpDisable",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 11,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Disable Cross-Current Protection",
                TextGerman = "Disable Cross-Current Protection",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver cross-current protection disable.",
                HelpTextGerman = "Bridge driver cross-current protection disable.",
                PCOrder = 154,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 155 with offset +146.
            nParameterRunningNumber = 155;
            // Bits 12 and 13, holding 0 to 3, with default 1.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 146,
                Responsibility = "EL",
                Description = "bdrvCcpTimsel",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 12,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Cross-Current Prot Time",
                TextGerman = "Cross-Current Prot Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver cross-current protection time selection.",
                HelpTextGerman = "Bridge driver cross-current protection time selection.",
                PCOrder = 155,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1
            });

            // Key 156 is the last child.
            nParameterRunningNumber = 156;
            // Bits 14 and 15, the top two bits of the 16-bit word, holding 0 to 3, with default 0.
            lstdrain_source_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 147,
                Responsibility = "EL",
                Description = "bdrvCcpTimmul",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 14,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Cross-Current Prot Time Multiplier",
                TextGerman = "Cross-Current Prot Time Multiplier",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection.",
                HelpTextGerman = "Bridge driver cross-current protection time multiplier selection.",
                PCOrder = 156,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 147 is added after the child keys 148 to 156 were used, in a different list. It
            // lands in the outer table between 130 and 169.
            nParameterRunningNumber = 147;
            // A COMPLEX entry spanning 16 bits, the exact sum of its children's widths, with
            // offset +138 and empty texts. It has no converters, and neither do any of its
            // children.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 138,
                Responsibility = "EL",
                Description = "drain_source_mon_settings",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX,
                ParameterList = lstdrain_source_mon_settingsList,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "",
                TextGerman = "",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 147,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 169 leaves 148 to 168 unused in the outer table.
            nParameterRunningNumber = 169;
            // 16 bits with default 12 V and one decimal. Scaling is 10, the only positive Scaling
            // in this method. It is also the only entry with a non-zero Scaling that has no
            // converters bound.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 192,
                Responsibility = "EL",
                Description = "relaySupplyVoltage",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Relay Supply Voltage",
                TextGerman = "Relay Supply Voltage",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Defines the output voltage for the relay supply by adjusting the duty cycle of the RELAY_PWM signal depending on the measured supply voltage VDC.",
                HelpTextGerman = "Defines the output voltage for the relay supply by adjusting the duty cycle of the RELAY_PWM signal depending on the measured supply voltage VDC.",
                PCOrder = 169,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "V",
                NumericPrecision = 1,
                DefaultValue = 12
            });

            // Key 170 follows the 16-bit relay entry.
            nParameterRunningNumber = 170;
            // 16-bit filler with offset +204, the highest offset in this method, and default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 204,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 170,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 171 begins four calibration entries at 171 to 174.
            nParameterRunningNumber = 171;
            // SIGNED 8-bit with default 127, the largest signed byte value. The help text names
            // 127 as a special value that selects default calibration. Min and Max are both 0, and
            // there are no converters.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 169,
                Responsibility = "EL",
                Description = "calibrationValuesVs.offset",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Vs Offset",
                TextGerman = "Vs Offset",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = @"Offset correction of Vs (supply voltage) measurement
                                            If set to 127, Infineon default calibration values from 100TP page are used.",
                HelpTextGerman = @"Offset correction of Vs (supply voltage) measurement
                                            If set to 127, Infineon default calibration values from 100TP page are used.",
                PCOrder = 171,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 127
            });

            // Key 172 with offset +170.
            nParameterRunningNumber = 172;
            // Same shape as the Vs offset: signed byte, default 127, with the same special meaning
            // of 127 given in its help text.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 170,
                Responsibility = "EL",
                Description = "calibrationValuesVs.gain",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Vs Gain",
                TextGerman = "Vs Gain",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = @"Gain correction of Vs (supply voltage) measurement
                                            If set to 127, Infineon default calibration values from 100TP page are used.",
                HelpTextGerman = @"Gain correction of Vs (supply voltage) measurement
                                            If set to 127, Infineon default calibration values from 100TP page are used.",
                PCOrder = 172,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 127
            });

            // Key 173 with offset +171.
            nParameterRunningNumber = 173;
            // SIGNED 16-bit with PC-side limits -32 to 31.9, one decimal, Scaling -10 and both
            // converters bound. The default is 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 171,
                Responsibility = "EL",
                Description = "calibrationValuesVdh.offset",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = -32,
                Max = 31.9m,
                Scaling = -10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Vdh Offset",
                TextGerman = "Vdh Offset",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Offset correction of Vdh voltage measurement.",
                HelpTextGerman = "Offset correction of Vdh voltage measurement.",
                PCOrder = 173,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 1,
                DefaultValue = 0
            });

            // Key 174 with offset +172.
            nParameterRunningNumber = 174;
            // SIGNED 16-bit with limits -2 to 1.99, two decimals, Scaling -14 and converters
            // bound. The default is 1, a factor that leaves a value unchanged when multiplied.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 172,
                Responsibility = "EL",
                Description = "calibrationValuesVdh.gain",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = -2,
                Max = 1.99m,
                Scaling = -14,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Vdh Gain",
                TextGerman = "Vdh Gain",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Gain correction of Vdh (monitoring voltage) measurement.",
                HelpTextGerman = "Gain correction of Vdh (monitoring voltage) measurement.",
                PCOrder = 174,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 2,
                DefaultValue = 1
            });

            // Key 175 follows the Vdh gain.
            nParameterRunningNumber = 175;
            // 16-bit filler with offset +185, default 0.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 185,
                Responsibility = "",
                Description = "Unused/Padding",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Unused/Padding",
                TextGerman = "Unused/Padding",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 175,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Child table of a 32-bit word. The layout is 1 bit at 0, then 1 at 1, 8 at 2, 8 at
            // 10, 2 at 18, 3 at 20, 2 at 23, 3 at 25, 2 at 28 and 2 at 30, which ends exactly at
            // bit 32.
            SortedList<int, SParameterDefinition> lstmcalmeasurementcore_mon_settingsList = new SortedList<int, SParameterDefinition>();

            // Child keys 181 to 190 follow the parent's outer key 180.
            nParameterRunningNumber = 181;
            // Bit 0, a CHECKBOX with default 1, one of two children here that default to on.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 173,
                Responsibility = "EL",
                Description = "calibEnable",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "calibEnable",
                TextGerman = "calibEnable",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel.",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel.",
                PCOrder = 181,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1
            });
            // Key 182 with offset +174.
            nParameterRunningNumber = 182;
            // Bit 1, a CHECKBOX with default 1.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 174,
                Responsibility = "EL",
                Description = "outputFilterSelect",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 1,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "outputFilterSelect",
                TextGerman = "outputFilterSelect",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel.",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel.",
                PCOrder = 182,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1
            });
            // Key 183 with offset +175. Responsibility changes to "EL;FW" for the rest of this
            // word.
            nParameterRunningNumber = 183;
            // Bits 2 to 9 hold an 8-bit register value limited to 24 to 226, with default 71. No
            // converters are set, so the register value is entered directly, as its help text
            // explains.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 175,
                Responsibility = "EL;FW",
                Description = "lowerTriggerLevel",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 2,
                Min = 24,
                Max = 226,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "lowerTriggerLevel",
                TextGerman = "lowerTriggerLevel",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                HelpTextGerman = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                PCOrder = 183,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 71
            });
            // Key 184 with offset +176.
            nParameterRunningNumber = 184;
            // Bits 10 to 17, with the same 24 to 226 limits and default 101. Nothing in this
            // method requires the lower level to stay below this one; the defaults are 71 and 101.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 176,
                Responsibility = "EL;FW",
                Description = "upperTriggerLevel",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 10,
                Min = 24,
                Max = 226,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "upperTriggerLevel",
                TextGerman = "upperTriggerLevel",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                HelpTextGerman = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.",
                PCOrder = 184,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 101
            });
            // Key 185 with offset +177.
            nParameterRunningNumber = 185;
            // Bits 18 and 19, holding 0 to 3, matching the four combobox members one for one. The
            // default is 2.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 177,
                Responsibility = "EL;FW",
                Description = "filterCoefficients",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 18,
                Min = 0,
                Max = 3,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "filterCoefficients",
                TextGerman = "filterCoefficients",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal.",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal.",
                PCOrder = 185,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EFilterCoefficientsWeight.ONE_HALF,
                    EFilterCoefficientsWeight.ONE_QUARTER,
                    EFilterCoefficientsWeight.ONE_EIGHTH,
                    EFilterCoefficientsWeight.ONE_SIXTEENTH
                },
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 2
            });
            // Key 186 with offset +178.
            nParameterRunningNumber = 186;
            // Bits 20 to 22, holding 0 to 7. Following the help text, a value t means 1 << t
            // samples: the default 0 gives 1 sample, 3 gives 8, and the maximum 7 gives 128.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 178,
                Responsibility = "EL;FW",
                Description = "lowerTriggerTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 3,
                Bitoffset = 20,
                Min = 0,
                Max = 7,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "lowerTriggerTime",
                TextGerman = "lowerTriggerTime",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)",
                PCOrder = 186,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });
            // Key 187 with offset +179.
            nParameterRunningNumber = 187;
            // Bits 23 and 24, holding 0 to 3, with four hysteresis choices and default 1.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 179,
                Responsibility = "EL;FW",
                Description = "lowerHysteresis",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 23,
                Min = 0,
                Max = 3,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "lowerHysteresis",
                TextGerman = "lowerHysteresis",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold",
                PCOrder = 187,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EHysteresis.OFF,
                    EHysteresis.FOUR,
                    EHysteresis.EIGHT,
                    EHysteresis.SIXTEEN
                },
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1
            });
            // Key 188 with offset +180.
            nParameterRunningNumber = 188;
            // Bits 25 to 27, holding 0 to 7, with default 0. The same 1 << t sample rule applies
            // as for the lower trigger time, this time for samples above the threshold.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 180,
                Responsibility = "EL;FW",
                Description = "upperTriggerTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 3,
                Bitoffset = 25,
                Min = 0,
                Max = 7,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "upperTriggerTime",
                TextGerman = "upperTriggerTime",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)",
                PCOrder = 188,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });
            // Key 189 with offset +181.
            nParameterRunningNumber = 189;
            // Bits 28 and 29, holding 0 to 3. It uses the same four hysteresis choices and default
            // 1 as the lower hysteresis.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 181,
                Responsibility = "EL;FW",
                Description = "upperHysteresis",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 28,
                Min = 0,
                Max = 3,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "upperHysteresis",
                TextGerman = "upperHysteresis",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold",
                PCOrder = 189,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EHysteresis.OFF,
                    EHysteresis.FOUR,
                    EHysteresis.EIGHT,
                    EHysteresis.SIXTEEN
                },
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1
            });
            // Key 190 is the last child of this word.
            nParameterRunningNumber = 190;
            // Bits 30 and 31. Two bits could hold 0 to 3, but Max is 2 and only three modes are
            // listed, so 3 lies outside the stated limits. The default is 0.
            lstmcalmeasurementcore_mon_settingsList.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 182,
                Responsibility = "EL;FW",
                Description = "measurementMode",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 2,
                Bitoffset = 30,
                Min = 0,
                Max = 2,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "measurementMode",
                TextGerman = "measurementMode",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal",
                HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal",
                PCOrder = 190,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>()
                {
                    EMeasurementMode.UPPER_LOWER_VOLT_LMT,
                    EMeasurementMode.LOWER_VOLT_LIMIT,
                    EMeasurementMode.UPPER_VOLT_LIMIT
                },
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 180 is added after its children, in a different list. It lands in the outer
            // table between 175 and 200.
            nParameterRunningNumber = 180;
            // A COMPLEX entry spanning 32 bits, the sum of its children's widths, with offset +125
            // and empty texts.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 125,
                Responsibility = "EL",
                Description = "mcalmeasurementcore_mon_settings",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX,
                ParameterList = lstmcalmeasurementcore_mon_settingsList,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "",
                TextGerman = "",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                PCOrder = 180,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0
            });

            // Key 200 leaves 181 to 199 unused in the outer table.
            nParameterRunningNumber = 200;
            // 16 bits with limits 0 to 100 V, one decimal, Scaling -10 and converters bound. The
            // default is 29 V.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 120,
                Responsibility = "EL",
                Description = "upperVsLimit",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = -10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Upper VS Limit",
                TextGerman = "Upper VS Limit",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
                HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
                PCOrder = 200,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "V",
                NumericPrecision = 1,
                DefaultValue = 29
            });

            // Key 201 with offset +121.
            nParameterRunningNumber = 201;
            // Same shape as the upper limit, with default 11.5 V written as a decimal literal.
            // Nothing here enforces lower below upper; the defaults 11.5 and 29 are in that order.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 121,
                Responsibility = "EL",
                Description = "lowerVsLimit",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = -10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "Lower VS Limit",
                TextGerman = "Lower VS Limit",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
                HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
                PCOrder = 201,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "V",
                NumericPrecision = 1,
                DefaultValue = 11.5m
            });

            // Key 202 with offset +122.
            nParameterRunningNumber = 202;
            // 16 bits with limits 0 to 10000 ms, well inside 65535, and default 5000. No
            // converters are set.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 122,
                Responsibility = "FW",
                Description = "bootErrorDetectionTimeout",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 10000,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Boot Error Detection Time",
                TextGerman = "Boot Error Detection Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage.",
                HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage.",
                PCOrder = 202,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "ms",
                NumericPrecision = 0,
                DefaultValue = 5000
            });

            // Key 213 starts the FSR entries. Their PCOrder values run 230 to 239 instead of
            // matching their keys.
            nParameterRunningNumber = 213;
            // 16 bits with limits 0 to 64, Scaling -7, four displayed decimals and converters
            // bound. The default is 1.92053, written as a decimal literal.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 194,
                Responsibility = "ME;FW",
                Description = "correctionFactorSeg1",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 64,
                Scaling = -7,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "FSR Segment 1 Correction Fact",
                TextGerman = "FSR Segment 1 Correction Fact",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "FSR approximation linear coefficient (amplification) for segment 1.",
                HelpTextGerman = "FSR approximation linear coefficient (amplification) for segment 1.",
                PCOrder = 230,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 4,
                DefaultValue = 1.92053m
            });

            // Key 214 with offset +195 and PCOrder 231.
            nParameterRunningNumber = 214;
            // Same shape as segment 1, with default 5.3039.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 195,
                Responsibility = "ME;FW",
                Description = "correctionFactorSeg2",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 64,
                Scaling = -7,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "FSR Segment 2 Correction Fact",
                TextGerman = "FSR Segment 2 Correction Fact",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "FSR approximation linear coefficient (amplification) for segment 2.",
                HelpTextGerman = "FSR approximation linear coefficient (amplification) for segment 2.",
                PCOrder = 231,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 4,
                DefaultValue = 5.3039m
            });

            // Key 215 with offset +196 and PCOrder 232.
            nParameterRunningNumber = 215;
            // Same shape as segments 1 and 2, with default 21.5755. The three defaults rise from
            // segment to segment.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 196,
                Responsibility = "ME;FW",
                Description = "correctionFactorSeg3",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 64,
                Scaling = -7,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = this.ScaleToFWFunction_DMDinline5xx,
                ConvertFunctionToPC = this.ScaleToPCFunction_DMDinline5xx,
                TextEnglish = "FSR Segment 3 Correction Fact",
                TextGerman = "FSR Segment 3 Correction Fact",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "FSR approximation linear coefficient (amplification) for segment 3.",
                HelpTextGerman = "FSR approximation linear coefficient (amplification) for segment 3.",
                PCOrder = 232,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 4,
                DefaultValue = 21.5755m
            });

            // Key 219 leaves 216 to 218 unused. PCOrder jumps to 236 in the same way.
            nParameterRunningNumber = 219;
            // A 16-bit count with no limits or converters and default 628. Together with the
            // breakpoint at key 220 (default 662), it splits the counts into three ranges.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 200,
                Responsibility = "ME;FW",
                Description = "breakpointSeg1Seg2",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "FSR Breakpoint Segm1-Segm2",
                TextGerman = "FSR Breakpoint Segm1-Segm2",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "The breakpoint in measured FSR signal (ADC counts) between segment 1 and segment 2.",
                HelpTextGerman = "The breakpoint in measured FSR signal (ADC counts) between segment 1 and segment 2.",
                PCOrder = 236,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "Counts",
                NumericPrecision = 0,
                DefaultValue = 628
            });

            // Key 220 with offset +201.
            nParameterRunningNumber = 220;
            // Default 662 counts. Nothing in this method enforces that this breakpoint stays above
            // the one at key 219.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 201,
                Responsibility = "ME;FW",
                Description = "breakpointSeg2Seg3",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "FSR Breakpoint Segm2-Segm3",
                TextGerman = "FSR Breakpoint Segm2-Segm3",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "The breakpoint in measured FSR signal (ADC counts) between segment 2 and segment 3.",
                HelpTextGerman = "The breakpoint in measured FSR signal (ADC counts) between segment 2 and segment 3.",
                PCOrder = 237,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "Counts",
                NumericPrecision = 0,
                DefaultValue = 662
            });

            // Key 221 with offset +202.
            nParameterRunningNumber = 221;
            // A 16-bit count with default 1013. According to its help text, raw values above it
            // mark a broken or disconnected sensor.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 202,
                Responsibility = "ME;FW",
                Description = "thresholdDisconnectedHigh",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Threshold Disconnected High",
                TextGerman = "Threshold Disconnected High",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Threshold for detecting a broken or disconnected sensor based on the measured FSR signal (ADC counts). An FSR raw value above this threshold implies broken or disconnected sensor.",
                HelpTextGerman = "Threshold for detecting a broken or disconnected sensor based on the measured FSR signal (ADC counts). An FSR raw value above this threshold implies broken or disconnected sensor.",
                PCOrder = 238,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "Counts",
                NumericPrecision = 0,
                DefaultValue = 1013
            });

            // Key 222 is the highest outer key, so this entry is enumerated last.
            nParameterRunningNumber = 222;
            // Default 10 counts. With the high threshold at 1013, raw values from 10 to 1013 are
            // not flagged by either help text's rule. Both breakpoint defaults, 628 and 662, lie
            // inside that band.
            lstParameters.Add(nParameterRunningNumber, new SParameterDefinition()
            {
                ParameterID = iParameterID + 203,
                Responsibility = "ME;FW",
                Description = "thresholdDisconnectedLow",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Threshold Disconnected Low",
                TextGerman = "Threshold Disconnected Low",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Threshold for detecting a broken or disconnected sensor based on the measured FSR signal (ADC counts). An FSR raw value below this threshold implies broken or disconnected sensor.",
                HelpTextGerman = "Threshold for detecting a broken or disconnected sensor based on the measured FSR signal (ADC counts). An FSR raw value below this threshold implies broken or disconnected sensor.",
                PCOrder = 239,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>(),
                EnableComboboxValueInput = false,
                Unit = "Counts",
                NumericPrecision = 0,
                DefaultValue = 10
            });

            // Returns only the outer table: 52 entries, four of them COMPLEX, with 8, 2, 9 and 10
            // children. Nested definitions are reached through their parents' ParameterList.
            return lstParameters;
        }
    }
}
