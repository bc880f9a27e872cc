/*
 * Builds the factory parameter table for the 312 inline variant as one SortedList keyed by display
 * order. Plain entries each describe a single stored value. COMPLEX entries carry their own nested
 * list of BITELEMENT children, packed into one word. Every ParameterID is the caller's
 * iParameterID plus a fixed offset, so a single base places the whole table. Entries that need
 * unit conversion point at the ScaleToFWFunction_DMDinline312 / ScaleToPCFunction_DMDinline312
 * delegate pair, and all others set both delegates to null. The method keeps no state between
 * calls and builds a fresh list each time.
 */
using System;
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
/// Factory Parameter Definitions for DYNAMIC MOTION - INLINE Products (305 / 312)
/// </summary>
public partial class FactoryParameterDMDInline : FactoryParameterDMS
{
    /// <summary>
    /// Builds the factory parameter table for the 312 inline variant. Each entry's key in the
    /// returned list equals its PCOrder, and entries are sorted by that key. Child ParameterIDs are
    /// iParameterID plus a fixed offset. The offsets do not follow key order, so check every offset
    /// already used here before picking a new one. lstBaseParameterFWCalc is always returned empty
    /// by this method.
    /// </summary>
    private SortedList<int, SParameterDefinition> GetParameter_DMDinline312(int iParameterID, out List<int> lstBaseParameterFWCalc)
    {
        // Initialize return values
        lstBaseParameterFWCalc = new();
        // SortedList.Add throws ArgumentException on a duplicate key. Every iIndex below must
        // therefore be distinct, or building the table fails at runtime.
        SortedList<int, SParameterDefinition> oSubParameter = new();
        // iIndex is the key for the next Add and is set again before every entry. Top-level keys
        // run 0, 10, 11, 12 … 44, 90 … 211. The numbers they skip are taken by children in the
        // nested lists: 1..8, 123..124, 148..156 and 181..190. As a result, every PCOrder in the
        // table is distinct, nested or not.
        int iIndex;
        // stSubParameter gets a new object initializer before each Add, so no property set for one
        // entry carries into the next. Properties an initializer leaves out, such as
        // EnableComboboxValueInput on several entries, are simply not set by this method.
        SParameterDefinition stSubParameter;

        // Parameter 00
        SParameterDefinition stParameter = new()
        {
            ParameterID = iParameterID,
            Responsibility = "IE",
            Description = "app_firmware_identity",
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.COMPLEX
        };

        // Parameter 00 [00] : productVariant/productType/firmwareType/productLine [often grouped/packed in firmware_identity]
        SortedList<int, SParameterDefinition> oParameterList = new();
        // The identity word is filled from bit 0 upward with no gaps. The fields take
        // 4+12+8+4+1+1+1+1 = 32 bits, which matches the Bitcount of 32 set on the parent below.
        // Widening any field means shifting every later Bitoffset.
        iIndex = 1;
        // Bits 0..3 hold the variant. Four bits allow values 0..15, so any enum value offered in
        // the combobox must fit that range.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            ComboboxElements = new List<Enum>() { EInternalProductVariant_DynamicMotionInline.STANDARD },
            EnableComboboxValueInput = true,
                        
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 0
        };
        // Key 1 in the nested list equals this child's PCOrder of 1, the same key-equals-PCOrder
        // rule the top-level list follows. A repeated nested key would make this Add throw, just
        // like the top-level Add.
        oParameterList.Add(iIndex, stSubParameter);

        // Bits 4..15 hold the type. Twelve bits allow values 0..4095. The default of 22 is written
        // as a raw number rather than an enum member, so it must stay within those 12 bits.
        iIndex = 2;
        // Like productVariant, this field keeps Min and Max at 0 and has no conversion delegates,
        // so only the 12-bit width bounds it here. EnableComboboxValueInput is true, the opposite
        // of csaGain at key 90, whose inline comment ties false to selection-only input.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            ComboboxElements = new List<Enum>() {
                EInternalProductType.UNKNOWN,
                EInternalProductType.DM_INLINE_LV_GENERIC,
                EInternalProductType.DM_INLINE_LV_SINGLESTAGE,
                EInternalProductType.DM_INLINE_LV_DUALSTAGE,
            },
            EnableComboboxValueInput = true,
                        
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 22
        };
        // Adds productType under key 2. With productVariant taking 4 bits and productType 12, the
        // running bit count inside the identity word is now 16, which is where firmwareType
        // begins.
        oParameterList.Add(iIndex, stSubParameter);

        // Bits 16..23 hold the firmware type, with values 0..255.
        iIndex = 3;
        // The combobox offers six EFWPlatformType members, written fully qualified, while the
        // 8-bit field can hold 256 values. The default of 2 is a raw number, and which member it
        // matches depends on that enum's numeric values.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            ComboboxElements = new List<Enum>() { 
                GarroVik.FlashTool.DataTypes.EFWPlatformType.UNKNOWN,
                GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM, 
                GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_MODULEKIT, 
                GarroVik.FlashTool.DataTypes.EFWPlatformType.HOME_CARE_PLATFORM,
                GarroVik.FlashTool.DataTypes.EFWPlatformType.HOME_MODULEKIT,
                GarroVik.FlashTool.DataTypes.EFWPlatformType.HANDSET_PLATFORM,				
            },
            EnableComboboxValueInput = true,
            
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 2
        };
        // Adds firmwareType under key 3. The running bit count is now 4 + 12 + 8 = 24, the
        // Bitoffset that productLine uses.
        oParameterList.Add(iIndex, stSubParameter);

        // Bits 24..27 hold the product line. Four bits allow values 0..15.
        iIndex = 4;
        // The four EProductLine members fit well within the 16 values a 4-bit field can hold. The
        // default of 1 is again a raw number rather than an enum member.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            ComboboxElements = new List<Enum>() { 
                GarroVik.FlashTool.DataTypes.EProductLine.UNKNOWN,
                GarroVik.FlashTool.DataTypes.EProductLine.OFFICE, 
                GarroVik.FlashTool.DataTypes.EProductLine.HOME_CARE, 
                GarroVik.FlashTool.DataTypes.EProductLine.HANDSET
            },
            EnableComboboxValueInput = true,
            
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 1
        };
        // Adds productLine under key 4. After it the running bit count is 28, which leaves exactly
        // four bits for the one-bit flags that follow.
        oParameterList.Add(iIndex, stSubParameter);

        // Bits 28..31 are four one-bit flags, one for each identity field above, in the same
        // order. Their ParameterIDs (151..154) are offset far from the fields they describe
        // (1..4).
        iIndex = 5;
        // Each flag is a CHECKBOX with an empty ComboboxElements list, Max 0 and default 0, so
        // every identity field starts with its applicable flag cleared. The flags use their
        // Description as display text.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the productVariant flag under key 5. From here the nested keys 5..8 and the bit
        // offsets 28..31 rise together, one step per flag.
        oParameterList.Add(iIndex, stSubParameter);

        // Key 6 and bit 29 both advance by one from the previous flag. Keeping key order equal to
        // bit order means the nested list's sorted order matches the packing order.
        iIndex = 6;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the productType flag under key 6. Its bit 29 describes productType at bits 4..15.
        oParameterList.Add(iIndex, stSubParameter);

        // Key 7 and bit 30 hold the firmwareType flag. Like the other flags it is READ_WRITE with
        // no conversion delegates and no range.
        iIndex = 7;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the firmwareType flag. Three of the four flag bits are now placed.
        oParameterList.Add(iIndex, stSubParameter);

        // The last flag sits at bit 31, the top bit of the 32-bit word, and describes productLine
        // at bits 24..27.
        iIndex = 8;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the last flag. The eight children's Bitcounts now sum to 32, with no overlap and no
        // gap. Shifting each child default to its Bitoffset and adding gives 0 + 22·16 + 2·65536 +
        // 1·16777216 = 16908640, with every flag bit at 0.
        oParameterList.Add(iIndex, stSubParameter);

        // The parent's attributes are set only after all eight bit elements exist, so that
        // ParameterList can point at the finished list. The parent has no text and a PCOrder of 0,
        // so only its children carry display information.
        stParameter.ParameterList = oParameterList;
        // UNSIGNED matters because productLineApplicable occupies bit 31. Read as a signed 32-bit
        // value, a set flag there would make the whole identity word negative.
        stParameter.SignedEn = ESigned.UNSIGNED;
        // This must equal the sum of the child bit counts (32). Otherwise the top bits of
        // productLineApplicable would fall outside the stored word.
        stParameter.Bitcount = 32;
        // Every top-level entry in this table uses Bitoffset 0. Non-zero offsets appear only on
        // BITELEMENT children inside a ParameterList.
        stParameter.Bitoffset = 0;
        // Min and Max are 0 on this parent, as on every COMPLEX entry in the table. Limits, where
        // any exist, sit on the children.
        stParameter.Min = 0m;
        stParameter.Max = 0m;
        stParameter.Scaling = 0;
        stParameter.Multiplier = 0m;
        // READ_WRITE on the parent agrees with all eight children. Contrast the productionInfo
        // words below, which are READ.
        stParameter.ACL = EAccessControls.READ_WRITE;
        // CustomerVisibility is NO_ACCESS here and on every entry and nested child in this table.
        stParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
        // Neither the parent nor any of its children has conversion delegates, so the identity
        // word is built from raw numbers only.
        stParameter.ConvertFunctionToFW = null;
        stParameter.ConvertFunctionToPC = null;
        
        stParameter.TextEnglish = "";
        stParameter.TextGerman = "";
        stParameter.GroupNameEnglish = "";
        stParameter.GroupNameGerman = "";
        stParameter.PCOrder = 0;
        // TEXTBOX is also the input control of the other COMPLEX parents at keys 122, 147 and 180.
        // The children set their own input controls.
        stParameter.InputControl = EInputControl.TEXTBOX;
        // This is an empty list rather than null. Every entry in the table follows that pattern
        // for ComboboxElements, including entries with no combobox.
        stParameter.ComboboxElements = new List<Enum>();
        stParameter.Unit = "";
        stParameter.NumericPrecision = 0;
        stParameter.DefaultValue = 0;

        // Add to (return) list
        oSubParameter.Add(0, stParameter);

        // Parameter 01
        iIndex = 10;
        // This is a plain 32-bit value. The help text allows zero to mean "unused". This table
        // adds no range check because Min and Max are both 0.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds serial under key 10 with ParameterID offset 6. As on every entry in this table, the
        // German texts are copies of the English ones. Keys 1..9 hold nothing at the top level.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 011
        iIndex = 11;
        // This is an 8-bit revision, so values 0..255 are possible. The default is 2.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the 8-bit revision under key 11. Summing Bitcounts in key order, the entries so far
        // take 4 + 4 + 1 = 9 bytes. Its offset 73 sits near billOfMaterialRevision's 77, not near
        // its key neighbours.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 02..05
        iIndex = 12;
        // The 32 bytes of production info are split into eight 32-bit words at keys 12, 16, … 40,
        // stepping by 4. Their ParameterIDs step by 4 as well (7, 11, … 35). Every word is READ
        // only, unlike the surrounding READ_WRITE entries.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the first production word. It is the first READ entry in the table. The help text
        // treats the 32 bytes as one byte stream, while this table carries them as eight separate
        // unsigned words.
        oSubParameter.Add(iIndex, stSubParameter);

        // This is the second 4-byte slice of the production info. The key and the ParameterID
        // offset each advance by 4 from the previous slice.
        iIndex = 16;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds slice 4-7 under key 16. The keys between slices (13..15, 17..19, …) stay empty, so
        // keys here do not count entries.
        oSubParameter.Add(iIndex, stSubParameter);

        // For slice n, counting from 0, the key is 12 + 4n and the ParameterID offset is 7 + 4n.
        // For this third slice, n = 2 gives key 20 and offset 15.
        iIndex = 20;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds slice 8-11. The running total of Bitcounts is now 4 + 4 + 1 + 3 × 4 = 21 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // Slice 12-15 is n = 3: key 12 + 12 = 24 and offset 7 + 12 = 19.
        iIndex = 24;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds slice 12-15. Half of the 32 production bytes are now defined.
        oSubParameter.Add(iIndex, stSubParameter);

        // From this slice on, HelpText is assigned before GroupName in the initializer. For plain
        // property setters that order does not change the result.
        iIndex = 28;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds slice 16-19. Five of the eight slices are now in place.
        oSubParameter.Add(iIndex, stSubParameter);

        // Slice 20-23 is n = 5: key 32 and offset 27.
        iIndex = 32;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        oSubParameter.Add(iIndex, stSubParameter);

        // Slice 24-27 is n = 6: key 36 and offset 31.
        iIndex = 36;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds slice 24-27. Only the 28-31 slice remains.
        oSubParameter.Add(iIndex, stSubParameter);

        // The eighth and last slice is n = 7: key 40 and offset 35. Bytes 28-31 close the 32-byte
        // block.
        iIndex = 40;
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the last production word. The running total of Bitcounts in key order is now 4 + 4
        // + 1 + 8 × 4 = 41 bytes.
        oSubParameter.Add(iIndex, stSubParameter);
        
        // This is an 8-bit filler with an empty Responsibility, kept so that the layout stays
        // contiguous. Removing it would change what follows only if the layout is derived from
        // these entries, so keep it unless the firmware layout changes too.
        iIndex = 41;
        // This filler raises the running total from 41 to 42 bytes, so the 16-bit
        // billOfMaterialRevision starts at an even count. The fillers use ParameterID offsets
        // 183..189, one each, and none sets HelpText.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the filler under key 41. Its Responsibility is an empty string, unlike the IE, EL,
        // FW and combined codes on the real parameters.
        oSubParameter.Add(iIndex, stSubParameter);
        
        // Parameter 044
        iIndex = 44;
        // This is a 16-bit value, so values 0..65535 are possible.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the BOM revision, bringing the running total to 44 bytes. Keys 45..89 stay empty
        // before csaGain.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 11
        iIndex = 90;
        // The allowed gain lies between 10 and 20. ComboboxElements lists only Gain_10 and
        // Gain_20, and EnableComboboxValueInput is false, so only those two items are offered as
        // choices.
        stSubParameter = new()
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
            Min = 10m,
            Max = 20m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
			
            TextEnglish = "Csa Gain",
            TextGerman = "Csa Gain",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = @"Gain for current sense amplifier",
            HelpTextGerman = @"Gain for current sense amplifier",
            PCOrder = 90,	
            InputControl = EInputControl.COMBOBOX,
            EnableComboboxValueInput = false,	// Items from ComboboxElements can be selected by ComboBox only. No manual input allowed.
            ComboboxElements = new List<Enum>() { 
                ECSAGainValue.Gain_10,
                ECSAGainValue.Gain_20,
            },
			
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 20
        };
        // Adds csaGain. It is the first entry with conversion delegates and is classified
        // FW_PARAMETER. Its offset 58 and Description match csaGain in DMDInline200FWParameter,
        // whose IDs are 7100 plus the same offsets. The default 20 equals Max.
        oSubParameter.Add(iIndex, stSubParameter);

        // This is the padding byte after the 8-bit gain and before the 16-bit offset at key 92.
        iIndex = 91;
        // This filler, offset 186, raises the running total from 45 to 46 bytes, so the signed
        // 16-bit initialOffset starts at an even count.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            ComboboxElements = new List<Enum>() { },
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 0
        };
        // Adds the filler under key 91. Its empty collection initializer yields the same empty
        // list as the plain new List<Enum>() the other fillers use.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 12
        iIndex = 92;
        // This is a signed 16-bit value limited to 0..100 %. The default is 40.
        stSubParameter = new()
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
            Min = 0m,
            Max = 100m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
			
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
        };
        // Adds initialOffset with unit %. Offset 60 matches initialOffset in
        // DMDInline200FWParameter, whose summary calls it a percent of the 5 V reference. The
        // conversion delegates turn the percentage into the signed 16-bit value. Running total: 48
        // bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // Scaling is -12 and the displayed precision is 5 decimals, so the stored integer is a
        // scaled fraction of a milliohm, not an integer milliohm. The default is 2 mΩ.
        iIndex = 93;
        // Max 20 with default 2 puts the default at a tenth of the range. The field is UNSIGNED,
        // so Min 0 is also the lowest value the 16-bit field can hold. The conversion delegates
        // take the value from mΩ to the stored integer.
        stSubParameter = new()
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
            Min = 0m,
            Max = 20m,
            Scaling = -12,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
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
            DefaultValue = 2
        };
        // Adds the shunt value, offset 61, which DMDInline200FWParameter also lists under that
        // Description. The running total is now 50 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // The DC-link factor is numerator / 2^denominator. With the defaults this is 444 / 2^12 =
        // 444 / 4096 ≈ 0.1084. The numerator and the exponent at key 95 must be changed together
        // to keep the same factor.
        iIndex = 94;
        // Only the numerator is FW_PARAMETER and carries the conversion delegates. Its exponent at
        // key 95 is a plain PARAMETER without them. The 16-bit width, 0..65535, is the only
        // visible bound on the numerator.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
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
            DefaultValue = 444
        };
        // Adds the numerator with offset 165. Offsets 165..168 go to the two numerator/exponent
        // pairs in key order. Running total: 52 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // This value is an exponent of two, not a divisor. Raising it by 1 halves the factor. The
        // default of 12 gives 4096.
        iIndex = 95;
        // For example, raising the default exponent from 12 to 13 turns 444 / 4096 ≈ 0.1084 into
        // 444 / 8192 ≈ 0.0542.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            DefaultValue = 12
        };
        // Adds the exponent, bringing the running total to 53 bytes. That odd count is raised to
        // 54 by the filler at key 96 before the next 16-bit numerator.
        oSubParameter.Add(iIndex, stSubParameter);

        // This padding byte follows the 8-bit exponent at key 95.
        iIndex = 96;
        // Like the filler at key 91, this one sits between an 8-bit field and a 16-bit one. Its
        // ParameterID offset is 187.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the filler under key 96. The phase-current pair that follows repeats the 16-bit
        // numerator and 8-bit exponent layout of keys 94 and 95.
        oSubParameter.Add(iIndex, stSubParameter);

        // The phase-current factor is numerator / 2^denominator. With the defaults this is 185 /
        // 2^2 = 185 / 4 = 46.25. Change it together with the exponent at key 98.
        iIndex = 97;
        // As with the DC-link pair, only the numerator has the conversion delegates. Raising the
        // exponent from 2 to 3 gives 185 / 8 = 23.125. To keep 46.25 with exponent 3, the
        // numerator would have to become 370.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
            TextEnglish = "PhaseCurrentToCounts Factor Numerator",
            TextGerman = "PhaseCurrentToCounts Factor Numerator",
            HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere.",
            HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere.",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            PCOrder = 97,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 185
        };
        // Adds the numerator with offset 167 under key 97. Running total: 56 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // This is the exponent of two for the phase-current factor. The default of 2 divides by 4.
        iIndex = 98;
        // This exponent, like the one at key 95, has Min and Max 0 and no conversion delegates. An
        // exponent of 0 would make the factor equal to the numerator itself, 185.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = null,
            ConvertFunctionToPC = null,
            
            TextEnglish = "PhaseCurrentToCounts Factor Denominator",
            TextGerman = "PhaseCurrentToCounts Factor Denominator",
            HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
            HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            PCOrder = 98,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 2
        };
        // Adds the exponent with offset 168. Running total: 57 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // This padding byte follows the 8-bit exponent at key 98.
        iIndex = 99;
        // This filler, offset 188, takes the running total from 57 to 58 bytes before the 8-bit
        // currentSampleShift.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the filler under key 99. Keys 100..105 stay empty before currentSampleShift at key
        // 106.
        oSubParameter.Add(iIndex, stSubParameter);

        // The range -128..127 is exactly the signed 8-bit range, so no input can overflow the
        // field. Each step is one 20 MHz clock tick, which is 50 ns. For example, 10 ticks is 0.5
        // µs.
        iIndex = 106;
        // It has no conversion delegates and shows no unit, although the help text counts in clock
        // ticks. At 50 ns per tick, -20 means 20 ticks, or 1 µs, on the negative side of the
        // sampling point.
        stSubParameter = new()
        {
            // Additional Curent Sense
            ParameterID = iParameterID + 159,
            Responsibility = "FW",
            Description = "currentSampleShift",
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,
            ParameterList = null,
            SignedEn = ESigned.SIGNED,
            Bitcount = 8,
            Bitoffset = 0,
            Min = -128m,
            Max = 127m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the shift with offset 159. Running total: 59 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // This padding byte follows the signed 8-bit sample shift.
        iIndex = 107;
        // This filler's offset 189 is the highest ParameterID offset in the table. A new entry
        // needs an offset that no entry here already uses. The filler raises the running total to
        // 60 bytes.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the filler under key 107. Keys 108..119 stay empty before the bridge-driver block
        // at key 120.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 13 (Introduced in bridge driver)
        iIndex = 120;
        // This is a trim selector from 0 to 29, not a current in mA. The shown text removes
        // "Current_" and "mA" from each entry name, so a name such as Current_5mA is displayed as
        // 5. The list is empty here, so its items must come from elsewhere. The actual current is
        // halved when the full-range bit at key 123 is 0.
        stSubParameter = new()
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
            Min = 0m,
            Max = 29m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            TextEnglish = "Bridge Driver Charge Current",
            TextGerman = "Bridge Driver Charge Current",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
            HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
            PCOrder = 120,
            InputControl = EInputControl.COMBOBOX,
            EnableComboboxValueInput = false,
            EnableComboboxValueEnter = true,	// Manual input shoould be possible.
            DisableComboboxShowValue = true,	// No raw values should be shown.
            ComboboxTextFormat = (value) => value.Replace("Current_", "").Replace("mA", "").ToString(),
            ComboboxElements = new List<Enum>(),
            Unit = "mA",
            NumericPrecision = 0,
            DefaultValue = 1
        };
        // DefaultValue 1 is a selector position, not 1 mA, and with the full-range flag at its
        // default of 0 the selected current is halved. Offset 92 matches
        // BaseChargeDischargeCurrent in DMDInline200FWParameter, whose summary names 7193, offset
        // 93, as its range flag; key 123 here uses offset 93.
        oSubParameter.Add(iIndex, stSubParameter);

        // This discharge selector uses the same 0..29 range and display formatting as the charge
        // selector at key 120. It is halved when the full-range bit at key 124 is 0. The default
        // selector is 18.
        iIndex = 121;
        // Offset 94 matches DeenergizationCurrent in DMDInline200FWParameter. That class names
        // 7195 as its range flag, and the same offset 95 is used for key 124 here. The lambda is
        // split over three lines but makes the same two Replace calls as at key 120.
        stSubParameter = new()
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
            Min = 0m,
            Max = 29m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            TextEnglish = "Bridge Driver Discharge Current",
            TextGerman = "Bridge Driver Discharge Current",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
            HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
            PCOrder = 121,
            InputControl = EInputControl.COMBOBOX,
            EnableComboboxValueInput = false,
            EnableComboboxValueEnter = true,    // Manual input shoould be possible.
            DisableComboboxShowValue = true,    // No raw values should be shown.
            ComboboxTextFormat = (value) => value.Replace("Current_", "")
                                                .Replace("mA", "")
                                                .ToString(),
			ComboboxElements = new List<Enum>(),
			Unit = "mA",
            NumericPrecision = 0,
            DefaultValue = 18
        };
        // Adds the discharge selector. After the two selectors the running total is 62 bytes, and
        // the full-range byte that follows takes it to 63.
        oSubParameter.Add(iIndex, stSubParameter);

        // The parent has no conversion delegates, but both BITELEMENT children are FW_PARAMETER
        // entries with the delegates and limits 0..1. That differs from the identity word, whose
        // children have neither.
        iIndex = 122;
        // This is one byte holding two one-bit flags. Bit 0 is for charge and bit 1 is for
        // discharge, and bits 2..7 are unused. Both flags are inverted: 1 means full range (no
        // division) and 0 means half range. Both defaults are 0, so both currents start halved.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 162,
            Responsibility = "EL",
            Description = "bdrvIchargeDischargeFullRange",	
            ParamClassificationEn = EParameterClassification.FW_PARAMETER,
            ParameterTypeEn = EFWParameterType.COMPLEX,			
            
            ParameterList = new()
            {
                {
                    123,
                    new()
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
                        Min = 0m,
                        Max = 1m,
                        Scaling = 0,
                        Multiplier = 0m,
                        ACL = EAccessControls.READ_WRITE,
                        CustomerVisibility = EAccessControls.NO_ACCESS,
                        ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
                        ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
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
                        DefaultValue = 0,
                    }
                },
                {
                    124,
                    new()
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
                        Min = 0m,
                        Max = 1m,
                        Scaling = 0,
                        Multiplier = 0m,
                        ACL = EAccessControls.READ_WRITE,
                        CustomerVisibility = EAccessControls.NO_ACCESS,
                        ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
                        ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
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
                        DefaultValue = 0,
                    }
                },
            },
            
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 8,
            Bitoffset = 0,
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the one-byte flag container with offset 162. With both flags at default 0 the byte
        // is 0. With both set it would be 1 + 2 = 3, bit 0 for charge and bit 1 for discharge.
        oSubParameter.Add(iIndex, stSubParameter);

        // The default of 1 µs becomes 1 × 20 = 20 in the byte. A value between steps, such as 0.52
        // µs, gives 10.4, not a whole number of steps.
        iIndex = 125;
        // The stored byte is the displayed time multiplied by Multiplier 20. For example, 12.75 µs
        // × 20 = 255, the largest 8-bit value, which is why Max is 12.75. One step is 1/20 µs =
        // 0.05 µs, and 2 decimals are shown.
        stSubParameter = new()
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
            Min = 0m,				// 0,00 µs
            Max = 12.75m,			// 12,75 µs
            Scaling = 0, 
            Multiplier = 20m,		// * Factor
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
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
        };            
        // Adds the dead time with offset 96. Running total: 64 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // The charge pump time uses offset 137, the first of the block 137..147 that continues
        // with the drain-source word at key 147. It carries the conversion delegates even though
        // Scaling and Multiplier are 0.
        iIndex = 126;
        // The full 8-bit range of 0..255 ms is allowed. The help text calls this a worst-case wait
        // before the FET driver is used, so a value too low for the board shortens that wait. The
        // default is 30 ms.
        stSubParameter = new()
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
            Min = 0m,
            Max = 255m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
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
        };
        // Adds the charge pump time. Running total: 65 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // This padding byte follows the charge pump time.
        iIndex = 130;
        // This filler, offset 184, takes the running total from 65 to 66 bytes, so the 16-bit
        // drain-source word starts at an even count.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the filler under key 130. Keys 131..146 stay empty.
        oSubParameter.Add(iIndex, stSubParameter);

        // The parent has offset 138, and its children use 139..147 in bit order. Shifting the
        // child defaults into place gives blanking 2 << 5 = 64, threshold 3 << 7 = 384 and CCP
        // time 1 << 12 = 4096, so the word is 64 + 384 + 4096 = 4544.
        iIndex = 147;
        // This is a 16-bit word packed from bit 0 upward: 1+2+2+2+3 bits of drain-source settings,
        // then 1+1+2+2 bits of cross-current settings, 16 bits in total. Two-bit fields hold 0..3
        // and the 3-bit threshold holds 0..7. Min and Max are 0, so this table does not enforce
        // those limits.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 138,            
            Responsibility = "EL",
            Description = "drain_source_mon_settings",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.COMPLEX,			
            
            ParameterList = new()
            {
                // drain_source_mon settings
                {
                    148,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    149,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    150,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    151,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 2,
                    }
                },
                {
                    152,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 3,
                    }
                },
                {
                    153,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    154,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    155,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 1,
                    }
                },
                {
                    156,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
            },
            
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the drain-source word, bringing the running total to 68 bytes. None of its nine
        // children has conversion delegates, and all have Min and Max 0. The two override enables
        // and the CCP disable use CHECKBOX, and the rest use TEXTBOX.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 14 (Introduced in voltage evaluation)
        iIndex = 170;
        // This is a signed 8-bit value, so 127 is the largest storable value. The help text
        // reserves 127 to select the default calibration from the 100TP page, so 127 cannot also
        // be used as a real offset correction.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            PCOrder = 170,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 127
        };
        // 14.1.0 : calibrationValuesVs.offset : %ADC2_CONFIG_CHANNEL1_CVALUE_offset%
        // 14.1.1 : calibrationValuesVs.gain   : %ADC2_CONFIG_CHANNEL1_CVALUE_gain%
        oSubParameter.Add(iIndex, stSubParameter);

        // This is the same rule as the Vs offset above. 127 is both the signed 8-bit maximum and
        // the "use defaults" marker.
        iIndex = 171;
        // Vs gain, like Vs offset at key 170, has no conversion delegates and Min = Max = 0, so
        // only the signed byte bounds it. Both default to 127. Offsets 169 and 170 go to the Vs
        // pair, and 171 and 172 to the Vdh pair.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
            PCOrder = 171,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 127
        };
        // Adds Vs gain. After the two signed bytes the running total is 70, an even count, so the
        // 16-bit Vdh offset follows without a filler.
        oSubParameter.Add(iIndex, stSubParameter);

        // Key 172 is skipped. The Vdh pair differs from the Vs pair in width (16 instead of 8
        // bits), in having conversion delegates and limits, and in having no 127 marker. Its
        // offset defaults to 0.
        iIndex = 173;
        // This is a signed 16-bit value with Scaling -10 and one displayed decimal. The limits
        // -32..31.9 are symmetric except for the top step.
        stSubParameter = new()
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
            Min = -32m,
            Max = 31.9m,
            Scaling = -10,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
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
        };
        // 14.2.0 : calibrationValuesVdh.offset : %ADC2_CONFIG_CHANNEL2_CVALUE_offset%
        // 14.2.1 : calibrationValuesVdh.gain   : %ADC2_CONFIG_CHANNEL2_CVALUE_gain%
        oSubParameter.Add(iIndex, stSubParameter);

        // Vdh gain has offset 172, the last of the four calibration offsets 169..172. Its default
        // of 1 is the only non-zero default of the Vdh pair.
        iIndex = 174;
        // This is a signed 16-bit gain with Scaling -14, limited to -2..1.99. The default is 1,
        // meaning no gain correction. Two decimals are shown, matching the 1.99 limit.
        stSubParameter = new()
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
            Min = -2m,
            Max = 1.99m,
            Scaling = -14,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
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
        };
        // Adds Vdh gain, bringing the running total to 74 bytes. The 16-bit filler at key 175
        // raises it to 76.
        oSubParameter.Add(iIndex, stSubParameter);

        // This is a 16-bit filler that follows the two 16-bit Vdh values.
        iIndex = 175;
        // This 2-byte filler, offset 185, brings the running total to 76, a multiple of 4, so the
        // 32-bit ADC2 word at key 180 starts on a four-byte count. It is the only 16-bit filler in
        // the table.
        stSubParameter = new()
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
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the filler under key 175. Keys 176..179 stay empty.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 15 (Introduced in voltage evaluation)
        iIndex = 180;
        // This is a 32-bit register image for ADC2 channel 1, packed from bit 0:
        // 1+1+8+8+2+3+2+3+2+2 = 32 bits, using all of them. The two trigger levels are raw 8-bit
        // register values (24..226), not volts. Changing a bit width moves every later field.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 125,
            Responsibility = "EL",
            Description = "mcalmeasurementcore_mon_settings",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.COMPLEX,
            ParameterList = new()
            {
                // mcalmeasurementcore_mon_settings
                {
                    181,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 1,
                    }
                },
                {
                    182,
                    new()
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
                        Min = 0m,
                        Max = 0m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 1,
                    }
                },
                {
                    183,
                    new()
                    {
                        ParameterID = iParameterID +175,
                        Responsibility = "EL;FW",
                        Description = "lowerTriggerLevel",		
                        ParamClassificationEn = EParameterClassification.PARAMETER,
                        ParameterTypeEn = EFWParameterType.BITELEMENT,
                        ParameterList = null,
                        SignedEn = ESigned.UNSIGNED,
                        Bitcount = 8,
                        Bitoffset = 2,
                        Min = 24m,
                        Max = 226m,
                        Scaling = 0,
                        Multiplier = 0m,
                        ACL = EAccessControls.READ_WRITE,
                        CustomerVisibility = EAccessControls.NO_ACCESS,
                        ConvertFunctionToFW = null,
                        ConvertFunctionToPC = null,
                        
                        TextEnglish = "lowerTriggerLevel",
                        TextGerman = "lowerTriggerLevel",
                        GroupNameEnglish = "",
                        GroupNameGerman = "",
                        HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. \r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.",
                        HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. \r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.",
                        PCOrder = 183,
                        InputControl = EInputControl.TEXTBOX,
                        ComboboxElements = new List<Enum>(),
                        EnableComboboxValueInput = false,
                        Unit = "",
                        NumericPrecision = 0,
                        DefaultValue = 71,
                    }
                },
                {
                    184,
                    new()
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
                        Min = 24m,
                        Max = 226m,
                        Scaling = 0,
                        Multiplier = 0m,
                        ACL = EAccessControls.READ_WRITE,
                        CustomerVisibility = EAccessControls.NO_ACCESS,
                        ConvertFunctionToFW = null,
                        ConvertFunctionToPC = null,
                        
                        TextEnglish = "upperTriggerLevel",
                        TextGerman = "upperTriggerLevel",
                        GroupNameEnglish = "",
                        GroupNameGerman = "",
                        HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)\r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.",
                        HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)\r\nNote: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.\r\nThat's why the option of directly parameterizing the register value is provided.",
                        PCOrder = 184,
                        InputControl = EInputControl.TEXTBOX,
                        ComboboxElements = new List<Enum>(),
                        EnableComboboxValueInput = false,
                        Unit = "",
                        NumericPrecision = 0,
                        DefaultValue = 101,
                    }
                },
                {
                    185,
                    new()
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
                        Min = 0m,
                        Max = 3m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        ComboboxElements = new List<Enum>() { 
                            EFilterCoefficientsWeight.ONE_HALF, 
                            EFilterCoefficientsWeight.ONE_QUARTER,
                            EFilterCoefficientsWeight.ONE_EIGHTH,
                            EFilterCoefficientsWeight.ONE_SIXTEENTH,
                        },
                        EnableComboboxValueInput = false,
                        Unit = "",
                        NumericPrecision = 0,
                        DefaultValue = 2,
                    }
                },
                {
                    186,
                    new()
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
                        Min = 0m,
                        Max = 7m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    187,
                    new()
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
                        Min = 0m,
                        Max = 3m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN },
                        EnableComboboxValueInput = false,
                        Unit = "",
                        NumericPrecision = 0,
                        DefaultValue = 1,
                    }
                },
                {
                    188,
                    new()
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
                        Min = 0m,
                        Max = 7m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        DefaultValue = 0,
                    }
                },
                {
                    189,
                    new()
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
                        Min = 0m,
                        Max = 3m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN },
                        EnableComboboxValueInput = false,
                        Unit = "",
                        NumericPrecision = 0,
                        DefaultValue = 1,
                    }
                },
                {
                    190,
                    new()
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
                        Min = 0m,
                        Max = 2m,
                        Scaling = 0,
                        Multiplier = 0m,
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
                        ComboboxElements = new List<Enum>() { EMeasurementMode.UPPER_LOWER_VOLT_LMT, EMeasurementMode.LOWER_VOLT_LIMIT, EMeasurementMode.UPPER_VOLT_LIMIT },
                        EnableComboboxValueInput = false,
                        Unit = "",
                        NumericPrecision = 0,
                        DefaultValue = 0,
                    }
                },
            },
            
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 32,
            Bitoffset = 0,
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the ADC2 word with offset 125 and children 173..182, bringing the running total to
        // 80. Eight of the ten children carry limits, and measurementMode's Max of 2 leaves 3 out
        // of range. Shifting each default to its Bitoffset and adding gives 1 + 2 + 71·4 +
        // 101·1024 + 2·2^18 + 2^23 + 2^28 = 277452063.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 20 (was introduced for GH-505. The values belong to the voltage evaluation, but are not)
        // used in voltage evaluation. It was decesit to not extend parameter 12 or 13 from the first version).
        iIndex = 200;
        // This is a 16-bit unsigned voltage with Scaling -10 and one displayed decimal. The
        // default is 29 V. It should stay above lowerVsLimit at key 201. Nothing in this table
        // checks the pair.
        stSubParameter = new()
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
            Min = 0m,
            Max = 100m,
            Scaling = -10,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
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
        };
        // upperVsLimit uses offset 120 and has the conversion delegates, and with one decimal 29 V
        // displays as 29.0. The help text puts Vs about 5 V under Vcc, so the default 29 V
        // corresponds to roughly 34 V of supply.
        oSubParameter.Add(iIndex, stSubParameter);

        // By the same help-text relation of about 5 V, the default Vs of 11.5 V corresponds to
        // roughly 16.5 V of supply.
        iIndex = 201;
        // The default of 11.5 V is the only decimal default in this block. It must remain below
        // upperVsLimit.
        stSubParameter = new()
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
            Min = 0m,
            Max = 100m,
            Scaling = -10,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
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
        };
        // Adds lowerVsLimit with offset 121. Running total: 84 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // The timeout, offset 122, has no conversion delegates. Max 10000 lies well under the
        // 16-bit field's 65535, and the default of 5000 ms is half of Max.
        iIndex = 202;
        // This is a 16-bit value in milliseconds, capped at 10000 (10 s). The default is 5000 ms.
        stSubParameter = new()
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
            Min = 0m,
            Max = 10000m,
            Scaling = 0,
            Multiplier = 0m,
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
        };
        // Adds the timeout, bringing the running total to 86 bytes. The three lock-in terms that
        // follow take offsets 148..150.
        oSubParameter.Add(iIndex, stSubParameter);

        // Parameter 25 (were introduced for GH-1363 and GH-1370. The values belong to the lock-in amplifier evaluation, but were not)
        // used in lock-in amplifier evaluation). It was decesit to not extend parameter 15 from the first version).
        iIndex = 205;
        // This is a signed 16-bit value with Scaling -15, limited to ±0.0015. Per the help text,
        // 0.0 turns the polynomial into a linear one.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 148,
            Responsibility = "FAE;ME",
            Description = "lockInAmpQuadraticCoefficient",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.SIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = -0.0015m,
            Max = 0.0015m,
            Scaling = -15,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
            TextEnglish = "lockInAmpQuadraticCoefficient",
            TextGerman = "lockInAmpQuadraticCoefficient",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.",
			HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.",
            PCOrder = 205,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 4,
            DefaultValue = 0
        };
        // Four decimals are shown, so the limits ±0.0015 allow 31 displayed values, from -0.0015
        // to 0.0015 in steps of 0.0001. Running total: 88 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // The linear coefficient shares the quadratic one's signed 16-bit width and four-decimal
        // display. Its Scaling is -12 against -15, and it covers a range about 4667 times wider
        // (±7 against ±0.0015).
        iIndex = 206;
        // This is a signed 16-bit value with Scaling -12, limited to ±7. The default of 1.0,
        // together with a quadratic term of 0 and a constant of 0, leaves the raw value unchanged.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 149,
            Responsibility = "FAE;ME",
            Description = "lockInAmpLinearCoefficient",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.SIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = -7m,
            Max = 7m,
            Scaling = -12,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = ScaleToFWFunction_DMDinline312,
            ConvertFunctionToPC = ScaleToPCFunction_DMDinline312,
            
            TextEnglish = "lockInAmpLinearCoefficient",
            TextGerman = "lockInAmpLinearCoefficient",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.",
            HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.",
            PCOrder = 206,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 4,
            DefaultValue = 1.0m
        };
        // Adds the linear coefficient. Running total: 90 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // Unlike the two coefficients before it, the constant has no conversion delegates and
        // shows no decimals. It is entered as a whole number within the signed 16-bit range
        // -32768..32767.
        iIndex = 207;
        // This is signed 16-bit with no scaling function and no range check (Min = Max = 0). The
        // default is 0.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 150,
            Responsibility = "FAE;ME",
            Description = "lockInAmpConstant",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.SIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = 0m,
            Max = 0m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = null,
            ConvertFunctionToPC = null,
            
            TextEnglish = "lockInAmpConstant",
            TextGerman = "lockInAmpConstant",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Constant term for quadratic polynomial calculation.",
            HelpTextGerman = "Constant term for quadratic polynomial calculation.",
            PCOrder = 207,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 0
        };
        // Adds the constant with offset 150, bringing the running total to 92. With the defaults
        // 0, 1.0 and 0, a raw value of 1000 gives 0 × 1000² + 1 × 1000 + 0 = 1000.
        oSubParameter.Add(iIndex, stSubParameter);

        // The three broken-sensor limits use offsets 155..157, and the filter factor uses 158.
        // None has conversion delegates, and all four have Responsibility ME;FW.
        iIndex = 208;
        // The limit of 0..32767 is the signed 16-bit maximum, even though the field is unsigned.
        // The default is 29490.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 155,
            Responsibility = "ME;FW",
            Description = "brokenSensorAbsLimit",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = 0m,
            Max = 32767m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = null,
            ConvertFunctionToPC = null,
            
            TextEnglish = "brokenSensorAbsLimit",
            TextGerman = "brokenSensorAbsLimit",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.",
            HelpTextGerman = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.",
            PCOrder = 208,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 29490
        };
        // Adds the absolute limit. Running total: 94 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // Per the help text, this bound is compared with the spread between the smallest and
        // largest raw value. The default of 9830 is exactly one third of the absolute limit's
        // default, 29490.
        iIndex = 209;
        // This has the same 0..32767 range as the absolute limit. The default is 9830.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 156,
            Responsibility = "ME;FW",
            Description = "brokenSensorDeltaLimit",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = 0m,
            Max = 32767m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = null,
            ConvertFunctionToPC = null,
            
            TextEnglish = "brokenSensorDeltaLimit",
            TextGerman = "brokenSensorDeltaLimit",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.",
            HelpTextGerman = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.",
            PCOrder = 209,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 9830
        };
        // Adds the delta limit. Running total: 96 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // This limit applies to the high-pass filtered signal whose filter factor is set at key
        // 211. Its default of 1500 is below both other broken-sensor defaults.
        iIndex = 210;
        // This has the same 0..32767 range. The default is 1500.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 157,
            Responsibility = "ME;FW",
            Description = "brokenSensorHighpassFilterLimit",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 16,
            Bitoffset = 0,
            Min = 0m,
            Max = 32767m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = null,
            ConvertFunctionToPC = null,
            
            TextEnglish = "brokenSensorHighpassFilterLimit",
            TextGerman = "brokenSensorHighpassFilterLimit",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.",
            HelpTextGerman = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.",
            PCOrder = 210,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 1500
        };
        // Adds the high-pass limit. Running total: 98 bytes.
        oSubParameter.Add(iIndex, stSubParameter);

        // The factor is the only 8-bit field among the lock-in and broken-sensor entries. Its
        // default of 1 sits at the bottom of 1..16, and it has no conversion delegates.
        iIndex = 211;
        // This is an 8-bit factor limited to 1..16. A value of 0 is excluded by Min.
        stSubParameter = new()
        {
            ParameterID = iParameterID + 158,
            Responsibility = "ME;FW",
            Description = "brokenSensorHighpassFilterFactor",		
            ParamClassificationEn = EParameterClassification.PARAMETER,
            ParameterTypeEn = EFWParameterType.PARAMETER,			
            ParameterList = null,
            SignedEn = ESigned.UNSIGNED,
            Bitcount = 8,
            Bitoffset = 0,
            Min = 1m,
            Max = 16m,
            Scaling = 0,
            Multiplier = 0m,
            ACL = EAccessControls.READ_WRITE,
            CustomerVisibility = EAccessControls.NO_ACCESS,
            ConvertFunctionToFW = null,
            ConvertFunctionToPC = null,
            
            TextEnglish = "brokenSensorHighpassFilterFactor ",
            TextGerman = "brokenSensorHighpassFilterFactor ",
            GroupNameEnglish = "",
            GroupNameGerman = "",
            HelpTextEnglish = "Filter factor of the 1. order high-pass filter for the broken sensor detection.",
            HelpTextGerman = "Filter factor of the 1. order high-pass filter for the broken sensor detection.",
            PCOrder = 211,
            InputControl = EInputControl.TEXTBOX,
            ComboboxElements = new List<Enum>(),
            EnableComboboxValueInput = false,
            Unit = "",
            NumericPrecision = 0,
            DefaultValue = 1
        };
        // Adds the filter factor as the last entry. Summing Bitcounts in key order gives 99 bytes
        // for the whole table.
        oSubParameter.Add(iIndex, stSubParameter);

        // Returns the top-level list. COMPLEX entries carry their children in ParameterList, so a
        // caller that needs every field must look inside keys 0, 122, 147 and 180.
        return oSubParameter;
    }
}
