/*
 * Builds, under a lock on this instance, the in-memory description of the 0.3.0 factory parameter
 * image: a SortedList of SParameterDefinition entries keyed by display order, where two composites
 * hold bit-field children in nested lists. A lazy call only registers the image size and returns.
 * A full call declares every entry, then fills the charge and discharge comboboxes from
 * EChargeDischargeCurrent, collects the IDs that feed firmware-side calculations, and applies
 * data-type limits. It then stores the tree, its flattened form and the ID list in shared
 * per-version dictionaries, replacing any earlier entry for 0.3.0, so the method can run
 * repeatedly.
 */
using GarroVik.FlashTool.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        #region fields

        #endregion

        #region structure definition
        #region parameter definition FW - not editable: direct parameter access, ie. this is a genuine parameter in the classic sense, as there is a dialog entry and eeprom representation for it
        #endregion

        #region parameter definition PC - editable: calculations from FW parameter or direction input on PC
        #endregion
        #endregion

        #region structure build methods
        #region version 0.3.x based
        /// <summary>
        /// Synchronized takes a lock on this instance for the whole build. The shared dictionaries
        /// filled at the end are removed and re-added, and concurrent builds must not interleave
        /// those steps.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure030(bool lazyLoad = false)
        {
            // Every ParameterID in this layout is this offset plus a local index, so 7100 + 92
            // gives 7192. The lookups at the end use the same offset, so a change here must stay
            // consistent with them.
            const int formularOffset = 7100;

            #region According version - factory parameter image length

            // Every shared store in this method is keyed by this Version object. Version equality
            // compares all components, so a lookup with new Version("0.3.0") elsewhere matches
            // these entries. A lookup with new Version("0.3") does not match, because its Build
            // component is −1 instead of 0. Callers therefore need the three-part form to reach
            // what is stored here.
            System.Version parameterVersion = new System.Version("0.3.0");
            // The size is registered before the lazy check so both modes record it. The guard
            // keeps a second build from throwing on a duplicate Dictionary key. The first size
            // stored for the version is kept.
            if (!dictFactoryImageSizes.ContainsKey(parameterVersion))
            {
                // The registered size comes from C_FACTORY_IMAGE_SIZE, a class member. It is not a
                // total computed from the definitions below, and nothing in this method adds up
                // the Bitcount values. A layout change that alters the byte count has to be
                // matched in that member by hand.
                dictFactoryImageSizes.Add(parameterVersion, C_FACTORY_IMAGE_SIZE);
            }
            #endregion

            // Lazy mode stops here, so only the image size for 0.3.0 is known. No definitions,
            // flat structure or base-calculation list exist for this version until a full build
            // runs.
            if (lazyLoad)
                return;

            // Collects the ParameterIDs of entries that take part in firmware-side calculations.
            // It stays empty while the definitions are declared, is filled only after the combobox
            // loop, and is handed to ParameterBaseFWCalculation at the very end, so readers of
            // that dictionary see the finished list for 0.3.0.
            List<int> lstBaseParameterFWCalc = new List<int>();
            // This is the top-level tree for this version. Keys are display orders, and SortedList
            // keeps them ascending whatever order the Add calls come in. Entries with children
            // hold their own nested SortedList in ParameterList, giving a two-level tree that
            // GetFlatParameterStructure flattens later. The shared dictionaries are written only
            // at the end, so an exception while declaring entries, such as a duplicate key, leaves
            // earlier stores for 0.3.0 in place. Only the image size registered above has been
            // written by then.
            SortedList<int, SParameterDefinition> parameterSetDefinitions = new SortedList<int, SParameterDefinition>();

            // One variable serves every top-level entry, and each new initializer replaces it
            // completely. An entry therefore has to be added to parameterSetDefinitions before the
            // next initializer runs. Otherwise the earlier definition is dropped without any
            // error.
            SParameterDefinition parameterDefinitionValue;
            // Used only as the key of the identity composite. Every later top-level key is written
            // as a literal.
            int tabOrder = 0;

            // Child list of the 32-bit identity word. It receives the five bit-field entries,
            // keyed 1 to 5, before the composite itself is completed and added.
            SortedList<int, SParameterDefinition> productIdentity = new SortedList<int, SParameterDefinition>();
            // Running order for the identity children. Each Add consumes the current value and
            // then advances it. The five children therefore get keys and PCOrder 1, 2, 3, 4 and 5,
            // and the counter finishes at 6.
            int productIdentityOrder = 1;
            // Reused for each identity child, the same way parameterDefinitionValue is reused for
            // top-level entries. Each child must go into productIdentity before the variable is
            // reassigned.
            SParameterDefinition productIdentityItem;


            // The composite is created before its children and completed at 273. The SortedList
            // held in ParameterList is the same object the children are added to, so the children
            // show up without copying.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 0,   //7100
                Description = "app_firmware_identity",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX,
                ParameterList = productIdentity,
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
            };

            // product_identity_strct
            productIdentityItem = new SParameterDefinition {
                ParameterID = formularOffset + 1,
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
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = productIdentityOrder,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>() {
                    EInternalProductVariant_Standard.STANDARD
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // The post-increment stores under the current order and then advances it. The item's
            // PCOrder was set from the same value, so the key and PCOrder agree (1, 2, 3, ...).
            productIdentity.Add(productIdentityOrder++, productIdentityItem);

            // Bits 4..15 follow productVariant in bits 0..3. Offset plus count must not overlap
            // the neighbouring fields within the 32-bit word.
            productIdentityItem = new SParameterDefinition {
                ParameterID = formularOffset + 2,   //7102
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
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = productIdentityOrder,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>() {
                    EInternalProductType.UNKNOWN,
                    EInternalProductType.DMS_GENERIC,
                    EInternalProductType.DMS_DMD500,
                    EInternalProductType.DMS_DMD660,
                    EInternalProductType.DMS_DMG90
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 13,
            };
            // After this Add the counter is 3, which becomes the key and PCOrder of firmwareType.
            // productType's DefaultValue 13 is a bare number, not one of the five enum members
            // listed. Its meaning therefore rests on the numeric values of EInternalProductType
            // rather than on the combobox order.
            productIdentity.Add(productIdentityOrder++, productIdentityItem);

            // Bits 16..23.
            productIdentityItem = new SParameterDefinition {
                ParameterID = formularOffset + 3,   //7103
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
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = productIdentityOrder,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>() {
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
                DefaultValue = 2,
            };
            // Stores firmwareType under key 3 and moves the counter to 4. As with productType,
            // DefaultValue 2 is a number rather than an EFWPlatformType member. Renumbering that
            // enum changes which platform the default refers to.
            productIdentity.Add(productIdentityOrder++, productIdentityItem);

            // Bits 24..27.
            productIdentityItem = new SParameterDefinition {
                ParameterID = formularOffset + 4,   //7104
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
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = productIdentityOrder,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>() {
                    EProductLine.UNKNOWN,
                    EProductLine.OFFICE,
                    EProductLine.HOME_CARE,
                    EProductLine.HANDSET
                },
                EnableComboboxValueInput = true,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1,
            };
            // productLine goes in at key 4, and the counter moves to 5 for the reserved nibble.
            // Its default of 1 again depends on the numeric values of EProductLine, not on the
            // position of a member in the combobox list.
            productIdentity.Add(productIdentityOrder++, productIdentityItem);

            // Bits 28..31 fill the word to 32 bits. Removing this entry would leave the top nibble
            // undescribed.
            productIdentityItem = new SParameterDefinition {
                ParameterID = formularOffset + 5,   //7105
                Description = "reserved/unused",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 4,
                Bitoffset = 28,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,

                TextEnglish = "Reserved/Unused",
                TextGerman = "Reserved/Unused",
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = productIdentityOrder,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // The reserved nibble lands at key 5, and the counter ends at 6, unused afterwards.
            // The five children now cover bits 0-3, 4-15, 16-23, 24-27 and 28-31. These ranges
            // adjoin each other with no gap and no overlap, so every bit of the word belongs to
            // exactly one child.
            productIdentity.Add(productIdentityOrder++, productIdentityItem);

            // This re-assigns the list and attributes after the children are in. Bitcount 32 must
            // equal the sum of the child fields: 4 + 12 + 8 + 4 + 4 = 32.
            parameterDefinitionValue.ParameterList = productIdentity;
            // Every value assigned from here through the group names equals what the initializer
            // already set. After this block the composite differs from its constructed state only
            // in the members the initializer left out: PCOrder, InputControl, ComboboxElements,
            // Unit, NumericPrecision and DefaultValue.
            parameterDefinitionValue.SignedEn = ESigned.UNSIGNED;
            parameterDefinitionValue.Bitcount = 32;
            // Offset 0 applies to the whole word. The child Bitoffsets 0 to 28, with their widths,
            // all fall inside this 32-bit span.
            parameterDefinitionValue.Bitoffset = 0;
            // Min and Max of 0 are the values this method uses for entries with no stated range.
            // SetMinMaxDataTypeLimits receives the tree with these values when the build ends.
            parameterDefinitionValue.Min = 0;
            parameterDefinitionValue.Max = 0;
            // Scaling and Multiplier 0, together with the null conversion functions set below, are
            // the same combination the padding and other raw entries use.
            parameterDefinitionValue.Scaling = 0;
            parameterDefinitionValue.Multiplier = 0;
            // The composite and all five children are READ_WRITE. The productionInfo words further
            // down differ: they are READ.
            parameterDefinitionValue.ACL = EAccessControls.READ_WRITE;
            // NO_ACCESS is the CustomerVisibility of every entry this method builds, whether
            // composite, child or top-level value.
            parameterDefinitionValue.CustomerVisibility = EAccessControls.NO_ACCESS;
            parameterDefinitionValue.ConvertFunctionToFW = null;
            parameterDefinitionValue.ConvertFunctionToPC = null;
            // The composite carries no labels or group names of its own. The visible texts Product
            // Variant, Product Type, Firmware Type, Product Line and Reserved/Unused sit on its
            // children.
            parameterDefinitionValue.TextEnglish = "";
            parameterDefinitionValue.TextGerman = "";
            parameterDefinitionValue.GroupNameEnglish = "";
            parameterDefinitionValue.GroupNameGerman = "";
            // PCOrder 0 matches tabOrder, the key used just below, so the identity block sorts
            // first.
            parameterDefinitionValue.PCOrder = 0;
            // The composite gets a TEXTBOX control, while its children choose their own: four use
            // COMBOBOX and the reserved nibble uses TEXTBOX.
            parameterDefinitionValue.InputControl = EInputControl.TEXTBOX;
            // A new empty list rather than null, as every entry built here has. Code that
            // enumerates ComboboxElements therefore finds an empty collection instead of a null
            // reference.
            parameterDefinitionValue.ComboboxElements = new List<Enum>() { };
            parameterDefinitionValue.Unit = "";
            parameterDefinitionValue.NumericPrecision = 0;
            // The composite's default is 0. The children hold their own defaults of 0, 13, 2, 1
            // and 0 for variant, type, firmware type, line and reserved bits.
            parameterDefinitionValue.DefaultValue = 0;
            // tabOrder is still 0 here; it is never incremented, and the later keys are literals.
            parameterSetDefinitions.Add(tabOrder, parameterDefinitionValue);

            // serial is a plain 32-bit unsigned entry at key 10, so its raw range is 0 to
            // 4294967295. Keys 1 to 9 are free in the top-level list, because the identity
            // children are numbered inside their own list and take no top-level keys.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 6,   //7106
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
                HelpTextEnglish = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. \r\n" +
                                            "                                            It may be left unused (zero) in case the firmware supports another means of unique identification\r\n" +
                                            "                                            (such as falling back on a hardware-supplied device unique ID).",
                HelpTextGerman = "Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. \r\n" +
                                            "                                            It may be left unused (zero) in case the firmware supports another means of unique identification\r\n" +
                                            "                                            (such as falling back on a hardware-supplied device unique ID).",

                PCOrder = 10,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // In this file the SortedList key always equals the entry's PCOrder. SortedList.Add
            // throws ArgumentException on a duplicate key, so each new entry needs an unused order
            // value.
            parameterSetDefinitions.Add(10, parameterDefinitionValue);

            // IDs are not in key order; 7173 sits at key 11. The key decides the position, and the
            // ID identifies the field.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 73,   //7173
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
                HelpTextGerman = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.\r\n" +
                                "                                If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware \r\n" +
                                "                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,\r\n" +
                                "                                but it will not refuse to cooperate future hardware revisions that might be compatible.)",
                HelpTextEnglish = "The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.\r\n" +
                                "                                If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware \r\n" +
                                "                                is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,\r\n" +
                                "                                but it will not refuse to cooperate future hardware revisions that might be compatible.)",

                PCOrder = 11,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1,
            };
            // hardwareRevision is an 8-bit field, raw 0 to 255, whose default is 1 rather than the
            // 0 most entries use. TextGerman repeats the English label and the help texts are
            // identical in both languages, as elsewhere in this method.
            parameterSetDefinitions.Add(11, parameterDefinitionValue);

            // The production info words are read-only (ACL READ), unlike their neighbours.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 7,   //7107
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // This is the first of eight read-only productionInfo words, at keys 12, 16, 20, 24,
            // 28, 32, 36 and 40. Together they describe bytes 0 through 31, which is 8 × 4 = 32
            // bytes. Each word is a 32-bit unsigned value with no conversion functions and default
            // 0.
            parameterSetDefinitions.Add(12, parameterDefinitionValue);

            // The keys jump by 4 (12, 16, 20, ...), matching the byte ranges 0-3, 4-7 and onward
            // in the descriptions.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 11,   //7111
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 16. The IDs of the productionInfo words also step by 4, running 7107,
            // 7111, 7115 and on to 7135, so key and ID advance together across this run.
            parameterSetDefinitions.Add(16, parameterDefinitionValue);

            // Third productionInfo word, for bytes 8-11. Only ID, Description, labels, PCOrder and
            // key differ from the previous two. Width, ACL READ, default, visibility and
            // conversion settings are the same.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 15,   //7115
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 20 for bytes 8-11. The next word takes key 24, keeping the step of
            // four.
            parameterSetDefinitions.Add(20, parameterDefinitionValue);

            // Bytes 12-15 follow the same arithmetic as the earlier words. The key is 24 = 12 + 3
            // × 4 and the ID is 7119 = 7107 + 3 × 4.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 19,   //7119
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 24 with ID 7119. Four words remain, at keys 28, 32, 36 and 40.
            parameterSetDefinitions.Add(24, parameterDefinitionValue);

            // Bytes 16-19. Here the help texts are written before the group names in the
            // initializer. The member values that result are the same as in the earlier
            // productionInfo entries.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 23,   //7123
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 28 with ID 7123. Bytes 0 to 19 are now described.
            parameterSetDefinitions.Add(28, parameterDefinitionValue);

            // Bytes 20-23, ID 7127, built with the same width, access and default as its
            // neighbours.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 27,   //7127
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 32. Two words remain, at 36 and 40.
            parameterSetDefinitions.Add(32, parameterDefinitionValue);

            // Bytes 24-27, ID 7131, the seventh of the eight read-only words.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 31,   //7131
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 36. The final production word follows at key 40.
            parameterSetDefinitions.Add(36, parameterDefinitionValue);

            // Last productionInfo word, bytes 28-31, ID 7135. After it the run of read-only
            // entries ends, and everything that follows is READ_WRITE.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 35,   //7135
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Key 40 closes the 32 bytes of production information. The next entry takes key 41,
            // directly after it.
            parameterSetDefinitions.Add(40, parameterDefinitionValue);

            // This is padding with its own ID and key. Dropping it would shift every following
            // field in the image.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 78,   //7178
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Padding at key 41, 8 bits wide and READ_WRITE, unlike the read-only production words
            // before it. Its ID 7178 has no relation to its key, as with most IDs in this layout.
            parameterSetDefinitions.Add(41, parameterDefinitionValue);

            // billOfMaterialRevision is a 16-bit unsigned value at key 44, raw 0 to 65535. Keys 42
            // and 43 stay free. Its ID 7177 is one below the padding's 7178 even though it sorts
            // after it.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 77,   //7177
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 44. The next top-level key used is 50, the flush-timeout composite.
            parameterSetDefinitions.Add(44, parameterDefinitionValue);





            //Now repeated NvmParameterImage
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 74,   //7174
                Description = "flashWriteAutoFlushTimeout",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.COMPLEX,
            };

            // The child orders start at 51 so they sort right after the parent at key 50. The
            // children use their own list, so the numbers cannot clash with top-level keys.
            SortedList<int, SParameterDefinition> iNvmParameterImage__flashWriteAutoFlushTimeout = new SortedList<int, SParameterDefinition>();
            // The counter is post-incremented after each child is added. The timeout therefore
            // gets 51, the override gets 52, and the counter ends at 53 without further use.
            int iNvmParameterImage__flashWriteAutoFlushTimeoutOrder = 51;
            // Reused for both flush-timeout children. Each child is added to the child list before
            // the variable receives the next initializer.
            SParameterDefinition flashWriteAutoFlushTimeoutItem;
            // NvmParameterImage::flashWriteAutoFlushTimeout.__anon_field::AutoFlushTimeout
            flashWriteAutoFlushTimeoutItem = new SParameterDefinition {
                ParameterID = formularOffset + 75,   //7175
                Description = "AutoFlushTimeout",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 15,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "AutoFlushTimeout",
                TextGerman = "AutoFlushTimeout",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  \r\n" +
                                                "                                                A value of zero means the function is deactivated entirely (no write-back buffering)",
                HelpTextGerman = "Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  \r\n" +
                                                "                                                A value of zero means the function is deactivated entirely (no write-back buffering)",

                PCOrder = iNvmParameterImage__flashWriteAutoFlushTimeoutOrder,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "ms",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // AutoFlushTimeout takes bits 0..14, so its raw maximum is 2^15 − 1 = 32767.
            iNvmParameterImage__flashWriteAutoFlushTimeout.Add(iNvmParameterImage__flashWriteAutoFlushTimeoutOrder++, flashWriteAutoFlushTimeoutItem);

            // NvmParameterImage::flashWriteAutoFlushTimeout.__anon_field::AutoFlushTimeoutOverride
            flashWriteAutoFlushTimeoutItem = new SParameterDefinition {
                ParameterID = formularOffset + 76,   //7176
                Description = "AutoFlushTimeout Override",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.BITELEMENT,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 1,
                Bitoffset = 15,
                Min = 0,
                Max = 0,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "AutoFlushTimeout Override",
                TextGerman = "AutoFlushTimeout Override",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "A boolean flag that must be set in order for the override to take effect.",
                HelpTextGerman = "A boolean flag that must be set in order for the override to take effect.",

                PCOrder = iNvmParameterImage__flashWriteAutoFlushTimeoutOrder,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // The child list now holds key 51 for the timeout in bits 0-14 and key 52 for the
            // override flag in bit 15. In the 16-bit word, any raw value of 32768 or more has the
            // flag bit set. Values below that carry only a timeout.
            iNvmParameterImage__flashWriteAutoFlushTimeout.Add(iNvmParameterImage__flashWriteAutoFlushTimeoutOrder++, flashWriteAutoFlushTimeoutItem);

            // Attaches the child list to the composite created before the children. That
            // initializer set only ID, Description, classification and type. This block therefore
            // supplies every remaining member rather than restating earlier values.
            parameterDefinitionValue.ParameterList = iNvmParameterImage__flashWriteAutoFlushTimeout;
            // Unsigned, matching both children.
            parameterDefinitionValue.SignedEn = ESigned.UNSIGNED;
            // 15 + 1 bits = 16, which matches the two children.
            parameterDefinitionValue.Bitcount = 16;
            // Offset 0. The children's offsets 0 and 15 lie within the composite's 16-bit span.
            parameterDefinitionValue.Bitoffset = 0;
            parameterDefinitionValue.Min = 0;
            parameterDefinitionValue.Max = 0;
            parameterDefinitionValue.Scaling = 0;
            parameterDefinitionValue.Multiplier = 0;
            // READ_WRITE, like both children.
            parameterDefinitionValue.ACL = EAccessControls.READ_WRITE;
            parameterDefinitionValue.CustomerVisibility = EAccessControls.NO_ACCESS;
            parameterDefinitionValue.ConvertFunctionToFW = null;
            // Neither the composite nor its children have conversion functions, so the timeout has
            // no scaling attached. Its unit is ms and its raw value is used as entered.
            parameterDefinitionValue.ConvertFunctionToPC = null;
            // Empty labels and group names on the composite. The children supply AutoFlushTimeout
            // and AutoFlushTimeout Override as the visible texts.
            parameterDefinitionValue.TextEnglish = "";
            parameterDefinitionValue.TextGerman = "";
            parameterDefinitionValue.GroupNameEnglish = "";
            parameterDefinitionValue.GroupNameGerman = "";

            parameterDefinitionValue.PCOrder = 50;
            parameterDefinitionValue.InputControl = EInputControl.TEXTBOX;
            // Needed because the composite's initializer did not set ComboboxElements. This gives
            // it an empty list like every other entry.
            parameterDefinitionValue.ComboboxElements = new List<Enum>() { };
            parameterDefinitionValue.Unit = "";
            parameterDefinitionValue.NumericPrecision = 0;
            // Default 0. With the override flag also defaulting to 0, the help texts say the
            // timeout override does not take effect until the flag is set.
            parameterDefinitionValue.DefaultValue = 0;
            // Key 50 equals PCOrder 50, which is set above.
            parameterSetDefinitions.Add(50, parameterDefinitionValue);

            // 16-bit padding at key 55, after the 16-bit flush word. Its ID 7186 is far from the
            // IDs of the entries around it.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 86,   //7186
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

                PCOrder = 55,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 55. Keys 56 to 59 stay free before the motor values start at 60.
            parameterSetDefinitions.Add(55, parameterDefinitionValue);

            // The default 2.82 is the help text's 2·√2 (≈2.828) rounded to two places.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 53,   //7153
                Description = "dcAcConversionFactor",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "DC/AC Conversion Factor",
                TextGerman = "DC/AC Conversion Factor",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)",
                HelpTextGerman = "Conversion factor for transforming DC-values (RMS) to internal AC values (TipToTip). Default: 2*sqrt(2)",

                PCOrder = 60,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 2,
                DefaultValue = 2.82m,
            };
            // dcAcConversionFactor is the first entry with ScaleToFWFunction and
            // ScaleToPCFunction. From here on, most tuned values carry both functions together
            // with a non-zero Scaling. Raw entries such as padding keep null functions and Scaling
            // 0. The ID 7153 appears in three base-calculation groups at the end.
            parameterSetDefinitions.Add(60, parameterDefinitionValue);

            // minCurrentSlowDrive is signed 16-bit with Scaling -9 and unit A. The current entries
            // 7151, 7183 and 7152 use the same settings. A signed 16-bit raw field spans −32768 to
            // 32767.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 79,   //7179
                Description = "minCurrentSlowDrive",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -9,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Min Current Slow Drive",
                TextGerman = "Min Current Slow Drive",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Current needed to make the motor in the column at least turn without load",
                HelpTextGerman = "Current needed to make the motor in the column at least turn without load",

                PCOrder = 61,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "A",
                NumericPrecision = 2,
                DefaultValue = 0.8m,
            };
            // Stored at key 61 with default 0.8 A. Its ID 7179 is also a base-calculation input,
            // grouped with 7153, 7180 and 7181.
            parameterSetDefinitions.Add(61, parameterDefinitionValue);

            // 16-bit padding at key 62, between the 16-bit current and the 32-bit factor that
            // follows.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 87,   //7187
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

                PCOrder = 62,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 62. The 32-bit resistance block follows at keys 63 to 65.
            parameterSetDefinitions.Add(62, parameterDefinitionValue);

            // clampToCoilResistanceFactor is unsigned 32-bit at Scaling -16, like the resistances
            // around it. Its ID 7180 is the most shared base-calculation input and appears in five
            // of the groups listed at the end.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 80,   //7180
                Description = "clampToCoilResistanceFactor",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Clamp To Coil Resistance Factor",
                TextGerman = "Clamp To Coil Resistance Factor",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology",
                HelpTextGerman = "Conversion motor resistance measured between two clamps to single coil resistance of motor stator topology",

                PCOrder = 63,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 2,
                DefaultValue = 0.667m,
            };
            // Stored at key 63, with default 0.667 shown to two decimals.
            parameterSetDefinitions.Add(63, parameterDefinitionValue);

            // motorDcClampResistance is unsigned 32-bit at Scaling -16, unit Ω, default 0.65. The
            // ID 7181 appears with 7180 in three of the base-calculation groups.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 81,   //7181
                Description = "motorDcClampResistance",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Motor DC Clamp Resistancer",
                TextGerman = "Motor DC Clamp Resistancer",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "DC Resistance measured between two motor clamps",
                HelpTextGerman = "DC Resistance measured between two motor clamps",

                PCOrder = 64,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Ω",
                NumericPrecision = 2,
                DefaultValue = 0.65m,
            };
            // Stored at key 64. Together with 7180 it forms one base-calculation group on its own.
            parameterSetDefinitions.Add(64, parameterDefinitionValue);

            // The help text gives the formula (ΔU tip-tip)/(ΔI rms) between high and low speed.
            // For example, 1 V over 2 A gives 0.5 Ω, which is the default.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 82,   //7182
                Description = "motorAcClampResistance",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Motor AC Clamp Resistancer",
                TextGerman = "Motor AC Clamp Resistancer",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )",
                HelpTextGerman = "Measured resistance when operating the motor at high and low speed ( (U_tiptip_highSpeed-U_tiptip_lowSpeed)/(I_rms_highSpeed-I_rms_lowSpeed) )",

                PCOrder = 65,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Ω",
                NumericPrecision = 2,
                DefaultValue = 0.5m,
            };
            // Stored at key 65. ID 7182 joins 7180 in one base group and also appears with 7153,
            // 7151 and 7180 in another.
            parameterSetDefinitions.Add(65, parameterDefinitionValue);

            // currentForMaxAcceleration is a signed 16-bit current at Scaling -9, default 1.2 A.
            // Its ID 7151 enters the base list only through the group with 7153, 7180 and 7182.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 51,   //7151
                Description = "currentForMaxAcceleration",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -9,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Current for Max Acceleration",
                TextGerman = "Current for Max Acceleration",
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = 66,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "A",
                NumericPrecision = 2,
                DefaultValue = 1.2m,
            };
            // Stored at key 66.
            parameterSetDefinitions.Add(66, parameterDefinitionValue);

            // additionalCurrentForStartDriving has default 0.5 A and the same width and scaling as
            // the other currents. Its ID 7183 enters the base list through the group with 7153,
            // 7180 and 7181.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 83,   //7183
                Description = "additionalCurrentForStartDriving",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -9,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Additional Current for Start Driving",
                TextGerman = "Additional Current for Start Driving",
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = 67,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "A",
                NumericPrecision = 2,
                DefaultValue = 0.5m,
            };
            // Stored at key 67.
            parameterSetDefinitions.Add(67, parameterDefinitionValue);

            // innerMotorVoltageTipTip is unsigned 16-bit at Scaling -10, unit V. The voltage
            // fields 7142, 7149, 7220 and 7221 share this combination. Its help text refers to
            // innerMotorVoltageSpeed, and the two IDs form one base-calculation group.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 47,   //7147
                Description = "innerMotorVoltageTipTip",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Inner Motor Voltage TipTip",
                TextGerman = "Inner Motor Voltage TipTip",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.",
                HelpTextGerman = "Induced peak to peak voltage measured at //Inner Motor Voltage Speed//.",

                PCOrder = 68,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "V",
                NumericPrecision = 2,
                DefaultValue = 17.5m,
            };
            // Stored at key 68 with default 17.5 V.
            parameterSetDefinitions.Add(68, parameterDefinitionValue);

            // innerMotorVoltageSpeed is signed 16-bit at Scaling -6, unit Rev/s, like
            // maxAllowedMotorSpeed and lowerSpeedLimitForVoltageCalculation below. Its default is
            // 93 Rev/s.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 39,   //7139
                Description = "innerMotorVoltageSpeed",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -6,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Inner Motor VoltageSpeed",
                TextGerman = "Inner Motor VoltageSpeed",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Rotor frequence where //Inner Motor Voltage TipTip// was determined.",
                HelpTextGerman = "Rotor frequence where //Inner Motor Voltage TipTip// was determined.",

                PCOrder = 69,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Rev/s",
                NumericPrecision = 2,
                DefaultValue = 93,
            };
            // Stored at key 69, directly after the voltage that its help text says was measured at
            // this speed.
            parameterSetDefinitions.Add(69, parameterDefinitionValue);

            // maxAllowedMotorSpeed defaults to 103 Rev/s, above the 93 Rev/s of the inner-voltage
            // measurement. It uses the same signed 16-bit width and Scaling -6 as that entry.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 99,   //7199
                Description = "maxAllowedMotorSpeed",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -6,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Max Motor Speed",
                TextGerman = "Max Motor Speed",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Maximum allowed rotor frequency",
                HelpTextGerman = "Maximum allowed rotor frequency",

                PCOrder = 70,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Rev/s",
                NumericPrecision = 2,
                DefaultValue = 103,
            };
            // Stored at key 70.
            parameterSetDefinitions.Add(70, parameterDefinitionValue);

            // voltageMin is the first entry classified as FW_PARAMETER. Apart from that
            // classification, its initializer has the same shape as the PARAMETER entries. The
            // default is 0.98249 V, shown to two decimals.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 42,   //7142
                Description = "voltageMin",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Voltage Min",
                TextGerman = "Voltage Min",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Minimum Voltage used to start turning the motor.",
                HelpTextGerman = "Minimum Voltage used to start turning the motor.",

                PCOrder = 71,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "V",
                NumericPrecision = 2,
                DefaultValue = 0.98249m,
            };
            // Stored at key 71. Key 72 is left unused, and the next entry sits at 73.
            parameterSetDefinitions.Add(71, parameterDefinitionValue);

            // This is a calculated value. Its default 0.4355 is close to the clamp default 0.65
            // times the 0.667 clamp-to-coil factor (≈0.434).
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 84,   //7184
                Description = "motorDcCoilResistance",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Motor DC Coil Resistance",
                TextGerman = "Motor DC Coil Resistance",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Calculated DC Resistance",
                HelpTextGerman = "Calculated DC Resistance",

                PCOrder = 73,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Ω",
                NumericPrecision = 2,
                DefaultValue = 0.4355m,
            };
            // Stored at key 73.
            parameterSetDefinitions.Add(73, parameterDefinitionValue);

            // This is also calculated: 0.5 × 0.667 ≈ 0.334, against a default of 0.335.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 85,   //7185
                Description = "motorAcCoilResistance",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Motor AC Coil Resistance",
                TextGerman = "Motor AC Coil Resistance",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Calculated AC Resistance",
                HelpTextGerman = "Calculated AC Resistance",

                PCOrder = 74,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Ω",
                NumericPrecision = 2,
                DefaultValue = 0.335m,
            };
            // Stored at key 74, after the DC coil resistance. Neither coil-resistance ID is among
            // the base-calculation IDs, while the clamp values and the factor they relate to are.
            parameterSetDefinitions.Add(74, parameterDefinitionValue);

            // voltageRequiredForAcceleration is a FW_PARAMETER, unsigned 16-bit at Scaling -10,
            // unit V. Its default 0.18817 has more digits than its NumericPrecision of 2.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 49,   //7149
                Description = "voltageRequiredForAcceleration",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -10,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Voltage Required For Acceleration",
                TextGerman = "Voltage Required For Acceleration",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Voltage used for acceleration of actuator",
                HelpTextGerman = "Voltage used for acceleration of actuator",

                PCOrder = 75,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "V",
                NumericPrecision = 2,
                DefaultValue = 0.18817m,
            };
            // Stored at key 75.
            parameterSetDefinitions.Add(75, parameterDefinitionValue);

            // motorVoltageConstant is unsigned 16-bit with Scaling -16, unit Vs/Rev.
            // NumericPrecision 5 matches the five decimals of its default 0.18817.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 48,   //7148
                Description = "motorVoltageConstant",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Motor Voltage Constant",
                TextGerman = "Motor Voltage Constant",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Motor voltage constant",
                HelpTextGerman = "Motor voltage constant",

                PCOrder = 76,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Vs/Rev",
                NumericPrecision = 5,
                DefaultValue = 0.18817m,
            };
            // Stored at key 76.
            parameterSetDefinitions.Add(76, parameterDefinitionValue);

            // startingCurrent is a FW_PARAMETER: a signed 16-bit current at Scaling -9, default
            // 0.614 A. These are the same settings the PARAMETER currents above use.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 52,   //7152
                Description = "startingCurrent",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -9,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Starting Current",
                TextGerman = "Starting Current",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Voltage used for acceleration of actuator",
                HelpTextGerman = "Voltage used for acceleration of actuator",

                PCOrder = 77,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "A",
                NumericPrecision = 2,
                DefaultValue = 0.614m,
            };
            // Stored at key 77.
            parameterSetDefinitions.Add(77, parameterDefinitionValue);

            // lowerSpeedLimitForVoltageCalculation keeps its firmware name in Description, while
            // the label reads Speed Limit For Constant PWM. A search by label and a search by
            // Description find it under different names. The default is 30 Rev/s.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 45,   //7145
                Description = "lowerSpeedLimitForVoltageCalculation",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 0,
                Scaling = -6,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Speed Limit For Constant PWM",
                TextGerman = "Speed Limit For Constant PWM",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.",
                HelpTextGerman = "By undershooting this rotor speed limit on moving downwards, speed for calculating compensation voltage is kept at this limit.",

                PCOrder = 78,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Rev/s",
                NumericPrecision = 2,
                DefaultValue = 30,
            };
            // Stored at key 78.
            parameterSetDefinitions.Add(78, parameterDefinitionValue);

            // This is one of the few entries with a non-zero Min (0.2). Min and Max may still be
            // narrowed by SetMinMaxDataTypeLimits at the end.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 56,   //7156
                Description = "maxAcceleration",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0.2m,
                Max = 512,
                Scaling = -6,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Max Acceleration",
                TextGerman = "Max Acceleration",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).",
                HelpTextGerman = "Maximum allowed acceleration of the Rotor (rotational speed change per ms time slice).",

                PCOrder = 79,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "Rev/s*ms",
                NumericPrecision = 3,
                DefaultValue = 0.625m,
            };
            // Stored at key 79 with default 0.625 and three shown decimals. The default lies
            // inside Min 0.2 and Max 512.
            parameterSetDefinitions.Add(79, parameterDefinitionValue);

            // The range 0..359.9 degrees is in PC units; the firmware value is produced by the
            // scaling functions.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 57,   //7157
                Description = "optimalMotorAngle",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 359.9m,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Optimal Motor Angle",
                TextGerman = "Optimal Motor Angle",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference.",
                HelpTextGerman = "Angle between active and reactive current where the motor is most efficient. The controller will use this angle as reference.",

                PCOrder = 80,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "°",
                NumericPrecision = 3,
                DefaultValue = 13.732920m,
            };
            // Stored at key 80. The default 13.732920 has six decimals against a NumericPrecision
            // of 3.
            parameterSetDefinitions.Add(80, parameterDefinitionValue);

            // additionalMotorAngleForLowSpeed uses the same signed 16-bit width, Scaling -16 and
            // 0..359.9 range as the optimal angle. Per its help text, a third of the value applies
            // from two thirds of desired speed and fades out by full speed. With the default
            // 65.880°, that third is 21.96°.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 98,   //7198
                Description = "additionalMotorAngleForLowSpeed",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 359.9m,
                Scaling = -16,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Additional LowSpd Motor Angle",
                TextGerman = "Additional LowSpd Motor Angle",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed",
                HelpTextGerman = "Angle added to optimal motor angle for low speed phase. This additional angle is used to bed in controlled drive at start up to closed loop angular controlled at desired speed; 1/3 of this value is used beginning at 2/3 of desired speed (when closed loop control starts) and linear faded out until 3/3 of desired speed",

                PCOrder = 81,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "°",
                NumericPrecision = 3,
                DefaultValue = 65.880m,
            };
            // Stored at key 81.
            parameterSetDefinitions.Add(81, parameterDefinitionValue);

            // 16-bit padding at key 82. Its ID 7224 is the highest in this layout.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 124,   //7224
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

                PCOrder = 82,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 82, after the two angle entries.
            parameterSetDefinitions.Add(82, parameterDefinitionValue);

            // This is the only entry here combining a negative Scaling with a Multiplier (1000),
            // so both take part in the conversion.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 100,   //7200
                Description = "rotationsTillSlidingFriction",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.SIGNED,
                Bitcount = 32,
                Bitoffset = 0,
                Min = 0,
                Max = 200,
                Scaling = -6,
                Multiplier = 1000,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "rotationsTillSlidingFriction",
                TextGerman = "rotationsTillSlidingFriction",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Maximum allowed rotor frequency",
                HelpTextGerman = "Maximum allowed rotor frequency",

                PCOrder = 83,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "rev",
                NumericPrecision = 0,
                DefaultValue = 3,
            };
            // Stored at key 83 with Max 200 rev and a default of 3 whole revolutions, since
            // NumericPrecision is 0.
            parameterSetDefinitions.Add(83, parameterDefinitionValue);




            // FactoryParameterClassIS::csaSettings
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 58,   //7158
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Csa Gain",
                TextGerman = "Csa Gain",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Gain for current sense amplifier",
                HelpTextGerman = "Gain for current sense amplifier",

                PCOrder = 90,
                InputControl = EInputControl.COMBOBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() {
                    ECSAGainValue.Gain_10,
                    ECSAGainValue.Gain_20
                },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 20,
            };
            // csaGain is a FW_PARAMETER with a two-member combobox and value input disabled. Min
            // 10 and Max 20 bracket the two members, and DefaultValue 20 is a plain number. Its ID
            // 7158 appears in four base groups, each time with 7161 and one denominator.
            parameterSetDefinitions.Add(90, parameterDefinitionValue);

            // 8-bit padding at key 91 with ID 7159, following the 8-bit gain.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 59,   //7159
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 91.
            parameterSetDefinitions.Add(91, parameterDefinitionValue);

            // initialOffset is signed 16-bit with range 0..100 %, no scaling, and default 40.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 60,   //7160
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Initial Offset",
                TextGerman = "Initial Offset",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Initial offset value of current sense amplifier.",
                HelpTextGerman = "Initial offset value of current sense amplifier.",

                PCOrder = 92,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "%",
                NumericPrecision = 0,
                DefaultValue = 40,
            };
            // Stored at key 92.
            parameterSetDefinitions.Add(92, parameterDefinitionValue);

            // shuntValueCalibration is unsigned 16-bit at Scaling -12, unit mΩ, with Max 20 and
            // default 3.5 shown to five decimals. Its ID 7161 appears in five base groups: four
            // with 7158 and a denominator, and one alone.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 61,   //7161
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Shunt Value Calibration",
                TextGerman = "Shunt Value Calibration",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",
                HelpTextGerman = "Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",

                PCOrder = 93,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "mΩ",
                NumericPrecision = 5,
                DefaultValue = 3.5m,
            };
            // Stored at key 93. The four numerator/denominator pairs follow at keys 94 to 105.
            parameterSetDefinitions.Add(93, parameterDefinitionValue);

            // The numerators carry scaling functions but the paired denominators do not. The
            // denominator is an exponent: the factor is 292 / 2^13 ≈ 0.0356.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 62,   //7162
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "FactorIDc Numerator",
                TextGerman = "FactorIDc Numerator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.",
                HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.",

                PCOrder = 94,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 292,
            };
            // Stored at key 94. The numerators 7162, 7165, 7168 and 7171 are each followed by
            // their denominator. The first three pairs are also followed by an 8-bit padding with
            // the next ID, while the fourth pair's padding is 7190.
            parameterSetDefinitions.Add(94, parameterDefinitionValue);

            // The stored value is the exponent, not the divisor. 13 means 8192; 0 would mean a
            // divisor of 1.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 63,   //7163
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 13,
            };
            // Stored at key 95. The denominator 7163 is the entry listed with 7158 and 7161 among
            // the base IDs, not the numerator 7162. The same holds for the other three pairs.
            parameterSetDefinitions.Add(95, parameterDefinitionValue);

            // 8-bit padding at key 96, after the 8-bit denominator.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 64,   //7164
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 96.
            parameterSetDefinitions.Add(96, parameterDefinitionValue);

            // Per the help texts: 285 / 2^3 = 35.625.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 65,   //7165
                Description = "factor_numerator",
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Factor Numerator",
                TextGerman = "Factor Numerator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere.",
                HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere.",

                PCOrder = 97,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 285,
            };
            // Stored at key 97 with default 285. The raw 16-bit range of the numerator is 0 to
            // 65535.
            parameterSetDefinitions.Add(97, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 66,   //7166
                Description = "factor_denominator",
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
                TextEnglish = "Factor Denominator",
                TextGerman = "Factor Denominator",
                HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = 98,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 3,
            };
            // Stored at key 98. Default 3 gives a divisor of 2^3 = 8. ID 7166 forms the second
            // denominator group with 7158 and 7161.
            parameterSetDefinitions.Add(98, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 67,   //7167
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
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 99: the padding after the second pair.
            parameterSetDefinitions.Add(99, parameterDefinitionValue);

            // 4464 / 2^6 = 69.75.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 68,   //7168
                Description = "factor1_numerator",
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Factor1 Numerator",
                TextGerman = "Factor1 Numerator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",
                HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",

                PCOrder = 100,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 4464,
            };
            // Stored at key 100 with default 4464.
            parameterSetDefinitions.Add(100, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 69,   //7169
                Description = "factor1_denominator",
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
                TextEnglish = "Factor1 Denominator",
                TextGerman = "Factor1 Denominator",
                HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                GroupNameEnglish = "",
                GroupNameGerman = "",

                PCOrder = 101,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 6,
            };
            // Stored at key 101. Default 6 means a divisor of 2^6 = 64, and ID 7169 is in the
            // third denominator group.
            parameterSetDefinitions.Add(101, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 70,   //7170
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

                PCOrder = 102,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 102.
            parameterSetDefinitions.Add(102, parameterDefinitionValue);

            // 1578 / 2^5 = 49.3125.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 71,   //7171
                Description = "factor2_numerator",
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Factor2 Numerator",
                TextGerman = "Factor2 Numerator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",
                HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",

                PCOrder = 103,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1578,
            };
            // Stored at key 103 with default 1578.
            parameterSetDefinitions.Add(103, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 72,   //7172
                Description = "factor2_denominator",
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
                TextEnglish = "Factor2 Denominator",
                TextGerman = "Factor2 Denominator",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
                HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",

                PCOrder = 104,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 5,
            };
            // Stored at key 104. Default 5 gives a divisor of 2^5 = 32, and ID 7172 forms the last
            // denominator group.
            parameterSetDefinitions.Add(104, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 90,   //7190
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

                PCOrder = 105,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Padding at key 105 with ID 7190. Keys 106 to 109 stay free before the pole pairs at
            // 110.
            parameterSetDefinitions.Add(105, parameterDefinitionValue);




            // Min 1 keeps the pole pair count from being zero.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 91,   //7191
                Description = "numberOfPolePairs",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 1,
                Max = 255,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Number Of Pole Pairs",
                TextGerman = "Number Of Pole Pairs",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Number of pole pairs of rotor of the motor.",
                HelpTextGerman = "Number of pole pairs of rotor of the motor.",

                PCOrder = 110,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 2,
            };
            // Stored at key 110. Max 255 equals the largest unsigned 8-bit value, so together with
            // Min 1 the range covers every raw value except 0. The default is 2.
            parameterSetDefinitions.Add(110, parameterDefinitionValue);

            // The list starts empty and is filled in the loop after all definitions.
            // DisableComboboxShowValue together with ComboboxTextFormat controls what the user
            // sees.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 92,   //7192
                Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 59,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Bridge Driver Charge Current",
                TextGerman = "Bridge Driver Charge Current",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
                HelpTextGerman = "Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",

                PCOrder = 120,
                InputControl = EInputControl.COMBOBOX,
                EnableComboboxValueInput = false,  // Exclude combobox values from text box input for UI
                EnableComboboxValueEnter = true,
                DisableComboboxShowValue = true,
                ComboboxTextFormat = (String value) => {
                    // The enum name is turned into a number for display. The "Current_" prefix and
                    // "mA" are removed, and "_" becomes the current culture's decimal separator,
                    // so a name like Current_12_5mA shows as 12.5 or 12,5.
                    return value.Replace("Current_", "").Replace("mA", "").Replace("_", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToString());
                },
                ComboboxElements = new List<Enum>() { },
                Unit = "mA",
                NumericPrecision = 0,
                DefaultValue = 25,
            };
            // Stored at key 120. Max 59 allows 60 raw values, 0 through 59. ComboboxElements is
            // filled only in the loop after all definitions, so until then this entry's combobox
            // has no members. Its ID 7192 is the first one placed in the base list.
            parameterSetDefinitions.Add(120, parameterDefinitionValue);

            // Together with the trim selector this gives the actual charge current; per the help
            // text, when the value is 0 the selected current is halved.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 93,   //7193
                Description = "bdrvChargeCurrent_bdrvIchargeFullRange",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 1,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "bdrvIchargeFullRange",
                TextGerman = "bdrvIchargeFullRange",
                GroupNameEnglish = "",
                GroupNameGerman = "",

                HelpTextEnglish = "",
                HelpTextGerman = "",

                PCOrder = 121,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 121. Max 1 makes this 8-bit field a 0/1 switch, with default 0.
            parameterSetDefinitions.Add(121, parameterDefinitionValue);

            // This is the discharge counterpart of the charge selector, with the same width, range
            // 0..59, display settings and default 25. Its list is filled by the same loop from
            // EChargeDischargeCurrent, matched by ID 7194.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 94,   //7194
                Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 59,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Bridge Driver Discharge Current",
                TextGerman = "Bridge Driver Discharge Current",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
                HelpTextGerman = "Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",

                PCOrder = 122,
                InputControl = EInputControl.COMBOBOX,
                EnableComboboxValueInput = false,  // Exclude combobox values from text box input for UI
                EnableComboboxValueEnter = true,
                DisableComboboxShowValue = true,
                ComboboxTextFormat = (String value) => {
                    // This is the same display formatting as the charge current. Keep the two
                    // identical, because both use one enum.
                    return value.Replace("Current_", "").Replace("mA", "").Replace("_", CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator.ToString());
                },
                ComboboxElements = new List<Enum>() { },
                Unit = "mA",
                NumericPrecision = 0,
                DefaultValue = 25,
            };
            // Stored at key 122.
            parameterSetDefinitions.Add(122, parameterDefinitionValue);

            // Discharge full-range switch: 0 or 1, default 0, mirroring the charge switch.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 95,   //7195
                Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange",
                ParamClassificationEn = EParameterClassification.FW_PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 1,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "bdrvIdischargeFullRange",
                TextGerman = "bdrvIdischargeFullRange",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "",
                HelpTextGerman = "",

                PCOrder = 123,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 123.
            parameterSetDefinitions.Add(123, parameterDefinitionValue);

            // A Max of 25.5 with Multiplier 10 corresponds to a raw 255, the 8-bit maximum. The
            // default 3.6 corresponds to 36 ticks.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 96,   //7196
                Description = "bdrvDeadTime",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 25.5m,
                Scaling = 0,
                Multiplier = 10,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Dead Time",
                TextGerman = "Dead Time",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.",
                HelpTextGerman = "Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.",

                PCOrder = 124,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "0.5µs",
                NumericPrecision = 1,
                DefaultValue = 3.6m,
            };
            // Stored at key 124. Following the help text, the default of 36 ticks gives an
            // effective dead time of 36 / 2 = 18 ticks. At 10 ticks per microsecond, that is 1.8
            // µs.
            parameterSetDefinitions.Add(124, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 97,   //7197
                Description = "productionTestMode",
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
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Production Test Mode",
                TextGerman = "Production Test Mode",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Selects specific production test mode (0 to disable production test support)",
                HelpTextGerman = "Selects specific production test mode (0 to disable production test support)",

                PCOrder = 130,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 130. Default 0 keeps production test support disabled, according to
            // the help text.
            parameterSetDefinitions.Add(130, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 88,   //7188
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

                PCOrder = 131,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // 8-bit padding at key 131 with ID 7188.
            parameterSetDefinitions.Add(131, parameterDefinitionValue);

            // DefaultValue 2 is stored as a number, so it depends on the numeric values of the
            // ESensorType members.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 101,   //7201
                Description = "sensorType",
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
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Sensor Type",
                TextGerman = "Sensor Type",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",
                HelpTextGerman = "This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",

                PCOrder = 140,
                InputControl = EInputControl.COMBOBOX,
                ComboboxElements = new List<Enum>() {
                    ESensorType.NONE,
                    ESensorType.SINGLE,
                    ESensorType.DUAL,
                },
                EnableComboboxValueInput = false,
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 2,
            };
            // Stored at key 140. The combobox lists NONE, SINGLE and DUAL, and value input is
            // disabled, so only those members can be chosen in the combobox.
            parameterSetDefinitions.Add(140, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 102,   //7202
                Description = "invertSensor",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 1,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Invert Sensor",
                TextGerman = "Invert Sensor",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",
                HelpTextGerman = "If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",

                PCOrder = 141,
                InputControl = EInputControl.CHECKBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1,
            };
            // Stored at key 141: a CHECKBOX over an 8-bit field with range 0..1 and default 1.
            parameterSetDefinitions.Add(141, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 103,   //7203
                Description = "speedFactorSlow",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = -7,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Speed Factor Slow Mode",
                TextGerman = "Speed Factor Slow Mode",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",

                PCOrder = 142,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "%",
                NumericPrecision = 3,
                DefaultValue = 0.95m,
            };
            // Stored at key 142: range 0..100 %, Scaling -7, three shown decimals, default 0.95.
            parameterSetDefinitions.Add(142, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 104,   //7204
                Description = "speedFactorFast",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Speed Factor Fast Mode",
                TextGerman = "Speed Factor Fast Mode",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
                HelpTextGerman = "To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",

                PCOrder = 143,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "%",
                NumericPrecision = 3,
                DefaultValue = 0.95m,
            };
            // Stored at key 143, with the same range, precision and default as the slow factor and
            // Scaling 0.
            parameterSetDefinitions.Add(143, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 105,   //7205
                Description = "impulseTimeoutInTicks",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 1000,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Impulse Timeout",
                TextGerman = "Impulse Timeout",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",

                PCOrder = 144,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "ms",
                NumericPrecision = 2,
                DefaultValue = 800,
            };
            // Stored at key 144: Max 1000 ms, default 800.
            parameterSetDefinitions.Add(144, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 106,   //7206
                Description = "impulseTimeoutAfterStartInTicks",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 65535,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Impulse Timeout After Start",
                TextGerman = "Impulse Timeout After Start",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
                HelpTextGerman = "Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",

                PCOrder = 145,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "ms",
                NumericPrecision = 2,
                DefaultValue = 1200,
            };
            // Stored at key 145. Max 65535 is the full unsigned 16-bit range, and the default is
            // 1200.
            parameterSetDefinitions.Add(145, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 107,   //7207
                Description = "directionMismatchTimeoutInTicks",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 65535,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Direction Mismatch Timeout",
                TextGerman = "Direction Mismatch Timeout",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Direction mismatch timeout",
                HelpTextGerman = "Direction mismatch timeout",

                PCOrder = 146,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "ms",
                NumericPrecision = 2,
                DefaultValue = 3000,
            };
            // Stored at key 146. The default 3000 lies within the full 16-bit Max of 65535.
            parameterSetDefinitions.Add(146, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 108,   //7208
                Description = "factAdaptiveTimeoutOn",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 1,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Adaptive Timeout",
                TextGerman = "Adaptive Timeout",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.",
                HelpTextGerman = "If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.",

                PCOrder = 147,
                InputControl = EInputControl.CHECKBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 1,
            };
            // Stored at key 147: a checkbox over 0..1, default 1. Per its help text it switches
            // the factor that follows on or off.
            parameterSetDefinitions.Add(147, parameterDefinitionValue);

            // An 8-bit field with Max 31.87: 255 / 8 = 31.875 at Scaling −3.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 109,   //7209
                Description = "factAdaptiveTimeout",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 31.87m,
                Scaling = -3,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Factor Adaptive Timeout",
                TextGerman = "Factor Adaptive Timeout",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",
                HelpTextGerman = "These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",

                PCOrder = 148,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "ms",
                NumericPrecision = 3,
                DefaultValue = 2,
            };
            // Stored at key 148 with default 2. The help text maps an input of 5 to a 500% change
            // between pulses, so the default 2 corresponds to 200%.
            parameterSetDefinitions.Add(148, parameterDefinitionValue);

            // Max 255 is narrower than the 16-bit field, so values above it are rejected in the
            // tool, not by the width.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 110,   //7210
                Description = "minSpeedFastMode",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 255,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = null,
                ConvertFunctionToPC = null,
                TextEnglish = "Min Speed Fast Mode",
                TextGerman = "Min Speed Fast Mode",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",
                HelpTextGerman = "A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",

                PCOrder = 149,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "imp/s",
                NumericPrecision = 0,
                DefaultValue = 25,
            };
            // Stored at key 149 with default 25 imp/s.
            parameterSetDefinitions.Add(149, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 111,   //7211
                Description = "factFromLastSpeed1Imp",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = -7,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Fact Last Speed - 1st Imp",
                TextGerman = "Fact Last Speed - 1st Imp",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",
                HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",

                PCOrder = 150,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "%",
                NumericPrecision = 2,
                DefaultValue = 10,
            };
            // Stored at key 150 with default 10 %, within 0..100.
            parameterSetDefinitions.Add(150, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 112,   //7212
                Description = "factFromLastSpeed2Imp",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 16,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = -7,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Fact Last Speed - 2nd Imp",
                TextGerman = "Fact Last Speed - 2nd Imp",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration",
                HelpTextGerman = "Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration",

                PCOrder = 151,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "%",
                NumericPrecision = 2,
                DefaultValue = 25,
            };
            // Stored at key 151 with default 25 %. This is the second-impulse counterpart of the
            // first-impulse factor.
            parameterSetDefinitions.Add(151, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 113,   //7213
                Description = "sleepModeSampleDelay",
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Sleep Mode Sample Delay",
                TextGerman = "Sleep Mode Sample Delay",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",
                HelpTextGerman = "Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",

                PCOrder = 152,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "µs",
                NumericPrecision = 0,
                DefaultValue = 2001,
            };
            // Stored at key 152 with default 2001 µs. Min and Max are 0, so no range is stated
            // here.
            parameterSetDefinitions.Add(152, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 114,   //7214
                Description = "impulsesPerMechanicalRevolution",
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
                TextEnglish = "Impulses per Mech Rev",
                TextGerman = "Impulses per Mech Rev",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Conversion factor impulses to motor revolutions",
                HelpTextGerman = "Conversion factor impulses to motor revolutions",

                PCOrder = 153,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "imp/rev",
                NumericPrecision = 0,
                DefaultValue = 2,
            };
            // Stored at key 153 with default 2 impulses per revolution and no conversion
            // functions.
            parameterSetDefinitions.Add(153, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 115,   //7215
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

                PCOrder = 154,
                InputControl = EInputControl.TEXTBOX,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // 8-bit padding at key 154, after the 8-bit impulses value.
            parameterSetDefinitions.Add(154, parameterDefinitionValue);




            // This and the three entries after it are signed 8-bit values without conversion. Each
            // holds a raw value from −128 to 127 and defaults to 0.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 116,   //7216
                Description = "calibrationValuesVcp.offset",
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
                TextEnglish = "VCP Offset",
                TextGerman = "VCP Offset",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Offset correction of Vcp (charge pump voltage) measurement",
                HelpTextGerman = "Offset correction of Vcp (charge pump voltage) measurement",

                PCOrder = 160,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 160.
            parameterSetDefinitions.Add(160, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 117,   //7217
                Description = "calibrationValuesVcp.gain",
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
                TextEnglish = "VCP Gain",
                TextGerman = "VCP Gain",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Gain correction of Vcp (charge pump voltage) measurement",
                HelpTextGerman = "Gain correction of Vcp (charge pump voltage) measurement",

                PCOrder = 161,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 161.
            parameterSetDefinitions.Add(161, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 118,   //7218
                Description = "calibrationValuesVmon.offset",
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
                TextEnglish = "Vmon Offset",
                TextGerman = "Vmon Offset",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Offset correction of Vmon (monitoring voltage) measurement",
                HelpTextGerman = "Offset correction of Vmon (monitoring voltage) measurement",

                PCOrder = 162,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 162.
            parameterSetDefinitions.Add(162, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 119,   //7219
                Description = "calibrationValuesVmon.gain",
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
                TextEnglish = "Vmon Gain",
                TextGerman = "Vmon Gain",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Gain correction of Vmon (monitoring voltage) measurement",
                HelpTextGerman = "Gain correction of Vmon (monitoring voltage) measurement",

                PCOrder = 163,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "",
                NumericPrecision = 0,
                DefaultValue = 0,
            };
            // Stored at key 163, closing the four calibration bytes.
            parameterSetDefinitions.Add(163, parameterDefinitionValue);

            // The default 31 V lies above the 29.93 V top of the rated range quoted in the help
            // text.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 120,   //7220
                Description = "upperVccLimit",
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Upper Vcc Limit",
                TextGerman = "Upper Vcc Limit",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Upper VCC voltage limit for fault triggering. It//s used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]",
                HelpTextGerman = "Upper VCC voltage limit for fault triggering. It//s used to ensure no microcontroller damage. rated output voltage of DMP240: 28.5 +/- 5% = [27.01, ..., 29.93]",

                PCOrder = 170,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "V",
                NumericPrecision = 0,
                DefaultValue = 31,
            };
            // Stored at key 170. The range is 0..100 V, shown without decimals.
            parameterSetDefinitions.Add(170, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 121,   //7221
                Description = "lowerVccLimit",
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
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "Lower Vcc Limit",
                TextGerman = "Lower Vcc Limit",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Lower VCC voltage limit for fault triggering. It//s the lower limit for a working microcontroller.",
                HelpTextGerman = "Lower VCC voltage limit for fault triggering. It//s the lower limit for a working microcontroller.",

                PCOrder = 171,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "V",
                NumericPrecision = 0,
                DefaultValue = 15,
            };
            // Stored at key 171. With the two defaults, the accepted supply lies between 15 V and
            // 31 V.
            parameterSetDefinitions.Add(171, parameterDefinitionValue);

            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 122,   //7222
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

                PCOrder = 172,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "ms",
                NumericPrecision = 0,
                DefaultValue = 5000,
            };
            // Stored at key 172: default 5000 ms, Max 10000.
            parameterSetDefinitions.Add(172, parameterDefinitionValue);

            // This is an 8-bit field limited to 0..100 percent.
            parameterDefinitionValue = new SParameterDefinition {
                ParameterID = formularOffset + 123,   //7223
                Description = "lockInAmpMaxAmplitude",
                ParamClassificationEn = EParameterClassification.PARAMETER,
                ParameterTypeEn = EFWParameterType.PARAMETER,
                ParameterList = null,
                SignedEn = ESigned.UNSIGNED,
                Bitcount = 8,
                Bitoffset = 0,
                Min = 0,
                Max = 100,
                Scaling = 0,
                Multiplier = 0,
                ACL = EAccessControls.READ_WRITE,
                CustomerVisibility = EAccessControls.NO_ACCESS,
                ConvertFunctionToFW = ScaleToFWFunction,
                ConvertFunctionToPC = ScaleToPCFunction,
                TextEnglish = "lockInAmpMaxAmplitude",
                TextGerman = "lockInAmpMaxAmplitude",
                GroupNameEnglish = "",
                GroupNameGerman = "",
                HelpTextEnglish = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.",
                HelpTextGerman = "Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.",

                PCOrder = 173,
                InputControl = EInputControl.TEXTBOX,
                EnableComboboxValueInput = false,
                ComboboxElements = new List<Enum>() { },
                Unit = "%",
                NumericPrecision = 0,
                DefaultValue = 14,
            };
            // Stored at key 173, the last and highest key. The top-level list now holds every
            // entry of the 0.3.0 layout.
            parameterSetDefinitions.Add(173, parameterDefinitionValue);
            #endregion //structure definition

            #region Add specific Production Test Mode parameters
            // Charge and discharge combobox lists are declared empty and are only filled here,
            // after all definitions exist. Only the element's list is changed, never the
            // SortedList itself, so enumerating while doing it is allowed.
            foreach (KeyValuePair<int, SParameterDefinition> parameter in parameterSetDefinitions)
            {
                #region Set Production Test Parameters
                // Fill the charge/discharge current selections
                if (parameter.Value.ParameterID == (formularOffset + 92)) 
                {
                    // Every EChargeDischargeCurrent value is appended in enum declaration order. A
                    // second build creates fresh lists, so entries do not pile up across rebuilds.
                    parameter.Value.ComboboxElements.AddRange((Enum.GetValues(typeof(EChargeDischargeCurrent))).Cast<Enum>().ToList());
                }
                // This is the same fill for the discharge selector (7194). It must stay in step
                // with the charge selector, because both share one enum and one text format.
                if (parameter.Value.ParameterID == (formularOffset + 94))
                {
                    // This is the same append as for 7192, applied to the discharge selector 7194.
                    // Both checks run for every entry, and at most one can match a given entry
                    // because the IDs differ. An entry that reused either ID would have its list
                    // filled too.
                    parameter.Value.ComboboxElements.AddRange((Enum.GetValues(typeof(EChargeDischargeCurrent))).Cast<Enum>().ToList());
                }
                #endregion
            }
            #endregion
            // The Where filter only compares against entries already in the list, not within the
            // same array. The Distinct at the end is what guarantees each ID appears once.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 92 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7192
            // 7194 is added after 7192, so the two selectors head the base list in that order.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 94 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7194

            // Base parameters: this are some configuration parameter that are needed to have identical based parameter
            // files. They just but have no directly influence to the factory parameters image, but they influence
            // the content of the application parameter image.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 53, formularOffset + 79, formularOffset + 80, formularOffset + 81 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7153, 7179, 7180, 7181
            // This array overlaps earlier ones, and its IDs are dropped as already present. The
            // grouping records which inputs belong to one derived value, not new entries.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 80, formularOffset + 81 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7180, 7181
            // 7180 is already present, so only 7182 is appended.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 80, formularOffset + 82 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7180, 7182
            // Only 7151 is new here; 7153, 7180 and 7182 are already in the list.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 53, formularOffset + 51, formularOffset + 80, formularOffset + 82 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7153, 7151, 7180, 7182
            // Both 7147 and 7139 are new and are appended in that order.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 47, formularOffset + 39 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7147, 7139
            // Only 7183 is new; the other three IDs are already in the list.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 53, formularOffset + 83, formularOffset + 80, formularOffset + 81 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7153, 7183, 7180, 7181
            // All three IDs, 7158, 7161 and 7163, are new and are appended.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 58, formularOffset + 61, formularOffset + 63 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7158, 7161, 7163
            // Only 7166 is new.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 58, formularOffset + 61, formularOffset + 66 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7158, 7161, 7166
            // Only 7169 is new.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 58, formularOffset + 61, formularOffset + 69 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7158, 7161, 7169
            // Only 7172 is new.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 58, formularOffset + 61, formularOffset + 72 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7158, 7161, 7172
            // 7161 is already present, so nothing is added. After all groups the list holds 17
            // IDs: 7192, 7194, 7153, 7179, 7180, 7181, 7182, 7151, 7147, 7139, 7183, 7158, 7161,
            // 7163, 7166, 7169, 7172.
            lstBaseParameterFWCalc.AddRange(new int[] { formularOffset + 61 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));  // 7161
            // Distinct keeps first-occurrence order, so the list order follows the order in which
            // the IDs were first added above.
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();

            // Data-type limits are applied to the tree before it is flattened and stored, so the
            // flat and nested views carry the same Min and Max.
            parameterSetDefinitions = SetMinMaxDataTypeLimits(parameterSetDefinitions, true);
            // Remove-then-Add replaces any earlier build for this version; Dictionary.Add would
            // throw on an existing key. The same pattern repeats for each of the three stores.
            if (oParameterSetDefinitionsDict.ContainsKey(parameterVersion))
            {
                // Drops the flat structure from any earlier build of 0.3.0.
                oParameterSetDefinitionsDict.Remove(parameterVersion);
            }
            // The flat structure is built from the already-limited tree, so it must come after
            // SetMinMaxDataTypeLimits.
            oParameterSetDefinitionsDict.Add(parameterVersion, GetFlatParameterStructure(parameterSetDefinitions, parameterVersion));

            // Applies the same replace pattern to the nested tree.
            if (oParameterSetDefinitions.ContainsKey(parameterVersion))
            {
                // Drops the previous tree for 0.3.0.
                oParameterSetDefinitions.Remove(parameterVersion);
            }
            // Stores the tree returned by SetMinMaxDataTypeLimits, the same object that was
            // flattened just above. Its entries' combobox lists were filled before the limits were
            // applied.
            oParameterSetDefinitions.Add(parameterVersion, parameterSetDefinitions);

            // Applies the same replace pattern to the list of calculation inputs.
            if (ParameterBaseFWCalculation.ContainsKey(parameterVersion))
            {
                // After this removal no entry for 0.3.0 remains, so the Add below cannot collide.
                ParameterBaseFWCalculation.Remove(parameterVersion);
            }
            // The list stored here is the local instance, so later changes to it through the
            // dictionary affect this version only.
            ParameterBaseFWCalculation.Add(parameterVersion, lstBaseParameterFWCalc);
        }
        #endregion

    }
}
