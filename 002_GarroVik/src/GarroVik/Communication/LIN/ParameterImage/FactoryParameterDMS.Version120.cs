/*
 * Builds the factory parameter layout for firmware version 1.2.0 and stores it in the class's
 * shared, version-keyed collections. The method first records the image size for 1.2.0. When
 * lazyLoad is true it returns right after that, leaving the parameter stores untouched. Otherwise
 * it fills a SortedList of top-level SParameterDefinition entries, where COMPLEX nodes hold
 * BITELEMENT sub-fields packed into the node's bit width. It then adds enum choices to two
 * combobox entries, gathers ParameterIDs into a duplicate-free calculation list and passes the
 * tree through SetMinMaxDataTypeLimits. Finally it stores a flat form, the tree and the ID list
 * under the version key.
 */
using GarroVik.Communication.Base.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using GarroVik.FlashTool.DataTypes;
using System.Runtime.CompilerServices;


namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// Synchronized makes the runtime take a lock on this instance for the whole call. Two
        /// builds on the same object therefore cannot interleave their writes to
        /// dictFactoryImageSizes and the three version dictionaries written at the end. The lock is
        /// held only while this method runs, so other code touching those collections gets no
        /// protection from it unless it locks the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure120(bool lazyLoad = false)
        {
            #region get base offset for DMS definitions

            // Each ParameterID in this layout is baseOffset plus a small index, for example 7100 +
            // 6 = 7106 for the serial entry. The same sums are written again in the
            // ComboboxElements loop and in lstBaseParameterFWCalc near the end. A change to this
            // value therefore moves the definitions and those later references together and keeps
            // them matching.
            int baseOffset = 7100;

            #endregion

            #region add FW image size

            // One key for all four stores written here: dictFactoryImageSizes just below and the
            // three dictionaries at the end. new Version(1, 2, 0) has Build 0 and Revision -1. It
            // equals only other three-part 1.2.0 versions, not new Version(1, 2, 0, 0), so lookups
            // must use the same three-component form.
            Version currentVersion = new Version(1, 2, 0);
            // The size is registered once per version. If 1.2.0 is already present, the existing
            // entry stays even when C_FACTORY_IMAGE_SIZE would now give a different number, and a
            // repeated call adds nothing. This step comes before the lazyLoad check, so both kinds
            // of call run it.
            if (!dictFactoryImageSizes.ContainsKey(currentVersion))
                dictFactoryImageSizes.Add(currentVersion, C_FACTORY_IMAGE_SIZE);

            #endregion

            #region only add FW image size virtual size -> return!

            // With lazyLoad true the method ends after the size registration. None of the lists
            // below are built, and oParameterSetDefinitionsDict, oParameterSetDefinitions and
            // ParameterBaseFWCalculation keep whatever they held for 1.2.0 before, which may be no
            // entry at all.
            if (lazyLoad == true)
                return;

            #endregion

            #region create new parameter structures

            // Receives the ParameterIDs named in the calculation groups near the end. Each
            // AddRange there filters out IDs already in the list, and a final Distinct pass runs
            // on top. The resulting list is what ParameterBaseFWCalculation gets for 1.2.0.
            var lstBaseParameterFWCalc = new List<int>();
            // Root of the definition tree, keyed by an ordering number that most entries also use
            // as PCOrder. SortedList enumerates in ascending key order whatever the insertion
            // order, and gaps between keys are allowed. A repeated key makes SortedList.Add throw
            // ArgumentException, which ends the build before any of the three version dictionaries
            // is written.
            SortedList<int, SParameterDefinition> lstParameterDefinitionsLevelTop = new SortedList<int, SParameterDefinition>();

            // Sub-fields of the key-50 node: a 15-bit timeout at bit 0 and a 1-bit override flag
            // at bit 15. Together they cover exactly the node's 2 * 8 = 16 bits.
            SortedList<int, SParameterDefinition> lstParameterFWFlashWriteBufferTimeout = new SortedList<int, SParameterDefinition>();
            // Sub-fields of the key-122 node: two 1-bit flags at bits 0 and 1 of its 8-bit field.
            // Bits 2 to 7 of that byte have no child definition.
            SortedList<int, SParameterDefinition> lstParameterFWChargeDischargeCurrentFullOrHalfRange = new SortedList<int, SParameterDefinition>();
            // Sub-fields of the key-127 node: nine fields with widths 1, 2, 2, 2, 3, 1, 1, 2 and
            // 2, each starting where the previous one ends. They add up to the node's 16 bits.
            SortedList<int, SParameterDefinition> lstParameterFWDrainSourceMonSettings1 = new SortedList<int, SParameterDefinition>();

            // Sub-fields of the key-180 node: ten fields with widths 1, 1, 8, 8, 2, 3, 2, 3, 2 and
            // 2. They sum to 32, matching the node's 4 * 8 bits with no gap or overlap.
            SortedList<int, SParameterDefinition> lstParameterMCDC_MON_ChannelSettings = new SortedList<int, SParameterDefinition>();

            #endregion

            #region complete parameters

            #region parameter defintions in this region, handled together (widget, original)

            // Working variable for the entries being built. It first holds the identity node,
            // which is completed property by property below. After that, each later Add reassigns
            // it to the newly created entry.
            SParameterDefinition definition;

            // The identity node for key 0 starts with only its ID, description, classification and
            // COMPLEX type. Its children and remaining properties are assigned further down, and
            // it joins the top list only after all of them are set.
            definition = new SParameterDefinition()
            {
                ParameterID = baseOffset,
                Description = "app_firmware_identity",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX
            };

            #region add product id

            // Sub-fields of the 32-bit identity word, keyed 1 to 5 in bit order. Their
            // Bitoffset/Bitcount pairs are 0/4, 4/12, 16/8, 24/4 and 28/4, which tile bits 0 to 31
            // exactly. Widening one field means shifting every later offset to keep that tiling
            // and the parent's 32-bit total.
            SortedList<int, SParameterDefinition> lstProductID = new SortedList<int, SParameterDefinition>();
            // Lowest 4 bits of the word, so raw values 0 to 15. The combobox lists a single enum
            // member, but EnableComboboxValueInput is true, so other values can also be entered.
            // Min and Max are 0 here, as in most entries; the whole tree later passes through
            // SetMinMaxDataTypeLimits.
            lstProductID.Add(0x0000 + 1, // 0x0001 [2]
                new SParameterDefinition()
                {
                    ParameterID = baseOffset + 1,
                    Description = "productVariant",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Product Variant",
                    TextGerman = "Product Variant",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 1,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EInternalProductVariant_Standard.STANDARD },
                    EnableComboboxValueInput = true,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Twelve bits starting at bit 4, so bits 4 to 15 and raw values 0 to 4095. Five enum
            // members are offered and free input is enabled. The default is given as the plain
            // number 0x0D, which is 13.
            lstProductID.Add(0x0000 + 2, // 0x0002 [2]
                new SParameterDefinition()
                {
                    ParameterID = baseOffset + 2,
                    Description = "productType",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 12,
                    Bitoffset = 4,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Product Type",
                    TextGerman = "Product Type",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 2,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EInternalProductType.UNKNOWN, EInternalProductType.DMS_GENERIC, EInternalProductType.DMS_DMD500, EInternalProductType.DMS_DMD660, EInternalProductType.DMS_DMG90 },
                    EnableComboboxValueInput = true,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x0D
                });
            // Eight bits starting at bit 16, so bits 16 to 23 and raw values 0 to 255. Six
            // platform members are offered, free input is allowed, and the default is the number
            // 2.
            lstProductID.Add(0x0000 + 3, // 0x0003 [2]
                new SParameterDefinition()
                {
                    ParameterID = baseOffset + 3,
                    Description = "firmwareType",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 8,
                    Bitoffset = 16,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Firmware Type",
                    TextGerman = "Firmware Type",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 3,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EFWPlatformType.UNKNOWN, EFWPlatformType.OFFICE_PLATFORM, EFWPlatformType.OFFICE_MODULEKIT, EFWPlatformType.HOME_CARE_PLATFORM, EFWPlatformType.HOME_MODULEKIT, EFWPlatformType.HANDSET_PLATFORM },
                    EnableComboboxValueInput = true,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x02
                });
            // Four bits starting at bit 24, so bits 24 to 27 and raw values 0 to 15. Four
            // product-line members are listed, free input is allowed, and the default is 1.
            lstProductID.Add(0x0000 + 4, // 0x0004 [2]
                new SParameterDefinition()
                {
                    ParameterID = baseOffset + 4,
                    Description = "productLine",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4,
                    Bitoffset = 24,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Product Line",
                    TextGerman = "Product Line",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 4,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EProductLine.UNKNOWN, EProductLine.OFFICE, EProductLine.HOME_CARE, EProductLine.HANDSET },
                    EnableComboboxValueInput = true,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x01
                });
            // Top 4 bits, 28 to 31, which close the 32-bit word. Unlike the four fields before it,
            // this one uses a TEXTBOX with an empty element list and leaves
            // EnableComboboxValueInput unset.
            lstProductID.Add(0x0000 + 5, // 0x0005 [2]
                new SParameterDefinition()
                {
                    ParameterID = baseOffset + 5,
                    Description = "reserved/unused",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4,
                    Bitoffset = 28,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Reserved/Unused",
                    TextGerman = "Reserved/Unused",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 5,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x00
                });

            // Attaches the five sub-fields built above to the identity node, giving it the
            // children that its COMPLEX type refers to.
            definition.ParameterList = lstProductID;

            #endregion

            // Width of the whole identity word: 4 * 8 = 32 bits, unsigned, starting at bit 0. This
            // equals the sum of the five child widths, 4 + 12 + 8 + 4 + 4.
            definition.SignedEn = ESigned.UNSIGNED;
            definition.Bitcount = 4 * 8;
            definition.Bitoffset = 0;
            definition.Min = 0M;
            definition.Max = 0M;
            definition.Scaling = 0;
            definition.Multiplier = 0M;
            // The node is READ_WRITE like its children. Neither the node nor any of its five
            // children sets a converter function.
            definition.ACL = EAccessControls.READ_WRITE;
            definition.CustomerVisibility = EAccessControls.NO_ACCESS;
            definition.ConvertFunctionToFW = null;
            definition.ConvertFunctionToPC = null;
            //
            definition.TextEnglish = "";
            definition.TextGerman = "";
            definition.GroupNameEnglish = "";
            definition.GroupNameGerman = "";
            // PCOrder 0 matches the node's key 0. Most entries below also reuse their SortedList
            // key as PCOrder.
            definition.PCOrder = 0;
            // The node itself has empty texts and a TEXTBOX control with no elements. Labels and
            // combobox lists are set on its children instead.
            definition.InputControl = EInputControl.TEXTBOX;
            definition.ComboboxElements = new List<Enum>() { };
            definition.Unit = "";
            definition.NumericPrecision = 0;
            definition.DefaultValue = 0M;

            // Added only after every property above has been assigned. The stored entry therefore
            // carries the full configuration whether SParameterDefinition behaves as a value type
            // or a reference type.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 0, definition); // 0x0000

            #region add serial number

            // A plain 32-bit unsigned PARAMETER at key 10 with ID 7106, covering raw values 0 to
            // 4294967295, with default 0. The object is built inline and goes straight into the
            // top list. The assignment to definition only reuses the variable.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 10, // 0x000a [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 6, // offset for serial number parameter
                    Description = "serial",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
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
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add hardware revision

            // An 8-bit unsigned value, raw 0 to 255, with default 1. Its ID 7173 sits far from the
            // IDs of its neighbours, so IDs here do not follow key order and are matched by value
            // in the ID lists at the end.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 11, // 0x000b [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 73, // offset for hardware revision parameter
                    Description = "hardwareRevision",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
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
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x01
                });

            #endregion

            #region add production information

            // First of eight 32-bit words at keys 12, 16, 20 and so on up to 40, with IDs stepping
            // by 4 from 7107 to 7135. All eight use ACL READ, and they are the only entries in
            // this layout that are not READ_WRITE.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 12, // 0x000c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 7,
                    Description = "productionInfo_0-3",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_0-3",
                    TextGerman = "ProductionInfo_0-3",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    PCOrder = 12,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Second production word: key 16 is 12 + 4 and ID 7111 is 7107 + 4. The same step of
            // four applies to both numbers across all eight words.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 16, // 0x0010 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 11,
                    Description = "productionInfo_4-7",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_4-7",
                    TextGerman = "ProductionInfo_4-7",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    PCOrder = 16,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Third production word at key 20 with ID 7115. It is READ-only, 32 bits wide and has
            // no converters, exactly like its siblings.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 20, // 0x0014 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 15,
                    Description = "productionInfo_8-11",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_8-11",
                    TextGerman = "ProductionInfo_8-11",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    PCOrder = 20,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Fourth production word at key 24 with ID 7119. Only the key, ID, description, texts
            // and PCOrder differ from the words before it.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 24, // 0x0018 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 19,
                    Description = "productionInfo_12-15",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_12-15",
                    TextGerman = "ProductionInfo_12-15",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    PCOrder = 24,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Fifth production word at key 28 with ID 7123. The help texts come before the group
            // names in this initializer, which changes nothing because object initializers assign
            // by name.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 28, // 0x001c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 23,
                    Description = "productionInfo_16-19",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_16-19",
                    TextGerman = "ProductionInfo_16-19",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 28,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Sixth production word at key 32 with ID 7127. It is a 32-bit unsigned READ entry
            // with default 0.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 32, // 0x0020 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 27,
                    Description = "productionInfo_20-23",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_20-23",
                    TextGerman = "ProductionInfo_20-23",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 32,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Seventh production word at key 36 with ID 7131. It has the same width, access level
            // and defaults as the rest of the series.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 36, // 0x0024 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 31,
                    Description = "productionInfo_24-27",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_24-27",
                    TextGerman = "ProductionInfo_24-27",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 36,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Last production word at key 40 with ID 7135. Keys 12 to 40 in steps of 4 give the
            // eight entries 0-3 through 28-31 named in their descriptions.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 40, // 0x0028 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 35,
                    Description = "productionInfo_28-31",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "ProductionInfo_28-31",
                    TextGerman = "ProductionInfo_28-31",
                    HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 40,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion
            #region padding

            // Padding is modelled as an ordinary 8-bit PARAMETER at key 41 with ID 7178:
            // READ_WRITE, no converters and default 0. Like every padding entry in this method, it
            // keeps the description "Unused/Padding".
            lstParameterDefinitionsLevelTop.Add(0x0000 + 41, // 0x0029 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 78, // offset for id of first padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 41,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add bill of material

            // node
            lstParameterDefinitionsLevelTop.Add(0x0000 + 44, // 0x002c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 77, // 4d
                    Description = "billOfMaterialRevision",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Bill Of Material Rev",
                    TextGerman = "Bill Of Material Rev",
                    HelpTextEnglish = "Bill Of Material (BOM) Number of Product",
                    HelpTextGerman = "Bill Of Material (BOM) Number of Product",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 44,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add flash write automatic DDM flush timeout

            // The low 15 bits of the key-50 node, raw 0 to 32767, with unit ms. The override flag
            // takes bit 15, which is why this field is one bit short of 16. Both children live in
            // lstParameterFWFlashWriteBufferTimeout rather than in the top list.
            lstParameterFWFlashWriteBufferTimeout.Add(0x0000 + 51, // 0x0033 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 75,
                    Description = "AutoFlushTimeout",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 15,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "AutoFlushTimeout",
                    TextGerman = "AutoFlushTimeout",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)",
                    HelpTextGerman = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)",
                    PCOrder = 51,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "ms",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Bit 15 of the 16-bit node, a 0/1 value shown as a CHECKBOX. Together with the 15-bit
            // timeout it fills bits 0 to 15 with nothing left over.
            lstParameterFWFlashWriteBufferTimeout.Add(0x0000 + 52, // 0x0034 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 76,
                    Description = "AutoFlushTimeout Override",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 15,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "AutoFlushTimeout Override",
                    TextGerman = "AutoFlushTimeout Override",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect.",
                    HelpTextGerman = "A boolean flag that must be set in order for the override to take effect.",
                    PCOrder = 52,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            // node
            lstParameterDefinitionsLevelTop.Add(0x0000 + 50, // 0x0032 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 74,
                    Description = "flashWriteAutoFlushTimeout",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.COMPLEX,
                    ParameterList = lstParameterFWFlashWriteBufferTimeout,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "",
                    TextGerman = "",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 50,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region padding

            // Sixteen-bit padding at key 55 with ID 7186, READ_WRITE and default 0. Its width
            // differs from the 8-bit padding at key 41, so padding widths are set case by case.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 55, // 0x0037 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 86, // offset for id of first padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 55,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add factor voltage measurement

            // A 32-bit unsigned value with Scaling -16 and the shared
            // ScaleToFWFunction/ScaleToPCFunction pair, shown with two decimals. The same Scaling
            // of -16 appears on keys 63, 64, 65, 73, 74 and 76. Its ID 7153 appears in three of
            // the calculation groups at the end.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 60, // 0x003c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 53,
                    Description = "dcAcConversionFactor",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "DC/AC Conversion Factor",
                    TextGerman = "DC/AC Conversion Factor",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)",
                    HelpTextGerman = @"Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)",
                    PCOrder = 60,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 2,
                    DefaultValue = 2.82M
                });

            #endregion

            #region add rotor current at brake point (minimum current needed to keep motor turning at constant speed)

            // A signed 16-bit current with Scaling -9 and unit A, default 0.8. Scaling -9 is
            // shared with the other current entries at keys 66, 67 and 77. ID 7179 appears in the
            // first multi-ID calculation group.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 61, // 0x003d [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 79,
                    Description = "minCurrentSlowDrive",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -9,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Min Current Slow Drive",
                    TextGerman = "Min Current Slow Drive",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Current needed to make the motor in the column at least turn without load",
                    HelpTextGerman = @"Current needed to make the motor in the column at least turn without load",
                    PCOrder = 61,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "A",
                    NumericPrecision = 2,
                    DefaultValue = 0.8M
                });

            #endregion

            #region padding

            // Sixteen-bit padding at key 62 with ID 7187. Padding carries no converters, so its
            // Scaling of 0 is never passed to them.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 62, // 0x003e [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 87, // id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 62,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region Motor Constants

            #region factor clamp to coil resistance

            // A 32-bit unsigned factor with Scaling -16 and default 0.667. Its ID 7180 appears in
            // five calculation groups, more than any other ID, so renumbering it touches most of
            // those arrays.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 63, // 0x003f [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 80,
                    Description = "clampToCoilResistanceFactor",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Clamp To Coil Resistance Factor",
                    TextGerman = "Clamp To Coil Resistance Factor",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology",
                    HelpTextGerman = @"Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology",
                    PCOrder = 63,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 2,
                    DefaultValue = 0.667M
                });

            #endregion

            #region motor dc clamp resistance

            lstParameterDefinitionsLevelTop.Add(0x0000 + 64, // 0x0040 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 81,
                    Description = "motorDcClampResistance",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Motor DC Clamp Resistancer",
                    TextGerman = "Motor DC Clamp Resistancer",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"DC Resistance measured between two motor clamps",
                    HelpTextGerman = @"DC Resistance measured between two motor clamps",
                    PCOrder = 64,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "\u2126",
                    NumericPrecision = 2,
                    DefaultValue = 0.65M
                });

            #endregion

            #region motor ac clamp resistance

            // The AC counterpart of key 64, with the same 32-bit unsigned layout, Scaling -16 and
            // Ohm unit, and default 0.5. ID 7182 appears in two calculation groups.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 65, // 0x0041 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 82,
                    Description = "motorAcClampResistance",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Motor AC Clamp Resistancer",
                    TextGerman = "Motor AC Clamp Resistancer",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )",
                    HelpTextGerman = @"Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )",
                    PCOrder = 65,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "\u2126",
                    NumericPrecision = 2,
                    DefaultValue = 0.5M
                });

            #endregion

            #region add rotor current for max acceleration

            // A signed 16-bit current with Scaling -9 and default 1.2 A. ID 7151 appears in one
            // calculation group, alongside 7153, 7180 and 7182.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 66, // 0x0042 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 51,
                    Description = "currentForMaxAcceleration",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -9,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Current for Max Acceleration",
                    TextGerman = "Current for Max Acceleration",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 66,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "A",
                    NumericPrecision = 2,
                    DefaultValue = 1.2M
                });

            #endregion

            #region add additional current for start driving

            // A signed 16-bit current with Scaling -9 and default 0.5 A. ID 7183 appears in one
            // calculation group, alongside 7153, 7180 and 7181.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 67, // 0x0043 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 83,
                    Description = "additionalCurrentForStartDriving",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -9,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Additional Current for Start Driving",
                    TextGerman = "Additional Current for Start Driving",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 67,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "A",
                    NumericPrecision = 2,
                    DefaultValue = 0.5M
                });

            #endregion

            #region add inner motor voltage

            // An unsigned 16-bit voltage with Scaling -10 and default 17.5 V. Its ID 7147 forms a
            // two-ID calculation group with 7139, the speed entry at key 69 that its help text
            // refers to.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 68, // 0x0044 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 47,
                    Description = "innerMotorVoltageTipTip",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -10,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Inner Motor Voltage TipTip",
                    TextGerman = "Inner Motor Voltage TipTip",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.",
                    HelpTextGerman = @"Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.",
                    PCOrder = 68,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "V",
                    NumericPrecision = 2,
                    DefaultValue = 17.5M
                });

            #endregion

            #region add inner motor voltage

            // A signed 16-bit speed with Scaling -6 and default 93 Rev/s. ID 7139 is the partner
            // of 7147 in the calculation group at the end. The region name above is the same as
            // for key 68.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 69, // 0x0045 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 39,
                    Description = "innerMotorVoltageSpeed",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -6,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Inner Motor VoltageSpeed",
                    TextGerman = "Inner Motor VoltageSpeed",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Rotor frequence where //Inner Motor Voltage TipTip// was determined.",
                    HelpTextGerman = @"Rotor frequence where //Inner Motor Voltage TipTip// was determined.",
                    PCOrder = 69,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "Rev/s",
                    NumericPrecision = 2,
                    DefaultValue = 93M
                });

            #endregion

            #region add max motor speed

            // A signed 16-bit speed with the same Scaling -6 as key 69, default 103 Rev/s. ID 7199
            // appears in none of the calculation groups.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 70, // 0x0046 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 99,
                    Description = "maxAllowedMotorSpeed",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -6,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Max Motor Speed",
                    TextGerman = "Max Motor Speed",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Maximum allowed rotor frequency",
                    HelpTextGerman = @"Maximum allowed rotor frequency",
                    PCOrder = 70,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "Rev/s",
                    NumericPrecision = 2,
                    DefaultValue = 103M
                });

            #endregion

            #region add motor voltage min

            // First of six FW_PARAMETER entries at keys 71 and 73 to 77; key 78 returns to
            // PARAMETER. None of these six IDs (7142, 7184, 7185, 7149, 7148, 7152) appears in
            // lstBaseParameterFWCalc. This one is an unsigned 16-bit voltage with Scaling -10.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 71, // 0x0047 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 42,
                    Description = "voltageMin",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -10,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Voltage Min",
                    TextGerman = "Voltage Min",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Minimum Voltage used to start turning the motor.",
                    HelpTextGerman = @"Minimum Voltage used to start turning the motor.",
                    PCOrder = 71,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "V",
                    NumericPrecision = 2,
                    DefaultValue = 0.98249M
                });

            #endregion

            #region motor coil resistances

            // A 32-bit unsigned FW_PARAMETER resistance with Scaling -16 and default 0.4355. It
            // uses the Ohm unit and two displayed decimals, like the clamp resistances at keys 64
            // and 65.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 73, // 0x0049 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 84,
                    Description = "motorDcCoilResistance",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Motor DC Coil Resistance",
                    TextGerman = "Motor DC Coil Resistance",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Calculated DC Resistance",
                    HelpTextGerman = "Calculated DC Resistance",
                    PCOrder = 73,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "\u2126",
                    NumericPrecision = 2,
                    DefaultValue = 0.4355M
                });
            // The AC counterpart of key 73, with the same 32-bit unsigned layout and Scaling -16,
            // default 0.335. Its ID 7185 is one above that of the DC entry.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 74, // 0x004a [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 85,
                    Description = "motorAcCoilResistance",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Motor AC Coil Resistance",
                    TextGerman = "Motor AC Coil Resistance",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Calculated AC Resistance",
                    HelpTextGerman = "Calculated AC Resistance",
                    PCOrder = 74,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "\u2126",
                    NumericPrecision = 2,
                    DefaultValue = 0.335M
                });

            #endregion

            #region add voltage required for acceleration

            // An unsigned 16-bit FW_PARAMETER voltage with Scaling -10, the same scaling as
            // voltageMin at key 71, default 1.8817 V.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 75, // 0x004b [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 49,
                    Description = "voltageRequiredForAcceleration",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -10,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Voltage Required For Acceleration",
                    TextGerman = "Voltage Required For Acceleration",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Voltage used for acceleration of actuator",
                    HelpTextGerman = @"Voltage used for acceleration of actuator",
                    PCOrder = 75,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "V",
                    NumericPrecision = 2,
                    DefaultValue = 1.8817M
                });

            #endregion

            #region add voltage motor constant

            // An unsigned 16-bit value with Scaling -16. NumericPrecision 5 is higher than on the
            // entries around it, so the display keeps all five decimals of the default 0.18817.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 76, // 0x004c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 48,
                    Description = "motorVoltageConstant",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -16,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Motor Voltage Constant",
                    TextGerman = "Motor Voltage Constant",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Motor voltage constant",
                    HelpTextGerman = @"Motor voltage constant",
                    PCOrder = 76,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "Vs/Rev",
                    NumericPrecision = 5,
                    DefaultValue = 0.18817M
                });

            #endregion

            #region add starting current

            // A signed 16-bit current with Scaling -9 and default 0.614 A. It is the last of the
            // six FW_PARAMETER entries in this block.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 77, // 0x004d [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 52,
                    Description = "startingCurrent",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -9,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Starting Current",
                    TextGerman = "Starting Current",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Voltage used for acceleration of actuator",
                    HelpTextGerman = @"Voltage used for acceleration of actuator",
                    PCOrder = 77,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "A",
                    NumericPrecision = 2,
                    DefaultValue = 0.614M
                });

            #endregion

            #region add lower speed limit

            // A signed 16-bit speed with Scaling -6 and default 30 Rev/s. Its TextEnglish differs
            // from its Description, so UI label and internal name do not match by text.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 78, // 0x004e [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 45,
                    Description = "lowerSpeedLimitForVoltageCalculation",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = -6,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Speed Limit For Constant PWM",
                    TextGerman = "Speed Limit For Constant PWM",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.",
                    HelpTextGerman = @"By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.",
                    PCOrder = 78,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "Rev/s",
                    NumericPrecision = 2,
                    DefaultValue = 30M
                });

            #endregion

            #region add maximum acceleration

            // One of the few entries here with explicit non-zero limits, Min 0.2 and Max 512. It
            // is a signed 16-bit value with Scaling -6, three displayed decimals and default
            // 0.625.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 79, // 0x004f [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 56,
                    Description = "maxAcceleration",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0.2M,
                    Max = 512.0M,
                    Scaling = -6,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Max Acceleration",
                    TextGerman = "Max Acceleration",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).",
                    HelpTextGerman = @"Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).",
                    PCOrder = 79,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "Rev/s*ms",
                    NumericPrecision = 3,
                    DefaultValue = 0.625M
                });

            #endregion

            #region padding

            // Sixteen-bit padding at key 82 with ID 7224, closing the motor-constant block before
            // key 90.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 82, // 0x0052 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 124, // id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 82,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #endregion

            #region CSA parameter

            #region add csa gain

            // An 8-bit FW_PARAMETER shown as a COMBOBOX with only two members. Free input is
            // disabled, so values outside that list cannot be typed. Min 10 and Max 20 match the
            // two choices, and the default is 20. ID 7158 appears in four calculation groups.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 90, // 0x005a [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 58,
                    Description = "csaGain",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 10.0M,
                    Max = 20.0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Csa Gain",
                    TextGerman = "Csa Gain",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Gain for current sense amplifier",
                    HelpTextGerman = @"Gain for current sense amplifier",
                    PCOrder = 90,
                    InputControl = EInputControl.COMBOBOX,
                    EnableComboboxValueInput = false,
                    ComboboxElements = new List<Enum>() {
                         ECSAGainValue.Gain_10,
                         ECSAGainValue.Gain_20,
                    },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 20M
                });

            #endregion

            #region padding

            // Eight-bit padding at key 91 with ID 7159, following the one-byte gain entry at key
            // 90.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 91, // 0x005b [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 59, // offset id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 91,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add initial offset

            lstParameterDefinitionsLevelTop.Add(0x0000 + 92, // 0x005c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 60,
                    Description = "initialOffset",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 100.0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Initial Offset",
                    TextGerman = "Initial Offset",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Initial offset value of current sense amplifier.",
                    HelpTextGerman = @"Initial offset value of current sense amplifier.",
                    PCOrder = 92,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "\u0025",
                    NumericPrecision = 0,
                    DefaultValue = 40M
                });

            #endregion

            #region add shunt value calibration

            // An unsigned 16-bit value with Scaling -12, limits 0 to 20 and unit m plus the Ohm
            // sign, shown with five decimals. Its ID 7161 appears in five calculation groups, four
            // of them together with 7158.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 93, // 0x005d [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 61,
                    Description = "shuntValueCalibration",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0.0M,
                    Max = 20M,
                    Scaling = -12,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Shunt Value Calibration",
                    TextGerman = "Shunt Value Calibration",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",
                    HelpTextGerman = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",
                    PCOrder = 93,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "m\u2126",
                    NumericPrecision = 5,
                    DefaultValue = 3.5M
                });

            #endregion

            #region add factor IDc//numerator & denominator

            // A 16-bit FW_PARAMETER numerator with converters but Scaling 0. Following the
            // denominator's help text, the default pair 292 over 2^13 = 8192 gives a factor of
            // about 0.0356.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 94, // 0x005e [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 62,
                    Description = "factorIDc_numerator",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "FactorIDc Numerator",
                    TextGerman = "FactorIDc Numerator",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to DC link current.",
                    HelpTextGerman = @"Numerator of factor to transform internal current measurement values to DC link current.",
                    PCOrder = 94,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 292M
                });
            // An 8-bit PARAMETER with no converters that stores the exponent, not the denominator
            // itself: the default 13 stands for 2^13. ID 7163 is grouped with 7158 and 7161 in the
            // calculation list.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 95, // 0x005f [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 63,
                    Description = "factorIDc_denominator",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "FactorIDc Denominator",
                    TextGerman = "FactorIDc Denominator",
                    HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    HelpTextGerman = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 95,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 13M
                });

            #endregion

            #region padding

            // Eight-bit padding at key 96 with ID 7164, between the factorIDc pair and the next
            // numerator.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 96, // 0x060 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 64, // id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 96,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add factor numerator & denominator

            // A 16-bit FW_PARAMETER numerator, default 285. With the exponent 3 at key 98, the
            // factor is 285 / 2^3 = 285 / 8 = 35.625.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 97, // 0x061 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 65,
                    Description = "factor_numerator",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Factor Numerator",
                    TextGerman = "Factor Numerator",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.",
                    HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.",
                    PCOrder = 97,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 285M
                });
            // An 8-bit exponent with no converters, default 3, meaning a denominator of 8. ID 7166
            // joins 7158 and 7161 in one calculation group.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 98, // 0x0062 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 66,
                    Description = "factor_denominator",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Factor Denominator",
                    TextGerman = "Factor Denominator",
                    HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 98,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 3M
                });

            #endregion

            #region padding

            // Eight-bit padding at key 99 with ID 7167.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 99, // 0x063 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 67, // offset id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 99,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add factor1 numerator & denominator

            // A 16-bit FW_PARAMETER numerator, default 4464. With the exponent 6 at key 101, the
            // factor is 4464 / 64 = 69.75.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 100, // 0x064 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 68,
                    Description = "factor1_numerator",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Factor1 Numerator",
                    TextGerman = "Factor1 Numerator",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",
                    HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",
                    PCOrder = 100,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 4464M
                });
            // An 8-bit exponent with no converters, default 6, meaning a denominator of 64. ID
            // 7169 joins 7158 and 7161 in one calculation group.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 101, // 0x065 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 69,
                    Description = "factor1_denominator",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Factor1 Denominator",
                    TextGerman = "Factor1 Denominator",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    PCOrder = 101,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 6M
                });

            #endregion

            #region padding

            // Eight-bit padding at key 102 with ID 7170.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 102, // 0x066 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 70, // offset id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 102,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add factor2 numerator & denominator

            // A 16-bit FW_PARAMETER numerator, default 1578. With the exponent 5 at key 104, the
            // factor is 1578 / 32 = 49.3125.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 103, // 0x067 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 71,
                    Description = "factor2_numerator",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Factor2 Numerator",
                    TextGerman = "Factor2 Numerator",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",
                    HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",
                    PCOrder = 103,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1578M
                });
            // An 8-bit exponent with no converters, default 5, meaning a denominator of 32. ID
            // 7172 is the last ID added to the calculation list by a three-ID group.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 104, // 0x068 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 72,
                    Description = "factor2_denominator",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Factor2 Denominator",
                    TextGerman = "Factor2 Denominator",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                    PCOrder = 104,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 5M
                });

            #endregion

            #region padding

            // Eight-bit padding at key 105 with ID 7190. It is followed by a gap in the keys up to
            // 110.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 105, // 0x069 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 90, // id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 105,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add number of pole pairs

            // An 8-bit count with no converters, default 2. Min 1 excludes zero, and Max 255 is
            // the largest value an unsigned byte can hold.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 110, // 0x006e [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 91,
                    Description = "numberOfPolePairs",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 1M,
                    Max = 255M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Number Of Pole Pairs",
                    TextGerman = "Number Of Pole Pairs",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Number of pole pairs of rotor of the motor.",
                    HelpTextGerman = @"Number of pole pairs of rotor of the motor.",
                    PCOrder = 110,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 2M
                });

            #endregion

            #endregion

            #region FW Drv parameter

            #region add charge & discharge current for bridge driver

            // An 8-bit selector limited to 0 to 60 - 1 = 59. Its element list starts empty and is
            // filled with every EChargeDischargeCurrent member by the loop after the tree is
            // built. ComboboxTextFormat strips "Current_" and "mA" and turns "_" into the current
            // culture's decimal separator, so a name like Current_12_5mA would show as 12.5 under
            // an English culture. ID 7192 starts the calculation list.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 120, // 0x0078 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 92,
                    Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0,
                    Max = 60 - 1,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Bridge Driver Charge Current",
                    TextGerman = "Bridge Driver Charge Current",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                    HelpTextGerman = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                    PCOrder = 120,
                    InputControl = EInputControl.COMBOBOX,
                    EnableComboboxValueInput = false,
                    EnableComboboxValueEnter = true,
                    DisableComboboxShowValue = true,
                    ComboboxTextFormat = (value) => value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator),
                    ComboboxElements = new List<Enum>() { },
                    Unit = "mA",
                    NumericPrecision = 0,
                    DefaultValue = 25
                });
            // The discharge counterpart of key 120, with the same 0-to-59 range, combobox options,
            // text formatting and default 25. Its element list is also filled by the loop at the
            // end, which checks for ID 7194.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 121, // 0x0079 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 94,
                    Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0,
                    Max = 60 - 1,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Bridge Driver Discharge Current",
                    TextGerman = "Bridge Driver Discharge Current",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                    HelpTextGerman = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                    PCOrder = 122,
                    InputControl = EInputControl.COMBOBOX,
                    EnableComboboxValueInput = false,
                    EnableComboboxValueEnter = true,
                    DisableComboboxShowValue = true,
                    ComboboxTextFormat = (value) => value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator),
                    ComboboxElements = new List<Enum>() { },
                    Unit = "mA",
                    NumericPrecision = 0,
                    DefaultValue = 25
                });

            // Bit 0 of the byte at key 122, a FW_PARAMETER BITELEMENT limited to 0 to 1. It goes
            // into lstParameterFWChargeDischargeCurrentFullOrHalfRange under key 123, so that key
            // lives in the child list and not the top list.
            lstParameterFWChargeDischargeCurrentFullOrHalfRange.Add(0x0000 + 123, // 0x007b [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 93,
                    Description = "bdrvChargeCurrent_bdrvIchargeFullRange",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 1M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "bdrvIchargeFullRange",
                    TextGerman = "bdrvIchargeFullRange",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "",
                    HelpTextGerman = "",
                    PCOrder = 123,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Bit 1 of the same byte, limited to 0 to 1. Its child-list key 124 is separate from
            // the top-level key 124 space, because the two lists are distinct SortedLists.
            lstParameterFWChargeDischargeCurrentFullOrHalfRange.Add(0x0000 + 124, // 0x007c [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 95,
                    Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 1,
                    Min = 0M,
                    Max = 1M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "bdrvIdischargeFullRange",
                    TextGerman = "bdrvIdischargeFullRange",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "",
                    HelpTextGerman = "",
                    PCOrder = 124,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            // A COMPLEX FW_PARAMETER byte that carries the two full-range flags. Its ID 7262 is
            // the highest in this layout. The node's converters are null, while its two children
            // have them set.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 122, // 0x007a [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 162,
                    Description = "bdrvIchargeDischargeFullRange",
                    ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                    ParameterTypeEn = EFWParameterType.COMPLEX,
                    ParameterList = lstParameterFWChargeDischargeCurrentFullOrHalfRange,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "",
                    TextGerman = "",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 122,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add dead time for bridge driver

            // An 8-bit value with Multiplier 10, shown with one decimal. Max is 255 * 0.1 = 25.5,
            // so Max times the Multiplier equals 255, the top of an unsigned byte. The default 3.6
            // multiplied by 10 gives 36.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 125, // 0x007d [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 96,
                    Description = "bdrvDeadTime",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0.0M,
                    Max = 255M * 0.1M,
                    Scaling = 0,
                    Multiplier = 10,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Dead Time",
                    TextGerman = "Dead Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.",
                    HelpTextGerman = @"Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.",
                    PCOrder = 125,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "0.5\u00B5s",
                    NumericPrecision = 1,
                    DefaultValue = 3.6M
                });

            #endregion

            #region add charge pump startup on time

            // An 8-bit value limited to 0 to 255 ms, default 30. It has converters with Scaling 0.
            // Its ID 7237 is far above the neighbouring IDs.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 126, // 0x007e [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 137,
                    Description = "chargePumpStartupTimeMs",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0,
                    Max = 255,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Charge Pump ON Time",
                    TextGerman = "Charge Pump ON Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) " +
                        "that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  " +
                        "This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
                    HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) " +
                        "that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  " +
                        "This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
                    PCOrder = 126,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "ms",
                    NumericPrecision = 0,
                    DefaultValue = 30
                });

            #endregion

            #region add drainSourceMonParameters

            // Bit 0 of the 16-bit node at key 127, shown as a CHECKBOX with default 0. It is the
            // first of nine BITELEMENT children in lstParameterFWDrainSourceMonSettings1.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 128, // 0x0080 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 139,
                    Description = "bdrvDsmonOverrideEnabled",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Bridge Drv Drain-Source Mon",
                    TextGerman = "Bridge Drv Drain-Source Mon",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring.",
                    HelpTextGerman = "Enable override values for bridge driver drain-source monitoring.",
                    PCOrder = 128,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Two bits at offset 1, so bits 1 and 2 and raw values 0 to 3, entered in a TEXTBOX.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 129, // 0x0081 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 140,
                    Description = "bdrvDsmonHSFilterTime",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 1,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Drain-Source Mon High Side Filter Time",
                    TextGerman = "Drain-Source Mon High Side Filter Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver drain-source monitoring high side filter time selection.",
                    HelpTextGerman = @"Bridge driver drain-source monitoring high side filter time selection.",
                    PCOrder = 129,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Two bits at offset 3, so bits 3 and 4 and raw values 0 to 3. It starts where the
            // high-side filter field ends.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 130, // 0x0082 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 141,
                    Description = "bdrvDsmonLSFilterTime",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 3,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Drain-Source Mon Low Side Filter Time",
                    TextGerman = "Drain-Source Mon Low Side Filter Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver drain-source monitoring low side filter time selection.",
                    HelpTextGerman = @"Bridge driver drain-source monitoring low side filter time selection.",
                    PCOrder = 130,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Two bits at offset 5, so bits 5 and 6 and raw values 0 to 3.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 131, // 0x0083 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 142,
                    Description = "bdrvDsmonBlankingTime",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 5,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Drain-Source Mon Blanking Time",
                    TextGerman = "Drain-Source Mon Blanking Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver drain-source monitoring blanking time selection.",
                    HelpTextGerman = @"Bridge driver drain-source monitoring blanking time selection.",
                    PCOrder = 131,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Three bits at offset 7, so bits 7 to 9 and raw values 0 to 7. It is the only
            // three-bit field in this node.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 132, // 0x0084 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 143,
                    Description = "bdrvDsmonVThresh",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 3,
                    Bitoffset = 7,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Drain-Source Mon Voltage Threshold",
                    TextGerman = "Drain-Source Mon Voltage Threshold",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver drain-source monitoring voltage threshold selection.",
                    HelpTextGerman = @"Bridge driver drain-source monitoring voltage threshold selection.",
                    PCOrder = 132,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Bit 10, shown as a CHECKBOX with default 0. It is the first of the four
            // cross-current fields that fill the upper bits of the word.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 133, // 0x0085 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 144,
                    Description = "bdrvCcpOverrideEnabled",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 10,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Cross-Current Protection Override",
                    TextGerman = "Cross-Current Protection Override",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver cross-current protection override enable.",
                    HelpTextGerman = @"Bridge driver cross-current protection override enable.",
                    PCOrder = 133,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Bit 11, shown as a CHECKBOX with default 0.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 134, // 0x0086 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 145,
                    Description = "bdrvCcpDisable",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 11,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Disable Cross-Current Protection",
                    TextGerman = "Disable Cross-Current Protection",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver cross-current protection disable.",
                    HelpTextGerman = @"Bridge driver cross-current protection disable.",
                    PCOrder = 134,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Two bits at offset 12, so bits 12 and 13 and raw values 0 to 3.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 135, // 0x0087 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 146,
                    Description = "bdrvCcpTimsel",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 12,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Cross-Current Prot Time",
                    TextGerman = "Cross-Current Prot Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver cross-current protection time selection.",
                    HelpTextGerman = @"Bridge driver cross-current protection time selection.",
                    PCOrder = 135,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });
            // Two bits at offset 14, so bits 14 and 15. This closes the 16-bit word exactly: 14 +
            // 2 = 16.
            lstParameterFWDrainSourceMonSettings1.Add(0x0000 + 136, // 0x0088 [2]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 147,
                    Description = "bdrvCcpTimmul",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 14,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Cross-Current Prot Time Multiplier",
                    TextGerman = "Cross-Current Prot Time Multiplier",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bridge driver cross-current protection time multiplier selection.",
                    HelpTextGerman = @"Bridge driver cross-current protection time multiplier selection.",
                    PCOrder = 136,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            // A COMPLEX 16-bit node at key 127 with ID 7238 that owns the nine fields above. It is
            // added to the top list after its children are in place, and its own texts are empty.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 127, // 0x007f [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 138,
                    Description = "drain_source_mon_settings",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.COMPLEX,
                    ParameterList = lstParameterFWDrainSourceMonSettings1,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "",
                    TextGerman = "",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 127,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region production test mode

            // An 8-bit value limited to 0 to 255 with default 0, and no converters.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 140, // 0x008c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 97,
                    Description = "productionTestMode",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 255M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Production Test Mode",
                    TextGerman = "Production Test Mode",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Selects specific production test mode (0 to disable production test support)",
                    HelpTextGerman = @"Selects specific production test mode (0 to disable production test support)",
                    PCOrder = 140,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region padding

            // Eight-bit padding at key 141 with ID 7188, before the impulse-detection block that
            // starts at key 150.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 141, // 0x008D [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 88, // id for padding
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 141,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #endregion

            #region FW Impulse Detection Driver

            #region add sensor type

            // An 8-bit COMBOBOX with three members and free input disabled, default 2. Max 255
            // allows any byte value, while the UI offers only the three listed members.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 150, // 0x0096 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 101,
                    Description = "sensorType",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 255M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Sensor Type",
                    TextGerman = "Sensor Type",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",
                    HelpTextGerman = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",
                    PCOrder = 150,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() {
                        ESensorType.NONE,
                        ESensorType.SINGLE,
                        ESensorType.DUAL
                    },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 2M
                });

            // A whole byte used as a 0/1 flag: Min 0, Max 1, CHECKBOX, default 1. Unlike the
            // BITELEMENT flags elsewhere, it occupies its own key and 8 bits.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 151, // 0x0097 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 102,
                    Description = "invertSensor",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0,
                    Max = 1,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Invert Sensor",
                    TextGerman = "Invert Sensor",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",
                    HelpTextGerman = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",
                    PCOrder = 151,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1M
                });
            // An unsigned 16-bit value with Scaling -7, limits 0 to 100 %, three decimals and
            // default 0.95.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 152, // 0x0098 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 103,
                    Description = "speedFactorSlow",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0.0M,
                    Max = 100M,
                    Scaling = -7,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Speed Factor Slow Mode",
                    TextGerman = "Speed Factor Slow Mode",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                    HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                    PCOrder = 152,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "%",
                    NumericPrecision = 3,
                    DefaultValue = 0.95M
                });
            // Same width, limits, precision and default as the slow factor at key 152. The ID,
            // key, texts and Scaling (0 here) are what differ.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 153, // 0x0099 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 104,
                    Description = "speedFactorFast",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0.0M,
                    Max = 100M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Speed Factor Fast Mode",
                    TextGerman = "Speed Factor Fast Mode",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                    HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                    PCOrder = 153,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "%",
                    NumericPrecision = 3,
                    DefaultValue = 0.95M
                });
            // An unsigned 16-bit value limited to 0 to 1000, shown with two decimals and unit ms,
            // default 800.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 154, // 0x009a [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 105,
                    Description = "impulseTimeoutInTicks",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 1000M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Impulse Timeout",
                    TextGerman = "Impulse Timeout",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                    HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                    PCOrder = 154,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "ms",
                    NumericPrecision = 2,
                    DefaultValue = 800
                });
            // An unsigned 16-bit value whose Max of 65535 equals 2^16 - 1, the full unsigned
            // 16-bit range. Default 1200.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 155, // 0x009b [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 106,
                    Description = "impulseTimeoutAfterStartInTicks",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 65535,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Impulse Timeout After Start",
                    TextGerman = "Impulse Timeout After Start",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                    HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                    PCOrder = 155,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "ms",
                    NumericPrecision = 2,
                    DefaultValue = 1200
                });
            // Also limited to 0 to 65535, the full 16-bit range, with default 3000 and unit ms.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 156, // 0x009c [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 107,
                    Description = "directionMismatchTimeoutInTicks",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 65535,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Direction Mismatch Timeout",
                    TextGerman = "Direction Mismatch Timeout",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Direction mismatch timeout",
                    HelpTextGerman = @"Direction mismatch timeout",
                    PCOrder = 156,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "ms",
                    NumericPrecision = 2,
                    DefaultValue = 3000
                });
            // A byte-wide 0/1 flag shown as a CHECKBOX, default 1. It has no converters.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 157, // 0x009d [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 108,
                    Description = "factAdaptiveTimeoutOn",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 1,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Adaptive Timeout",
                    TextGerman = "Adaptive Timeout",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.",
                    HelpTextGerman = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.",
                    PCOrder = 157,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1M
                });
            // An unsigned byte with Scaling -3 and default 2. Max 31.87 sits just below 255 / 2^3
            // = 31.875, the top of an unsigned byte divided by two to the power of the Scaling
            // magnitude.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 158, // 0x009e [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 109,
                    Description = "factAdaptiveTimeout",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 31.87M,
                    Scaling = -3,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Factor Adaptive Timeout",
                    TextGerman = "Factor Adaptive Timeout",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",
                    HelpTextGerman = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",
                    PCOrder = 158,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "ms",
                    NumericPrecision = 3,
                    DefaultValue = 2
                });
            // An unsigned 16-bit value capped at 255 with default 25 imp/s. It has no converters.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 159, // 0x009f [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 110,
                    Description = "minSpeedFastMode",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 255M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Min Speed Fast Mode",
                    TextGerman = "Min Speed Fast Mode",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",
                    HelpTextGerman = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",
                    PCOrder = 159,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "imp/s",
                    NumericPrecision = 0,
                    DefaultValue = 25
                });
            // An unsigned 16-bit value with Scaling -7, limits 0 to 100 %, two decimals and
            // default 10.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 160, // 0x00a0 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 111,
                    Description = "factFromLastSpeed1Imp",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0.0M,
                    Max = 100,
                    Scaling = -7,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Fact Last Speed - 1st Imp",
                    TextGerman = "Fact Last Speed - 1st Imp",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",
                    HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",
                    PCOrder = 160,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "%",
                    NumericPrecision = 2,
                    DefaultValue = 10M
                });
            // The same layout as key 160 (16-bit, Scaling -7, 0 to 100 %), with default 25.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 161, // 0x00a1 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 112,
                    Description = "factFromLastSpeed2Imp",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0.0M,
                    Max = 100,
                    Scaling = -7,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Fact Last Speed - 2nd Imp",
                    TextGerman = "Fact Last Speed - 2nd Imp",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration",
                    HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration",
                    PCOrder = 161,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "%",
                    NumericPrecision = 2,
                    DefaultValue = 25M
                });
            // An unsigned 16-bit value with converters at Scaling 0 and Min/Max 0, so raw values
            // span 0 to 65535. Default 2001 µs.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 162, // 0x00a2 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 113,
                    Description = "sleepModeSampleDelay",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Sleep Mode Sample Delay",
                    TextGerman = "Sleep Mode Sample Delay",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",
                    HelpTextGerman = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",
                    PCOrder = 162,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "µs",
                    NumericPrecision = 0,
                    DefaultValue = 2001
                });
            // An unsigned byte with no converters and default 2, unit imp/rev.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 163, // 0x00a3 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 114,
                    Description = "impulsesPerMechanicalRevolution",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Impulses per Mech Rev",
                    TextGerman = "Impulses per Mech Rev",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Conversion factor impulses to motor revolutions",
                    HelpTextGerman = @"Conversion factor impulses to motor revolutions",
                    PCOrder = 163,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "imp/rev",
                    NumericPrecision = 0,
                    DefaultValue = 2
                });
            // Eight-bit padding at key 164 with ID 7215. It closes the impulse-detection block
            // before the calibration bytes at key 170.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 164, // 0x00a4 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 115,
                    Description = "Unused/Padding",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Unused/Padding",
                    TextGerman = "Unused/Padding",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 164,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region impulse detection driver 'calibration values vcp'

            // A signed byte with no converters. The default 127 is the largest value a signed
            // 8-bit field holds, the value the help text gives a special meaning.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 170, // 0x00aa [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 116,
                    Description = "calibrationValuesVcp.offset",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "VCP Offset",
                    TextGerman = "VCP Offset",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    PCOrder = 170,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 127
                });
            // A signed byte with default 127, the top of the signed 8-bit range, like the offset
            // at key 170.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 171, // 0x00ab [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 117,
                    Description = "calibrationValuesVcp.gain",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "VCP Gain",
                    TextGerman = "VCP Gain",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    PCOrder = 171,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 127
                });
            // A signed byte with default 127 and no converters, mirroring the two Vcp entries for
            // the Vmon measurement.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 172, // 0x00ac [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 118,
                    Description = "calibrationValuesVmon.offset",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Vmon Offset",
                    TextGerman = "Vmon Offset",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    PCOrder = 172,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 127
                });
            // A signed byte with default 127, the last of the four calibration bytes at keys 170
            // to 173.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 173, // 0x00ad [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 119,
                    Description = "calibrationValuesVmon.gain",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.SIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Vmon Gain",
                    TextGerman = "Vmon Gain",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine +
                    "If set to 127, Infineon default calibration values 100TP page are used.",
                    PCOrder = 173,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 127
                });

            #endregion

            #region mcal measurement core monitoring settings

            // Bit 0 of the 32-bit node at key 180, shown as a CHECKBOX with default 1. It is the
            // first of ten children in lstParameterMCDC_MON_ChannelSettings.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 181, // 0x00b5 [2], mcal calibEnable part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 126,
                    Description = "calibEnable",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "calibEnable",
                    TextGerman = "calibEnable",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Enable use of calibration values for this ADC channel.",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Enable use of calibration values for this ADC channel.",
                    PCOrder = 181,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1
                });
            // Bit 1, shown as a CHECKBOX with default 1.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 182, // 0x00b6 [2], mcal outputFilterSelect part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 127,
                    Description = "outputFilterSelect",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1,
                    Bitoffset = 1,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "outputFilterSelect",
                    TextGerman = "outputFilterSelect",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Enable hardware filtering for this ADC channel.",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Enable hardware filtering for this ADC channel.",
                    PCOrder = 182,
                    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1
                });
            // Eight bits at offset 2, so bits 2 to 9, limited to 24 to 226. The default 0x73 is
            // 115.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 183, // 0x00b7 [2], mcal lowerTriggerLevel part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 128,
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
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "lowerTriggerLevel",
                    TextGerman = "lowerTriggerLevel",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine +
                    "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated " +
                    "values still don//t always add up the simple linear formula." + Environment.NewLine +
                    "That//s why the option of directly parameterizing the register value is provided.",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine +
                    "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated " +
                    "values still don//t always add up the simple linear formula." + Environment.NewLine +
                    "That//s why the option of directly parameterizing the register value is provided.",
                    PCOrder = 183,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x73
                });
            // Eight bits at offset 10, so bits 10 to 17, with the same 24-to-226 limits. The
            // default 0x91 is 145, which is 30 counts above the lower level's default of 115.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 184, // 0x00b8 [2], mcal upperTriggerLevel part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 129,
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
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "upperTriggerLevel",
                    TextGerman = "upperTriggerLevel",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  " +
                    "This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible." +
                    "  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine +
                    "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated " +
                    "values still don//t always add up the simple linear formula." + Environment.NewLine +
                    "That//s why the option of directly parameterizing the register value is provided.",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  " +
                    "This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible." +
                    "  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine +
                    "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated " +
                    "values still don//t always add up the simple linear formula." + Environment.NewLine +
                    "That//s why the option of directly parameterizing the register value is provided.",
                    PCOrder = 184,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0x91
                });
            // Two bits at offset 18, so bits 18 and 19. The four combobox members cover raw values
            // 0 to 3, matching Max 3. Default 2, and free input is disabled.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 185, // 0x00b9 [2], mcal filterCoefficients part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 130,
                    Description = "filterCoefficients",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 18,
                    Min = 0M,
                    Max = 3M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "filterCoefficients",
                    TextGerman = "filterCoefficients",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  " +
                    "IIR filter coefficients for hardware-filtering MON input signal.",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  " +
                    "IIR filter coefficients for hardware-filtering MON input signal.",
                    PCOrder = 185,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EFilterCoefficientsWeight.ONE_HALF, EFilterCoefficientsWeight.ONE_QUARTER, EFilterCoefficientsWeight.ONE_EIGHTH, EFilterCoefficientsWeight.ONE_SIXTEENTH },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 2
                });
            // Three bits at offset 20, so bits 20 to 22 and raw values 0 to 7. Using the help
            // text's 1 << value rule, the default 0 gives 1 sample and 7 gives 128.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 186, // 0x00ba [2], mcal lowerTriggerTime part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 131,
                    Description = "lowerTriggerTime",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 3,
                    Bitoffset = 20,
                    Min = 0M,
                    Max = 7,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "lowerTriggerTime",
                    TextGerman = "lowerTriggerTime",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Time-based hardware-filtering for MON input signal." +
                    "  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. " +
                    "(Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Time-based hardware-filtering for MON input signal." +
                    "  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. " +
                    "(Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                    PCOrder = 186,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0
                });
            // Two bits at offset 23, so bits 23 and 24, with four combobox members for raw values
            // 0 to 3. Default 1.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 187, // 0x00bb [2], mcal lowerHysteresis part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 132,
                    Description = "lowerHysteresis",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 23,
                    Min = 0M,
                    Max = 3M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "lowerHysteresis",
                    TextGerman = "lowerHysteresis",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Hysteresis for hardware-filtering of MON input signal, lower threshold",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Hysteresis for hardware-filtering of MON input signal, lower threshold",
                    PCOrder = 187,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1
                });
            // Three bits at offset 25, so bits 25 to 27 and raw values 0 to 7, default 0. It
            // mirrors the lower trigger time at bits 20 to 22.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 188, // 0x00bc [2], mcal upperTriggerTime part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 133,
                    Description = "upperTriggerTime",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 3,
                    Bitoffset = 25,
                    Min = 0M,
                    Max = 7,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "upperTriggerTime",
                    TextGerman = "upperTriggerTime",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Time-based hardware-filtering for MON input signal." +
                    "  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. " +
                    "(Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Time-based hardware-filtering for MON input signal." +
                    "  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. " +
                    "(Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
                    PCOrder = 188,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0
                });
            // Two bits at offset 28, so bits 28 and 29, with the same four hysteresis members as
            // the lower one. Default 1.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 189, // 0x00bd [2], mcal upperHysteresis part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 134,
                    Description = "upperHysteresis",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 28,
                    Min = 0M,
                    Max = 3M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "upperHysteresis",
                    TextGerman = "upperHysteresis",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Hysteresis for hardware-filtering of MON input signal, upper threshold",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Hysteresis for hardware-filtering of MON input signal, upper threshold",
                    PCOrder = 189,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 1
                });
            // Two bits at offset 30, which closes the 32-bit word, since 30 + 2 = 32. Three
            // members and Max 2 leave raw value 3 unused even though the field could hold it.
            lstParameterMCDC_MON_ChannelSettings.Add(0x0000 + 190, // 0x00be [2], mcal measurementMode part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 135,
                    Description = "measurementMode",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.BITELEMENT,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2,
                    Bitoffset = 30,
                    Min = 0M,
                    Max = 2M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "measurementMode",
                    TextGerman = "measurementMode",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Measurement mode selection for MON input signal",
                    HelpTextGerman = "Hardware configuration for ADC2 Channel 4 (MON input = signal VDC)." +
                    "  Measurement mode selection for MON input signal",
                    PCOrder = 190,
                    InputControl = EInputControl.COMBOBOX,
                    ComboboxElements = new List<Enum>() { EMeasurementMode.UPPER_LOWER_VOLT_LMT, EMeasurementMode.LOWER_VOLT_LIMIT, EMeasurementMode.UPPER_VOLT_LIMIT },
                    EnableComboboxValueInput = false,
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0
                });

            // A COMPLEX 32-bit node at key 180 with ID 7225 that owns the ten MON-channel fields
            // above. It has empty texts and no converters.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 180, // 0x00b4 [1], mcal measurementCore part
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 125, // id for setting mon channel
                    Description = "mcalmeasurementcore_mon_settings",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.COMPLEX,
                    ParameterList = lstParameterMCDC_MON_ChannelSettings,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 4 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 0M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "",
                    TextGerman = "",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    PCOrder = 180,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    Unit = "",
                    NumericPrecision = 0,
                    DefaultValue = 0M
                });

            #endregion

            #region add upper & lower voltage limit

            // An unsigned 16-bit voltage with Scaling -10, limits 0 to 100, default 31 V, shown
            // with no decimals.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 200, // 0x00c8 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 120,
                    Description = "upperVsLimit",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 100M,
                    Scaling = -10,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Upper VS Limit",
                    TextGerman = "Upper VS Limit",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
                    HelpTextGerman = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
                    PCOrder = 200,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "V",
                    NumericPrecision = 0,
                    DefaultValue = 31
                });
            // The same layout as the upper limit at key 200, with default 15 V.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 201, // 0x00c9 [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 121,
                    Description = "lowerVsLimit",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 100M,
                    Scaling = -10,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "Lower VS Limit",
                    TextGerman = "Lower VS Limit",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
                    HelpTextGerman = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
                    PCOrder = 201,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "V",
                    NumericPrecision = 0,
                    DefaultValue = 15
                });

            #endregion

            #region add firmware boot error detection timeout in ms

            // An unsigned 16-bit value limited to 0 to 10000 ms, default 5000, with no converters.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 202, // 0x00ca [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 122,
                    Description = "bootErrorDetectionTimeout",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 2 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 10000M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = null,
                    ConvertFunctionToPC = null,
                    //
                    TextEnglish = "Boot Error Detection Time",
                    TextGerman = "Boot Error Detection Time",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Bootup blanking time for settings errors in measurements involving voltage.",
                    HelpTextGerman = @"Bootup blanking time for settings errors in measurements involving voltage.",
                    PCOrder = 202,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "ms",
                    NumericPrecision = 0,
                    DefaultValue = 5000
                });

            #endregion

            #region add lock in amp max amplitude

            // An unsigned byte limited to 0 to 100 % with default 14. It has converters at Scaling
            // 0, and it is the last entry placed in the top list.
            lstParameterDefinitionsLevelTop.Add(0x0000 + 203, // 0x00cb [1]
                definition = new SParameterDefinition()
                {
                    ParameterID = baseOffset + 123,
                    Description = "lockInAmpMaxAmplitude",
                    ParamClassificationEn = EParameterClassification.PARAMETER,
                    ParameterTypeEn = EFWParameterType.PARAMETER,
                    ParameterList = null,
                    SignedEn = ESigned.UNSIGNED,
                    Bitcount = 1 * 8,
                    Bitoffset = 0,
                    Min = 0M,
                    Max = 100M,
                    Scaling = 0,
                    Multiplier = 0M,
                    ACL = EAccessControls.READ_WRITE,
                    CustomerVisibility = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW = ScaleToFWFunction,
                    ConvertFunctionToPC = ScaleToPCFunction,
                    //
                    TextEnglish = "lockInAmpMaxAmplitude",
                    TextGerman = "lockInAmpMaxAmplitude",
                    GroupNameEnglish = "",
                    GroupNameGerman = "",
                    HelpTextEnglish = @"Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.",
                    HelpTextGerman = @"Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.",
                    PCOrder = 203,
                    InputControl = EInputControl.TEXTBOX,
                    ComboboxElements = new List<Enum>() { },
                    EnableComboboxValueInput = false,
                    Unit = "%",
                    NumericPrecision = 0,
                    DefaultValue = 14
                });

            #endregion

            #endregion

            #endregion

            #endregion

            #region define configurable values for minimum and maximum

            // Runs over the finished top list to fill the two combobox lists that were created
            // empty at keys 120 and 121. It only looks at top-level entries, which is enough
            // because both definitions sit there.
            foreach (var def in lstParameterDefinitionsLevelTop)
            {
                // Matches by ParameterID, 7192 and 7194, not by key. AddRange extends the list
                // that ComboboxElements refers to, so nothing is written back to the SortedList
                // entry. Running this loop twice on the same tree would list each enum member
                // twice.
                if (def.Value.ParameterID == baseOffset + 92 ||
                    def.Value.ParameterID == baseOffset + 94)
                    def.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrent)).Cast<Enum>().ToList());
            }

            #endregion

            #region define summary of base parameter calculation

            // Where(x => !lstBaseParameterFWCalc.Contains(x)) is evaluated while AddRange runs, so
            // each ID is added only if the list does not yet hold it. These first two calls add
            // 7192 and 7194, giving [7192, 7194].
            lstBaseParameterFWCalc.AddRange(new int[] { baseOffset + 92 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { baseOffset + 94 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            // The list is empty of these four IDs at this point, so 7153, 7179, 7180 and 7181 are
            // all appended, bringing the count to six.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 53,
                        baseOffset + 79,
                        baseOffset + 80,
                        baseOffset + 81
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Both 7180 and 7181 are already present from the previous group, so this call adds
            // nothing.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 80,
                        baseOffset + 81
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7180 is present, so only 7182 is appended, bringing the count to seven.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 80,
                        baseOffset + 82
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7153, 7180 and 7182 are already present, so only 7151 is appended, bringing the
            // count to eight.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 53,
                        baseOffset + 51,
                        baseOffset + 80,
                        baseOffset + 82
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Neither 7147 nor 7139 is present yet, so both are appended in that order, bringing
            // the count to ten.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 47,
                        baseOffset + 39
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Of 7153, 7183, 7180 and 7181, only 7183 is new, bringing the count to eleven.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 53,
                        baseOffset + 83,
                        baseOffset + 80,
                        baseOffset + 81
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            // 7158, 7161 and 7163 are all new, bringing the count to fourteen.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 58,
                        baseOffset + 61,
                        baseOffset + 63
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7158 and 7161 are already present, so only 7166 is added. Each following group adds
            // just its own new ID in the same way.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 58,
                        baseOffset + 61,
                        baseOffset + 66
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7169, bringing the count to sixteen.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 58,
                        baseOffset + 61,
                        baseOffset + 69
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Adds only 7172, bringing the count to seventeen.
            lstBaseParameterFWCalc.AddRange(new int[]
            {
                        baseOffset + 58,
                        baseOffset + 61,
                        baseOffset + 72
            }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // 7161 is already present, so the list stays at seventeen IDs.
            lstBaseParameterFWCalc.AddRange(new int[] { baseOffset + 61 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            // Distinct keeps the first occurrence of each ID in order. The final list is 7192,
            // 7194, 7153, 7179, 7180, 7181, 7182, 7151, 7147, 7139, 7183, 7158, 7161, 7163, 7166,
            // 7169, 7172. Only this merged set is stored; the grouping above is not kept anywhere.
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.ToList().Distinct().ToList();

            #endregion

            #region define minimum and maximum

            // The returned list replaces the local one. What gets stored below is therefore the
            // result of SetMinMaxDataTypeLimits, not the list exactly as it was built above.
            lstParameterDefinitionsLevelTop = SetMinMaxDataTypeLimits(lstParameterDefinitionsLevelTop, true);

            #endregion

            #region add parameter sets to structures

            // Removing an existing 1.2.0 entry first means a repeated build replaces the earlier
            // result instead of colliding with it on Add.
            if (oParameterSetDefinitionsDict.ContainsKey(currentVersion))
                oParameterSetDefinitionsDict.Remove(currentVersion);
            // GetFlatParameterStructure receives the tree and the version, and its result is
            // stored as the flat form for 1.2.0.
            oParameterSetDefinitionsDict.Add(currentVersion, this.GetFlatParameterStructure(lstParameterDefinitionsLevelTop, currentVersion));

            // Stores the hierarchical tree itself under the same version, replacing any earlier
            // entry in the same remove-then-add way.
            if (oParameterSetDefinitions.ContainsKey(currentVersion))
                oParameterSetDefinitions.Remove(currentVersion);
            oParameterSetDefinitions.Add(currentVersion, lstParameterDefinitionsLevelTop);

            // The duplicate-free ID list goes into ParameterBaseFWCalculation. After this line,
            // all three version dictionaries hold entries for 1.2.0 from this build.
            if (ParameterBaseFWCalculation.ContainsKey(currentVersion))
                ParameterBaseFWCalculation.Remove(currentVersion);
            ParameterBaseFWCalculation.Add(currentVersion, lstBaseParameterFWCalc);

            #endregion
        }
    }
}
