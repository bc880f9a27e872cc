/*
 * Builds the description of the factory parameter image for firmware release 1.5.0: for each
 * parameter it sets an ID, bit width and offset, signedness, limits, conversion delegates, access
 * rights, labels, input control and default value. The single method first registers the image
 * size under the version key and returns early on a lazy load. Otherwise it fills a SortedList
 * keyed by ordering slots, in which each complex entry carries its own SortedList of bit elements,
 * and it adds every child to its container before setting the container's remaining attributes. It
 * then fills the combobox lists of the two current selectors, gathers the IDs used as firmware
 * calculation bases, and passes the set through SetMinMaxDataTypeLimits. Finally it stores the
 * nested set, its flat form and the base ID list under the same Version in three shared
 * dictionaries, replacing any earlier entry.
 */
using System.Collections.Generic;

namespace GarroVik.Communication.LIN.ParameterImage
{
	using System;
	using System.Linq;
	using System.Runtime.CompilerServices;
	using GarroVik.Communication.Base.DataTypes;
	using GarroVik.FlashTool.DataTypes;

	public partial class FactoryParameterDMS : IFactoryParameter
	{	
		/// <summary>
		/// Synchronized locks on this instance, so two threads cannot build or replace the entries
		/// for this release at the same time.
		/// </summary>
		[MethodImpl(MethodImplOptions.Synchronized)]
		private void BuildParameterStructure150(bool lazyLoad = false)
		{
			// Every ParameterID in this release is this base plus a fixed offset. The offset, not
			// the position in the list, identifies a parameter, so IDs do not have to rise in the
			// order they are built.
			const int baseIndex = 7100;
		
			// This version is the key under which every registry below stores this layout. All of
			// them must use the same value.
			Version currentFirmwareVersion = new Version(1, 5, 0);
			// The check keeps repeated calls, lazy or full, from adding the same key twice.
			if (!dictFactoryImageSizes.ContainsKey(currentFirmwareVersion))
			{
				// The image size is registered before the lazy-load exit, so the flashing tool
				// knows the size even when the layout is never built.
				dictFactoryImageSizes.Add(currentFirmwareVersion, C_FACTORY_IMAGE_SIZE);
			}
			
			// Do not 'build' parameter structure when it's not needed since it slows down the program start!
			if (lazyLoad)
			{
				// An early return leaves every other registry untouched for this version. A later
				// call with lazyLoad false fills them in.
				return;
			}
		
			// Collects the parameter IDs that firmware-side value conversion depends on. It is
			// stored per version at the end of the method.
			List<int> lstBaseParameterFWCalc = new List<int>();
			// This is the top-level layout. Keys are ordering slots, and SortedList.Add throws on
			// a duplicate key, so every slot used below must be unique.
			var parameterSetDefinitionFactoryParameters_DMS150 = new SortedList<int, SParameterDefinition>();
		
			#region Parameter Definition

			// Set parameter ID 7100 "app_firmware_identity" (Complex)
			var parameterApp_Firmware_Identity = new SParameterDefinition()
			{
				ParameterID                   = 0 + baseIndex,
				Description                   = "app_firmware_identity",
				ParamClassificationEn         = EParameterClassification.PARAMETER,
				ParameterTypeEn               = EFWParameterType.COMPLEX,
			};

				// 4 Bit variant
				var subParameterProductVariant = new SParameterDefinition()
				{
					ParameterID = parameterApp_Firmware_Identity.ParameterID + 1,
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
					InputControl  = EInputControl.COMBOBOX,
                    ComboboxElements  = new List<Enum> { EInternalProductVariant_Standard.STANDARD },
					EnableComboboxValueInput = true,
                    Unit = "",
					NumericPrecision = 0,
					DefaultValue = Convert.ToDecimal(EInternalProductVariant_Standard.STANDARD)
				};
				

			    // 12 Bit variant
				var subParameterProductType = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 2,
                    Description                   = "productType",
                    ParamClassificationEn         = EParameterClassification.PARAMETER,
                    ParameterTypeEn               = EFWParameterType.BITELEMENT,
                    ParameterList                 = null,
                    SignedEn                      = ESigned.UNSIGNED,
                    Bitcount                      = 12,
                    Bitoffset                     = 4,
                    Min                           = 0,
                    Max                           = 0,
                    Scaling                       = 0,
                    Multiplier                    = 0,
                    ACL                           = EAccessControls.READ_WRITE,
                    CustomerVisibility            = EAccessControls.NO_ACCESS,
                    ConvertFunctionToFW           = null,
                    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Product Type",
                    TextGerman                    = "Product Type",
                    HelpTextEnglish               = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.",
                    HelpTextGerman                = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.", 
                    GroupNameEnglish              = "",
                    GroupNameGerman               = "",
                    PCOrder                       = 2,
                    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements  = new List<Enum> { EInternalProductType.UNKNOWN, EInternalProductType.DMS_GENERIC,
                                                 EInternalProductType.DMS_DMD500, EInternalProductType.DMS_DMD660, EInternalProductType.DMS_DMG90 },
				    EnableComboboxValueInput = true,
                    Unit = "",
                    NumericPrecision = 0,
				    DefaultValue = Convert.ToDecimal(EInternalProductType.DMS_GENERIC)
				};


				// 8 Bit variant
				var subParameterFirmwareType = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 3,
				    Description                   = "firmwareType",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 16,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Firmware Type",
				    TextGerman                    = "Firmware Type",
				    HelpTextEnglish               = "Firmware Type",
				    HelpTextGerman                = "Firmware Type", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 3,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements  = new List<Enum> { EFWPlatformType.UNKNOWN, EFWPlatformType.OFFICE_PLATFORM, EFWPlatformType.OFFICE_MODULEKIT,
                                                EFWPlatformType.HOME_CARE_PLATFORM, EFWPlatformType.HOME_MODULEKIT, EFWPlatformType.HANDSET_PLATFORM },
				    EnableComboboxValueInput = true,
				    Unit = "",
				    NumericPrecision = 0,
				    DefaultValue = Convert.ToDecimal(EFWPlatformType.OFFICE_MODULEKIT)
				};


				// 4 Bit variant
				var subParameterProductLine = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 4,
				    Description                   = "productLine",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 4,
				    Bitoffset                     = 24,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Product Line",
				    TextGerman                    = "Product Line",
				    HelpTextEnglish               = "Product Line",
				    HelpTextGerman                = "Product Line", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 4,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements  = new List<Enum> { EProductLine.UNKNOWN, EProductLine.OFFICE, EProductLine.HOME_CARE, EProductLine.HANDSET },
				    EnableComboboxValueInput = true,
				    Unit = "",
				    NumericPrecision = 0,
				    DefaultValue = Convert.ToDecimal(EProductLine.OFFICE)
				};

				// 1 Bit variant
				var subParameterProductVariantApplicable = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 151,
				    Description                   = "productVariantApplicable",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 28,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "productVariantApplicable",
				    TextGerman                    = "productVariantApplicable",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Field productVariant is applicable (may be evaluated / used in consistency checks)",
				    HelpTextGerman                = "Field productVariant is applicable (may be evaluated / used in consistency checks)", 
				    PCOrder                       = 5,
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements  = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				// 1 Bit variant
				var subParameterProductTypeApplicable = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 152,
				    Description                   = "productTypeApplicable",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1, 
				    Bitoffset                     = 29, 
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "productTypeApplicable", 
				    TextGerman                    = "productTypeApplicable", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Field productType is applicable (may be evaluated / used in consistency checks).",
				    HelpTextGerman                = "Field productType is applicable (may be evaluated / used in consistency checks).", 
				    PCOrder                       = 6, 
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements  = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// 1 Bit variant
				var subParameterFirmwareTypeApplicable = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 153,
				    Description                   = "firmwareTypeApplicable",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1, 
				    Bitoffset                     = 30, 
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "firmwareTypeApplicable", 
				    TextGerman                    = "firmwareTypeApplicable", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Field firmwareType is applicable (may be evaluated / used in consistency checks).",
				    HelpTextGerman                = "Field firmwareType is applicable (may be evaluated / used in consistency checks).", 
				    PCOrder                       = 7, 
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements  = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// 1 Bit variant
				var subParameterProductLineApplicable = new SParameterDefinition()
				{
				    ParameterID                   = parameterApp_Firmware_Identity.ParameterID + 154,
				    Description                   = "productLineApplicable",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1, 
				    Bitoffset                     = 31, 
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "productLineApplicable", 
				    TextGerman                    = "productLineApplicable", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Field productLine is applicable (may be evaluated / used in consistency checks).",
				    HelpTextGerman                = "Field productLine is applicable (may be evaluated / used in consistency checks).", 
				    PCOrder                       = 8, 
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements  = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};


			    // The sub-fields tile the 32-bit identity word with no gap or overlap: 4 + 12 + 8
			    // + 4 bits at offsets 0, 4, 16 and 24, then four 1-bit flags at 28 to 31, which
			    // makes 32 bits in total. Changing any Bitcount means shifting the offsets that
			    // follow it.
			    parameterApp_Firmware_Identity.ParameterList = new SortedList<int, SParameterDefinition>
			        {
			            {
			                1, subParameterProductVariant
			            },
			            {
			                2, subParameterProductType
			            },
			            {
			                3, subParameterFirmwareType
			            },
			            {
			                4, subParameterProductLine
			            },
			            {
			                5, subParameterProductVariantApplicable
			            },
			            {
			                6, subParameterProductTypeApplicable
			            },
			            {
			                7, subParameterFirmwareTypeApplicable
			            },
			            {
			                8, subParameterProductLineApplicable
			            },
			        };

			    // A complex parameter is created with only its ID, name and type. Its remaining
			    // attributes are assigned here, after the children exist. Bitcount 32 must equal
			    // the sum of the child widths.
			    parameterApp_Firmware_Identity.SignedEn                 = ESigned.UNSIGNED;
			    // This width must cover the highest child bit: offset 31 plus width 1 gives 32.
			    parameterApp_Firmware_Identity.Bitcount                 = 32;
			    // Like every top-level entry in this release, the container starts at offset 0.
			    // The positions that matter are those of the eight children, which give their own
			    // Bitoffset values in the span from 0 for productVariant up to 31 for
			    // productLineApplicable.
			    parameterApp_Firmware_Identity.Bitoffset                = 0;
			    // No range is given for the word as a whole. No entry in this group sets an
			    // explicit numeric range either: productVariant, productType, firmwareType and
			    // productLine keep Min and Max at 0 and offer combobox lists, and the four
			    // applicable flags are checkboxes.
			    parameterApp_Firmware_Identity.Min                      = 0;
			    // The 0 stays as written at this point. The whole nested set, including this
			    // container, goes through SetMinMaxDataTypeLimits with the flag true before it is
			    // stored, so that call is the first to see this entry after it is built.
			    parameterApp_Firmware_Identity.Max                      = 0;
			    // No scale is set at the container level. In this release, non-zero Scaling
			    // appears only on plain PARAMETER entries such as shuntValueCalibration (-12),
			    // speedFactorSlow (-7) and the lock-in coefficients (-15 and -12). No container or
			    // bit element uses one.
			    parameterApp_Firmware_Identity.Scaling                  = 0;
			    // Only one entry in this release has a non-zero Multiplier: bdrvDeadTime, with 20.
			    // Containers and bit elements all leave it at 0, so nothing in this identity word
			    // is multiplied.
			    parameterApp_Firmware_Identity.Multiplier               = 0;
			    // The container is writable, like all of its children. In this layout only the
			    // eight productionInfo words are limited to READ. Every other entry, container or
			    // leaf, is READ_WRITE.
			    parameterApp_Firmware_Identity.ACL                      = EAccessControls.READ_WRITE;
			    // NO_ACCESS is used on every entry in this release, so no factory parameter here
			    // is given any customer visibility. A new entry that should be visible to
			    // customers would be the first in this layout to differ.
			    parameterApp_Firmware_Identity.CustomerVisibility       = EAccessControls.NO_ACCESS;
			    // No conversion delegate is set on the container, and none of the eight identity
			    // children has one either. In this layout the scale functions are attached to
			    // leaves such as csaGain, initialOffset and the drive timing values, and to the
			    // two full-range bits.
			    parameterApp_Firmware_Identity.ConvertFunctionToFW      = null;
			    // Both conversion directions stay null together. Throughout this layout, every
			    // entry that sets ConvertFunctionToFW also sets ConvertFunctionToPC, and every
			    // entry without one has neither.
			    parameterApp_Firmware_Identity.ConvertFunctionToPC      = null;
			    // The label is empty, as it is on the other four containers. The texts a user
			    // reads here are the children's, such as Product Variant, Product Type, Firmware
			    // Type and Product Line.
			    parameterApp_Firmware_Identity.TextEnglish              = "";
			    // German texts in this release are the same strings as the English ones, so both
			    // are empty here. A label change elsewhere in this file is made in both properties
			    // to keep each pair equal.
			    parameterApp_Firmware_Identity.TextGerman               = "";
			    // The group is empty. Only two entries in this release carry a group name,
			    // defaultNodeId and defaultNumberOfNodesInNetwork, and both use Developer Feature.
			    parameterApp_Firmware_Identity.GroupNameEnglish         = "";
			    // The German group name is kept equal to the English one, as every group name pair
			    // in this release is.
			    parameterApp_Firmware_Identity.GroupNameGerman          = "";
			    // PCOrder 0 and empty texts are used because the container itself is not shown as
			    // an editable field. Only its children carry labels.
			    parameterApp_Firmware_Identity.PCOrder                  = 0;
			    // A container keeps an empty combobox list rather than null, like every leaf in
			    // this layout.
			    parameterApp_Firmware_Identity.InputControl             = EInputControl.TEXTBOX;
                // Each definition gets its own new list, so no two entries share a combobox list.
                // The AddRange in the dependency loop therefore grows only the two selector lists
                // it targets and leaves this one empty.
                parameterApp_Firmware_Identity.ComboboxElements         = new List<Enum>();
			    // The container has no unit. Units such as ms, mA, V, %, µs and imp/s appear only
			    // on leaf entries.
			    parameterApp_Firmware_Identity.Unit                     = "";
			    // Zero decimals. Non-zero NumericPrecision appears only on plain parameters, for
			    // example 5 for shuntValueCalibration, 4 for the lock-in coefficients and 2 for
			    // the impulse timeouts.
			    parameterApp_Firmware_Identity.NumericPrecision         = 0;
			    // The word-level default is 0. The children carry their own defaults: STANDARD for
			    // productVariant, DMS_GENERIC for productType, OFFICE_MODULEKIT for firmwareType
			    // and OFFICE for productLine, each turned into a decimal with Convert.ToDecimal.
			    // The four applicable flags default to 0.
			    parameterApp_Firmware_Identity.DefaultValue             = 0;

                #region Parameter List

			    // Slot 0 places the identity word first in the set.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(0, parameterApp_Firmware_Identity);

				#endregion


				// Set parameter ID 7106 "serial" (Parameter)
				var parameterSerial = new SParameterDefinition()
				{
				    ParameterID                   = 6 + baseIndex,
				    Description                   = "serial",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Serial",
				    TextGerman                    = "Serial",
				    GroupNameEnglish              = "",
					GroupNameGerman               = "",
				    HelpTextEnglish               = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).",
                    HelpTextGerman                = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).", 
				    PCOrder                       = 10,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
                    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // Serial is stored as 32 unsigned bits with no limits. Min and Max of 0 leave the
			    // bounds to SetMinMaxDataTypeLimits at the end of the method.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(10, parameterSerial);

				#endregion

				// Set parameter ID 7173 "hardwareRevision" (Parameter)
				var parameterHardwareRevision = new SParameterDefinition()
				{
				    ParameterID                   = 73 + baseIndex,
				    Description                   = "hardwareRevision",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Hardware Revision",
				    TextGerman                    = "Hardware Revision",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextGerman                = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)",
                    HelpTextEnglish               = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)", 
                    PCOrder                       = 11,
                    InputControl                  = EInputControl.TEXTBOX,
				    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 1
				};

				#region Parameter List

			    // The hardware revision defaults to 1, not 0. It is a plain 8-bit unsigned value.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(11, parameterHardwareRevision);

				#endregion

				// Set parameter ID 7107 "productionInfo_0-3" (Parameter)
				var parameterProductionInfo_0_3 = new SParameterDefinition()
				{
				    ParameterID                   = 7 + baseIndex,
				    Description                   = "productionInfo_0-3",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_0-3",
				    TextGerman                    = "ProductionInfo_0-3",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    PCOrder                       = 12,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // The eight productionInfo words are read-only (ACL READ) and each is 32 bits
			    // wide. Their slots rise by 4, from 12 to 40.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(12, parameterProductionInfo_0_3);

				#endregion

				// Set parameter ID 7111 "productionInfo_4-7" (Parameter)
				var parameterProductionInfo_4_7 = new SParameterDefinition()
				{
				    ParameterID                   = 11 + baseIndex,
				    Description                   = "productionInfo_4-7",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_4-7",
				    TextGerman                    = "ProductionInfo_4-7",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    PCOrder                       = 16,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // This is the second production-info word. Its ID, slot and PCOrder each step by 4
			    // from the previous word.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(16, parameterProductionInfo_4_7);

				#endregion

				// Set parameter ID 7115 "productionInfo_8-11" (Parameter)
				var parameterProductionInfo_8_11 = new SParameterDefinition()
				{
				    ParameterID                   = 15 + baseIndex,
				    Description                   = "productionInfo_8-11",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_8-11",
				    TextGerman                    = "ProductionInfo_8-11",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    PCOrder                       = 20,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // This is the third production-info word, in slot 20.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(20, parameterProductionInfo_8_11);

				#endregion

				// Set parameter ID 7119 "productionInfo_12-15" (Parameter)
				var parameterProductionInfo_12_15 = new SParameterDefinition()
				{
				    ParameterID                   = 19 + baseIndex,
				    Description                   = "productionInfo_12-15",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_12-15",
				    TextGerman                    = "ProductionInfo_12-15",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    PCOrder                       = 24,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // This is the fourth production-info word, in slot 24.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(24, parameterProductionInfo_12_15);

				#endregion

				// Set parameter ID 7123 "productionInfo_16-19" (Parameter)
				var parameterProductionInfo_16_19 = new SParameterDefinition()
				{
				    ParameterID                   = 23 + baseIndex,
				    Description                   = "productionInfo_16-19",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_16-19",
				    TextGerman                    = "ProductionInfo_16-19",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 28,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // This is the fifth production-info word, in slot 28.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(28, parameterProductionInfo_16_19);

				#endregion

				// Set parameter ID 7127 "productionInfo_20-23" (Parameter)
				var parameterProductionInfo_20_23 = new SParameterDefinition()
				{
				    ParameterID                   = 27 + baseIndex,
				    Description                   = "productionInfo_20-23",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_20-23",
				    TextGerman                    = "ProductionInfo_20-23",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 32,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // This is the sixth production-info word, in slot 32.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(32, parameterProductionInfo_20_23);

				#endregion

				// Set parameter ID 7131 "productionInfo_24-27" (Parameter)
				var parameterProductionInfo_24_27 = new SParameterDefinition()
				{
				    ParameterID                   = 31 + baseIndex,
				    Description                   = "productionInfo_24-27",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "ProductionInfo_24-27",
				    TextGerman                    = "ProductionInfo_24-27",
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 36,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(),
				    Unit                          = "",
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // This is the seventh production-info word, in slot 36.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(36, parameterProductionInfo_24_27);

				#endregion

				// Set parameter ID 7135 "productionInfo_28-31" (Parameter)
				var parameterProductionInfo_28_31 = new SParameterDefinition()
				{
				    ParameterID                   = 35 + baseIndex,
				    Description                   = "productionInfo_28-31",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 32,
				    Bitoffset                     = 0, 
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "ProductionInfo_28-31", 
				    TextGerman                    = "ProductionInfo_28-31", 
				    HelpTextEnglish               = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.",
                    HelpTextGerman                = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 40, 
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This is the last production-info word, in slot 40. Eight words of 4 bytes cover
			    // the byte range 0 to 31 named in the descriptions.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(40, parameterProductionInfo_28_31);

				#endregion

				// Set parameter ID 7263 "defaultNodeId" (Parameter)
				var parameterdefaultNodeId = new SParameterDefinition()
				{
				    ParameterID                   = 163 + baseIndex,
				    Description                   = "t defaultNodeId",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = -128,
				    Max                           = 127,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Default Node ID",
				    TextGerman                    = "Default Node ID",
				    GroupNameEnglish              = "Developer Feature",
				    GroupNameGerman               = "Developer Feature",
				    HelpTextEnglish               = "Developer feature for ISP Tune firmware",
				    HelpTextGerman                = "Developer feature for ISP Tune firmware", 
				    PCOrder                       = 1000,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // The slot is 41 while PCOrder is 1000. The slot controls where the entry sits in
			    // the set, and PCOrder controls where it is shown, under the Developer Feature
			    // group.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(41, parameterdefaultNodeId);

				#endregion

				// Set parameter ID 7177 "billOfMaterialRevision" (Parameter)
				var parameterBillOfMaterialRevision = new SParameterDefinition()
				{
				    ParameterID                   = 77 + baseIndex,
				    Description                   = "billOfMaterialRevision",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Bill Of Material Rev",
				    TextGerman                    = "Bill Of Material Rev",
				    HelpTextEnglish               = "Bill Of Material (BOM) Number of Product",
				    HelpTextGerman                = "Bill Of Material (BOM) Number of Product", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 44,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // The BOM revision is 16 bits unsigned, with no explicit limits.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(44, parameterBillOfMaterialRevision);

				#endregion

				// Set parameter ID 7174 "flashWriteAutoFlushTimeout" (Complex)
				var parameterFlashWriteAutoFlushTimeout = new SParameterDefinition()
				{
				    ParameterID                   = 74 + baseIndex,
				    Description                   = "flashWriteAutoFlushTimeout",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.COMPLEX,
				};

				// The timeout value occupies bits 0 to 14, so the largest value that can be stored
				// is 2^15 - 1 = 32767 ms.
				var subParameterAutoFlushTimeout = new SParameterDefinition()
				{
				    ParameterID                   = 75 + baseIndex,
				    Description                   = "AutoFlushTimeout",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 15,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "AutoFlushTimeout",
				    TextGerman                    = "AutoFlushTimeout",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)",
				    HelpTextGerman                = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write - back buffering)", 
				    PCOrder                       = 51,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "ms", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// The override flag is bit 15, the top bit of the 16-bit word. The help text says
				// the timeout is ignored unless this bit is set.
				var subParameterAutoFlushTimeoutOverride = new SParameterDefinition()
				{
				    ParameterID = 76 + baseIndex,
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
				    PCOrder = 52, 
				    InputControl = EInputControl.CHECKBOX,
                    ComboboxElements = new List<Enum>(), 
				    Unit = "", 
				    NumericPrecision = 0, 
				    DefaultValue = 0 
				};

			    // Sub-list keys 51 and 52 match the children's PCOrder values.
			    parameterFlashWriteAutoFlushTimeout.ParameterList = new SortedList<int, SParameterDefinition>()
			    {
		                {
		                    51, subParameterAutoFlushTimeout
		                },
		                {
		                    52, subParameterAutoFlushTimeoutOverride
		                },
		        };

			    // These are the container attributes, assigned after the children are built.
			    parameterFlashWriteAutoFlushTimeout.SignedEn                = ESigned.UNSIGNED;
			    // 15 + 1 = 16 bits, which must match this width.
			    parameterFlashWriteAutoFlushTimeout.Bitcount                = 16;
			    // The container sits at offset 0. Inside it, AutoFlushTimeout takes offsets 0 to
			    // 14 and the override flag takes offset 15, so the two children cover all 16 bits
			    // of the word with no gap.
			    parameterFlashWriteAutoFlushTimeout.Bitoffset               = 0;
			    // No range is given on the 16-bit word, and its timeout child also keeps Min and
			    // Max at 0. The 15-bit field width is therefore the only bound written anywhere in
			    // this group.
			    parameterFlashWriteAutoFlushTimeout.Min                     = 0;
			    // Max is 0, like Min, when the set is handed to SetMinMaxDataTypeLimits. The
			    // container reaches that call in the same state as the identity word.
			    parameterFlashWriteAutoFlushTimeout.Max                     = 0;
			    // Zero, and both children also use 0. The timeout is labelled in ms through Unit
			    // on the child, with no scale step between entry and storage.
			    parameterFlashWriteAutoFlushTimeout.Scaling                 = 0;
			    // The multiplier is 0 here and on both children. Only bdrvDeadTime in this release
			    // uses a non-zero Multiplier.
			    parameterFlashWriteAutoFlushTimeout.Multiplier              = 0;
			    // Writable, the same as both children, so the timeout and its override flag share
			    // one access rule.
			    parameterFlashWriteAutoFlushTimeout.ACL                     = EAccessControls.READ_WRITE;
			    // NO_ACCESS, matching both children and every other entry in this release.
			    parameterFlashWriteAutoFlushTimeout.CustomerVisibility      = EAccessControls.NO_ACCESS;
			    // Neither this container nor its two children has a conversion delegate, so no
			    // scale function is attached anywhere in this group.
			    parameterFlashWriteAutoFlushTimeout.ConvertFunctionToFW     = null;
			    // The conversion back to the PC side is null, paired with the null conversion to
			    // the firmware side.
			    parameterFlashWriteAutoFlushTimeout.ConvertFunctionToPC     = null;
			    // Empty, because the readable labels are on the children: AutoFlushTimeout and
			    // AutoFlushTimeout Override.
			    parameterFlashWriteAutoFlushTimeout.TextEnglish             = "";
			    // The German text stays equal to the English one, which is empty.
			    parameterFlashWriteAutoFlushTimeout.TextGerman              = "";
			    // No group name. This container is not one of the two Developer Feature entries.
			    parameterFlashWriteAutoFlushTimeout.GroupNameEnglish        = "";
			    // The German group name matches the empty English one.
			    parameterFlashWriteAutoFlushTimeout.GroupNameGerman         = "";
			    // PCOrder 50 is the same number as the slot key this container is added under
			    // below. Here slot, display order and the children's 51 and 52 form one run, while
			    // entries such as defaultNodeId (slot 41, PCOrder 1000) show that slot and PCOrder
			    // can differ.
			    parameterFlashWriteAutoFlushTimeout.PCOrder                 = 50;
			    // TEXTBOX is also set on the other four containers. The editors are chosen on the
			    // children: a textbox for the timeout and a checkbox for the override flag.
			    parameterFlashWriteAutoFlushTimeout.InputControl            = EInputControl.TEXTBOX;
                // A new empty list belongs to this container alone. Neither child appears in the
                // dependency loop, so all three lists stay empty.
                parameterFlashWriteAutoFlushTimeout.ComboboxElements        = new List<Enum>();
			    // The ms unit sits on the timeout child, not on the container, which also holds
			    // the flag bit.
			    parameterFlashWriteAutoFlushTimeout.Unit                    = "";
			    // Zero decimals, matching the child's precision of 0, so the timeout is entered in
			    // whole milliseconds.
			    parameterFlashWriteAutoFlushTimeout.NumericPrecision        = 0;
			    // Both children default to 0, so a word default of 0 agrees with them. By the
			    // child help texts, a timeout of 0 turns write-back buffering off, and the timeout
			    // only takes effect once the override flag is set.
			    parameterFlashWriteAutoFlushTimeout.DefaultValue            = 0;

				#region Parameter List

			    // Slot 50 holds the container, and its children are ordered 51 and 52 inside it.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(50, parameterFlashWriteAutoFlushTimeout);

				#endregion

				// Set parameter ID 7158 "csaGain" (Parameter)
				var parameterCsaGain = new SParameterDefinition()
				{
				    ParameterID                   = 58 + baseIndex,
				    Description                   = "csaGain",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 10,
				    Max                           = 20,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Csa Gain",
				    TextGerman                    = "Csa Gain",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Gain for current sense amplifier",
				    HelpTextGerman                = @"Gain for current sense amplifier", 
				    PCOrder                       = 90,
				    InputControl                  = EInputControl.COMBOBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum> { ECSAGainValue.Gain_10, ECSAGainValue.Gain_20 }, 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 20 
				};

				#region Parameter List

			    // Limits are 10 to 20 and the default is 20. The ID is listed below as an input to
			    // firmware-side calculation, so changing it affects the dependent conversions.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(90, parameterCsaGain);

				#endregion

				// Set parameter ID 7159 "Unused/Padding" (Parameter)
				var parameterUnusedPadding1 = new SParameterDefinition()
				{
				    ParameterID                   = 59 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 91,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // The padding bytes keep later fields at the offsets the firmware image expects.
			    // Removing one shifts every field after it.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(91, parameterUnusedPadding1);

				#endregion

				// Set parameter ID 7160 "initialOffset" (Parameter)
				var parameterInitialOffset = new SParameterDefinition()
				{
				    ParameterID                   = 60 + baseIndex,
				    Description                   = "initialOffset",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Initial Offset",
				    TextGerman                    = "Initial Offset",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Initial offset value of current sense amplifier.",
				    HelpTextGerman                = @"Initial offset value of current sense amplifier.", 
				    PCOrder                       = 92,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "%", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 40 
				};

				#region Parameter List

			    // This is signed 16-bit storage with a 0 to 100 % range and a default of 40.
			    // Values pass through the scale functions in both directions.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(92, parameterInitialOffset);

				#endregion

				// Set parameter ID 7161 "shuntValueCalibration" (Parameter)
				var parameterShuntValueCalibration = new SParameterDefinition()
				{
				    ParameterID                   = 61 + baseIndex,
				    Description                   = "shuntValueCalibration",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 20,
				    Scaling                       = -12,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Shunt Value Calibration",
				    TextGerman                    = "Shunt Value Calibration",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.",
				    HelpTextGerman                = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.", 
				    PCOrder                       = 93,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "mΩ", 
				    NumericPrecision              = 5, 
				    DefaultValue                  = 3.5m 
				};

				#region Parameter List

			    // Scaling is -12, so the displayed mΩ value and the stored integer differ. The
			    // default is 3.5 with 5 decimal places.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(93, parameterShuntValueCalibration);

				#endregion

				// Set parameter ID 7162 "factorIDc_numerator" (Parameter)
				var parameterFactorIDc_numerator = new SParameterDefinition()
				{
				    ParameterID                   = 62 + baseIndex,
				    Description                   = "factorIDc_numerator",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "FactorIDc Numerator",
				    TextGerman                    = "FactorIDc Numerator",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Numerator of factor to transform internal current measurement values to DC link current.",
				    HelpTextGerman                = @"Numerator of factor to transform internal current measurement values to DC link current.", 
				    PCOrder                       = 94,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 292 
				};

				#region Parameter List

			    // This is a numerator. Its paired denominator is stored as a power-of-two
			    // exponent, so with the defaults the factor is 292 / 2^13 = 292 / 8192 ≈ 0.0356.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(94, parameterFactorIDc_numerator);

				#endregion

				// Set parameter ID 7163 "factorIDc_denominator" (Parameter)
				var parameterFactorIDc_denominator = new SParameterDefinition()
				{
				    ParameterID                   = 63 + baseIndex,
				    Description                   = "factorIDc_denominator",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "FactorIDc Denominator",
				    TextGerman                    = "FactorIDc Denominator",
				    HelpTextEnglish               = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
				    HelpTextGerman                = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 95,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 13 
				};

				#region Parameter List

			    // The denominator is an exponent n and means 2^n. Its default of 13 gives 8192.
			    // The ID is a base-calculation input.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(95, parameterFactorIDc_denominator);

				#endregion

				// Set parameter ID 7164 "Unused/Padding" (Parameter)
				var parameterUnusedPadding2 = new SParameterDefinition()
				{
				    ParameterID                   = 64 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 96,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte is in slot 96. In slot order, factorIDc_numerator (16 bits),
			    // factorIDc_denominator (8) and this byte (8) add up to 32. The factor, factor1
			    // and factor2 groups that follow repeat the same 16 + 8 + 8 pattern.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(96, parameterUnusedPadding2);

				#endregion

				// Set parameter ID 7165 "factor_numerator" (Parameter)
				var parameterFactor_numerator = new SParameterDefinition()
				{
				    ParameterID                   = 65 + baseIndex,
				    Description                   = "factor_numerator",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Factor Numerator",
				    TextGerman                    = "Factor Numerator",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.",
				    HelpTextGerman                = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.", 
				    PCOrder                       = 97,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 285 
				};

				#region Parameter List

			    // With the defaults, the factor is 285 / 2^3 = 285 / 8 = 35.625.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(97, parameterFactor_numerator);

				#endregion

				// Set parameter ID 7166 "factor_denominator" (Parameter)
				var parameterFactor_denominator = new SParameterDefinition()
				{
				    ParameterID                   = 66 + baseIndex,
				    Description                   = "factor_denominator",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Factor Denominator",
				    TextGerman                    = "Factor Denominator",
				    HelpTextEnglish               = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
				    HelpTextGerman                = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 98,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 3 
				};

				#region Parameter List

			    // The exponent default is 3, which gives 8. The ID is a base-calculation input.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(98, parameterFactor_denominator);

				#endregion

				// Set parameter ID 7167 "Unused/Padding" (Parameter)
				var parameterUnusedPadding3 = new SParameterDefinition()
				{
				    ParameterID                   = 67 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 99,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte is in slot 99 and completes the factor_numerator and
			    // factor_denominator group: 16 + 8 + 8 = 32 bits, counted in slot order.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(99, parameterUnusedPadding3);

				#endregion

				// Set parameter ID 7168 "factor1_numerator" (Parameter)
				var parameterFactor1_numerator = new SParameterDefinition()
				{
				    ParameterID                   = 68 + baseIndex,
				    Description                   = "factor1_numerator",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Factor1 Numerator",
				    TextGerman                    = "Factor1 Numerator",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.",
				    HelpTextGerman                = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.", 
				    PCOrder                       = 100,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 4464 
				};

				#region Parameter List

			    // With the defaults, the factor is 4464 / 2^6 = 4464 / 64 = 69.75.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(100, parameterFactor1_numerator);

				#endregion

				// Set parameter ID 7169 "factor1_denominator" (Parameter)
				var parameterFactor1_denominator = new SParameterDefinition()
				{
				    ParameterID                   = 69 + baseIndex,
				    Description                   = "factor1_denominator",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Factor1 Denominator",
				    TextGerman                    = "Factor1 Denominator",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
				    HelpTextGerman                = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", 
				    PCOrder                       = 101,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 6 
				};

				#region Parameter List

			    // The exponent default is 6, which gives 64. The ID is a base-calculation input.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(101, parameterFactor1_denominator);

				#endregion

				// Set parameter ID 7170 "Unused/Padding" (Parameter)
				var parameterUnusedPadding4 = new SParameterDefinition()
				{
				    ParameterID                   = 70 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 102,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte is in slot 102 and closes the factor1 group in the same way: a
			    // 16-bit numerator at 100, an 8-bit exponent at 101 and this byte make 32 bits.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(102, parameterUnusedPadding4);

				#endregion

				// Set parameter ID 7171 "factor2_numerator" (Parameter)
				var parameterFactor2_numerator = new SParameterDefinition()
				{
				    ParameterID                   = 71 + baseIndex,
				    Description                   = "factor2_numerator",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Factor2 Numerator",
				    TextGerman                    = "Factor2 Numerator",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.",
				    HelpTextGerman                = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.", 
				    PCOrder                       = 103,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1578 
				};

				#region Parameter List

			    // With the defaults, the factor is 1578 / 2^5 = 1578 / 32 = 49.3125.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(103, parameterFactor2_numerator);

				#endregion

				// Set parameter ID 7172 "factor2_denominator" (Parameter)
				var parameterFactor2_denominator = new SParameterDefinition()
				{
				    ParameterID                   = 72 + baseIndex,
				    Description                   = "factor2_denominator",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Factor2 Denominator",
				    TextGerman                    = "Factor2 Denominator",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.",
				    HelpTextGerman                = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.", 
				    PCOrder                       = 104,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 5 
				};

				#region Parameter List

			    // The exponent default is 5, which gives 32. The ID is a base-calculation input.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(104, parameterFactor2_denominator);

				#endregion

				// Set parameter ID 7260 "Unused/Padding" (Parameter)
				var parameterUnusedPadding5 = new SParameterDefinition()
				{
				    ParameterID                   = 160 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 105,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte is in slot 105 and closes the factor2 group, 103 to 105, as 16
			    // + 8 + 8 bits. Its ID is 7260 (offset 160), far from the neighbouring IDs 7171
			    // and 7172, which shows again that IDs are not tied to slot order.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(105, parameterUnusedPadding5);

				#endregion

				// Set parameter ID 7259 "currentSampleShift" (Parameter)
				var parameterCurrentSampleShift = new SParameterDefinition()
				{
				    ParameterID                   = 159 + baseIndex,
				    Description                   = "currentSampleShift",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = -128,
				    Max                           = 127,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "currentSampleShift",
				    TextGerman                    = "currentSampleShift",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Offset for current sampling point, in 20 MHz clock ticks",
				    HelpTextGerman                = @"Offset for current sampling point, in 20 MHz clock ticks", 
				    PCOrder                       = 106,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This is a signed byte holding ticks of a 20 MHz clock. One step is 50 ns, so the
			    // range -128 to 127 spans about -6.4 to +6.35 µs.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(106, parameterCurrentSampleShift);

				#endregion

				// Set parameter ID 7261 "Unused/Padding" (Parameter)
				var parameterUnusedPadding6 = new SParameterDefinition()
				{
				    ParameterID                   = 161 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 107,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte is in slot 107. Together with the signed 8-bit
			    // currentSampleShift in slot 106, it makes one 16-bit pair before
			    // numberOfPolePairs in slot 110. Its ID is 7261.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(107, parameterUnusedPadding6);

				#endregion

				// Set parameter ID 7191 "numberOfPolePairs" (Parameter)
				var parameterNumberOfPolePairs = new SParameterDefinition()
				{
				    ParameterID                   = 91 + baseIndex,
				    Description                   = "numberOfPolePairs",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 1,
				    Max                           = 255,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Number Of Pole Pairs",
				    TextGerman                    = "Number Of Pole Pairs",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Number of pole pairs of rotor of the motor.",
				    HelpTextGerman                = @"Number of pole pairs of rotor of the motor.", 
				    PCOrder                       = 110,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 2 
				};

				#region Parameter List

			    // The minimum is 1, so zero pole pairs cannot be entered. The default is 2.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(110, parameterNumberOfPolePairs);

				#endregion

				// Set parameter ID 7192 "bdrvChargeCurrent_bdrvIchargeTrimSelector" (Parameter)
				var parameterBdrvChargeCurrent_bdrvIchargeTrimSelector = new SParameterDefinition()
				{
				    ParameterID                   = 92 + baseIndex,
				    Description                   = "bdrvChargeCurrent_bdrvIchargeTrimSelector",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 59,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Bridge Driver Charge Current",
				    TextGerman                    = "Bridge Driver Charge Current",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).",
				    HelpTextGerman                = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).", 
				    PCOrder                       = 120,
				    InputControl                  = EInputControl.COMBOBOX,
				    EnableComboboxValueInput      = false,
				    EnableComboboxValueEnter      = true,
				    DisableComboboxShowValue      = true,
				    ComboboxTextFormat            = (value => value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)),
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "mA", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 25 
				};

				#region Parameter List

			    // ComboboxElements is empty here. The dependency loop below fills it with the
			    // EChargeDischargeCurrent values, matching by ID 7192.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(120, parameterBdrvChargeCurrent_bdrvIchargeTrimSelector);

				#endregion


				// Set parameter ID 7194 "bdrvDischargeCurrent_bdrvIdischargeTrimSelector" (Parameter)
				SParameterDefinition parameterBdrvDischargeCurrent_bdrvIdischargeTrimSelector = new SParameterDefinition()
				{
				    ParameterID                   = 94 + baseIndex,
				    Description                   = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 59,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Bridge Driver Discharge Current",
				    TextGerman                    = "Bridge Driver Discharge Current",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).",
				    HelpTextGerman                = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).", 
				    PCOrder                       = 122,
				    InputControl                  = EInputControl.COMBOBOX,
				    EnableComboboxValueInput      = false,
				    EnableComboboxValueEnter      = true,
				    DisableComboboxShowValue      = true,
				    ComboboxTextFormat            = (value => value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator)),
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "mA", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 25 
				};

				#region Parameter List

			    // The slot is 121 while PCOrder is 122. The ID, 7194, is matched by the dependency
			    // loop, which fills in the combobox list.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(121, parameterBdrvDischargeCurrent_bdrvIdischargeTrimSelector);

				#endregion

				// Set parameter ID 7262 "bdrvIchargeDischargeFullRange" (Complex)
				var parameterBdrvIcharge_bdrvIdischargeFullRange = new SParameterDefinition()
				{
				    ParameterID                   = 162 + baseIndex,
				    Description                   = "bdrvIchargeDischargeFullRange",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.COMPLEX,
				};

				// Bit 0 of the shared byte is the charge full-range flag. The help texts of the
				// two current selectors say the current is halved when this flag is clear.
				var subParameterIchargeFullRange = new SParameterDefinition()
				{
				    ParameterID                   = 93 + baseIndex,
				    Description                   = "bdrvChargeCurrent_bdrvIchargeFullRange",
				    ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 1,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "bdrvIchargeFullRange",
				    TextGerman                    = "bdrvIchargeFullRange",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "",
				    HelpTextGerman                = "", 
				    PCOrder                       = 123,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

			    // Bit 1 of the shared byte is the discharge full-range flag. The IDs 93 and 95 sit
			    // between the selector IDs 92 and 94.
			    var subParameterDischargeFullRange = new SParameterDefinition()
			    {
			        ParameterID                   = 95 + baseIndex,
			        Description                   = "bdrvDischargeCurrent_bdrvIdischargeFullRange",
			        ParamClassificationEn         = EParameterClassification.FW_PARAMETER,
			        ParameterTypeEn               = EFWParameterType.BITELEMENT,
			        ParameterList                 = null,
			        SignedEn                      = ESigned.UNSIGNED,
			        Bitcount                      = 1,
			        Bitoffset                     = 1,
			        Min                           = 0,
			        Max                           = 1,
			        Scaling                       = 0,
			        Multiplier                    = 0,
			        ACL                           = EAccessControls.READ_WRITE,
			        CustomerVisibility            = EAccessControls.NO_ACCESS,
			        ConvertFunctionToFW           = ScaleToFWFunction,
			        ConvertFunctionToPC           = ScaleToPCFunction,
			        TextEnglish                   = "bdrvIdischargeFullRange",
			        TextGerman                    = "bdrvIdischargeFullRange",
			        GroupNameEnglish              = "",
                    GroupNameGerman               = "",
			        HelpTextEnglish               = "",
			        HelpTextGerman                = "",
			        PCOrder                       = 124,
			        InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
			        Unit                          = "", 
			        NumericPrecision              = 0, 
			        DefaultValue                  = 0 
			    };

			    // Keys 123 and 124 match the children's PCOrder values.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.ParameterList = new SortedList<int, SParameterDefinition>()
			    {
			        {
			            123, subParameterIchargeFullRange
			        },
			        {
			            124, subParameterDischargeFullRange
			        },
			    };

			    // Unsigned, like both one-bit children. Unlike the other four containers, this one
			    // and both of its bits are classified FW_PARAMETER. The identity, flash-timeout,
			    // drain-source and measurement-core containers are PARAMETER.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.SignedEn                = ESigned.UNSIGNED;
			    // Only bits 0 and 1 of the 8-bit container are used.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Bitcount                = 8;
			    // The byte sits at offset 0. The charge full-range flag is bit 0 and the discharge
			    // full-range flag is bit 1 inside it.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Bitoffset               = 0;
			    // Left at 0, while each child states Min 0 and Max 1. The explicit 0-to-1 ranges
			    // are written on the two bits, not on the byte that holds them.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Min                     = 0;
			    // Max stays 0 at the container level. Only the children carry the non-zero upper
			    // bound of 1.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Max                     = 0;
			    // Zero, and the children also have Scaling 0, even though both are given scale
			    // delegates.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Scaling                 = 0;
			    // Zero, as on the two bits. Only bdrvDeadTime in this release has a multiplier.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Multiplier              = 0;
			    // Writable, matching both flags and the two current selectors they belong to.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.ACL                     = EAccessControls.READ_WRITE;
			    // NO_ACCESS, the same as every entry in this release.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.CustomerVisibility      = EAccessControls.NO_ACCESS;
			    // The container has no delegate, but both children do have ScaleToFWFunction and
			    // ScaleToPCFunction. This group is one of the places where bit elements carry
			    // conversion functions, so the delegates are set per child and not on the byte.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.ConvertFunctionToFW     = null;
			    // Null, paired with the null firmware-side conversion. The children carry both
			    // directions instead.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.ConvertFunctionToPC     = null;
			    // Empty. The children's labels are the raw names bdrvIchargeFullRange and
			    // bdrvIdischargeFullRange, and their help texts are empty. What the bits mean is
			    // described in the help texts of the two current selectors.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.TextEnglish             = "";
			    // The German text mirrors the empty English one.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.TextGerman              = "";
			    // No group name for this container.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.GroupNameEnglish        = "";
			    // The German group name matches the empty English one.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.GroupNameGerman         = "";
			    // PCOrder 122 puts the container ahead of its bits at 123 and 124 and ahead of
			    // bdrvDeadTime at 125 in display order.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.PCOrder                 = 122;
			    // TEXTBOX, like the other containers. Its one-bit children are also TEXTBOX, not
			    // CHECKBOX, unlike the one-bit flags in the identity and drain-source groups.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.InputControl            = EInputControl.TEXTBOX;
                // A new empty list. The dependency loop matches only IDs 7192 and 7194, so this
                // container's ID, 7262, never has its list filled.
                parameterBdrvIcharge_bdrvIdischargeFullRange.ComboboxElements        = new List<Enum>();
			    // No unit here. The mA unit belongs to the two current selectors these flags
			    // modify.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.Unit                    = "";
			    // Zero decimals for a byte that holds two flags.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.NumericPrecision        = 0;
			    // Both flags default to 0. By the selectors' help texts, a clear flag selects half
			    // range, so with all defaults the charge and discharge currents are each divided
			    // by two.
			    parameterBdrvIcharge_bdrvIdischargeFullRange.DefaultValue            = 0;


				#region Parameter List

			    // The container's slot is 122, its PCOrder is 122 and its children follow at 123
			    // and 124.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(122, parameterBdrvIcharge_bdrvIdischargeFullRange);

				#endregion


				// Set parameter ID 7196 "bdrvDeadTime" (Parameter)
				var parameterBdrvDeadTime = new SParameterDefinition()
				{
				    ParameterID                   = 96 + baseIndex,
				    Description                   = "bdrvDeadTime",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 12.75m,
				    Scaling                       = 0,
				    Multiplier                    = 20,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Dead Time",
				    TextGerman                    = "Dead Time",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Dead time - the delay between switching the passive state to the active state of the PWM signal.",
				    HelpTextGerman                = @"Dead time - the delay between switching the passive state to the active state of the PWM signal.", 
				    PCOrder                       = 125,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "µs", 
				    NumericPrecision              = 2, 
				    DefaultValue                  = 1.8m 
				};

				#region Parameter List

			    // The maximum, 12.75, times the multiplier, 20, equals 255, the largest 8-bit
			    // unsigned value. The default of 1.8 times 20 gives 36.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(125, parameterBdrvDeadTime);

				#endregion

				// Set parameter ID 7237 "chargePumpStartupTimeMs" (Parameter)
				var parameterChargePumpStartupTimeMs = new SParameterDefinition()
				{
				    ParameterID                   = 137 + baseIndex,
				    Description                   = "chargePumpStartupTimeMs",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 255,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Charge Pump ON Time",
				    TextGerman                    = "Charge Pump ON Time",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.",
				    HelpTextGerman                = @"Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.", 
				    PCOrder                       = 126,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "ms", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 30 
				};

				#region Parameter List

			    // This time is in ms with the full 8-bit range, 0 to 255, and a default of 30.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(126, parameterChargePumpStartupTimeMs);

				#endregion

				// Set parameter ID 7238 "Drain-Source Mon Settings" (Complex)
				var parameterDrain_Source_Mon_Settings = new SParameterDefinition()
				{
				    ParameterID                   = 138 + baseIndex,
				    Description                   = "drain_source_mon_settings",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.COMPLEX,
				};

                #region Sub Parameters

				// The ID is 138 + base. Its children use IDs 139 to 147.
				var subParameterDrainSourceMonOverride = new SParameterDefinition()
				{
				    ParameterID                   = 139 + baseIndex,
				    Description                   = "bdrvDsmonOverrideEnabled",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Bridge Drv Drain-Source Mon",
				    TextGerman                    = "Bridge Drv Drain-Source Mon",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Enable override values for bridge driver drain-source monitoring.",
				    HelpTextGerman                = @"Enable override values for bridge driver drain-source monitoring.", 
				    PCOrder                       = 128,
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// The nine fields fill 16 bits: 1 + 2 + 2 + 2 + 3 + 1 + 1 + 2 + 2, at offsets 0,
				// 1, 3, 5, 7, 10, 11, 12 and 14.
				var subParameterDrainSourceMonHsFilterTime = new SParameterDefinition()
				{
				    ParameterID                   = 140 + baseIndex,
				    Description                   = "bdrvDsmonHSFilterTime",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 1,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Drain-Source Mon High Side Filter Time",
				    TextGerman                    = "Drain-Source Mon High Side Filter Time",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver drain-source monitoring high side filter time selection.",
				    HelpTextGerman                = @"Bridge driver drain-source monitoring high side filter time selection.", 
				    PCOrder                       = 129,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This is the low-side filter selector: 2 bits at offsets 3 and 4, right after the
				// high-side selector at 1 and 2. Like the other drain-source fields, it keeps Min
				// and Max at 0 and has no conversion delegate.
				var subParameterDrainSourceMonLsFilterTime = new SParameterDefinition()
				{
				    ParameterID                   = 141 + baseIndex,
				    Description                   = "bdrvDsmonLSFilterTime",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 3, 
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Drain-Source Mon Low Side Filter Time", 
				    TextGerman                    = "Drain-Source Mon Low Side Filter Time", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver drain-source monitoring low side filter time selection.",
				    HelpTextGerman                = @"Bridge driver drain-source monitoring low side filter time selection.", 
				    PCOrder                       = 130, 
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This is a 2-bit selector at bits 5 and 6, which holds four steps (0 to 3).
				var subParameterDrainSourceMonBlankingTime = new SParameterDefinition()
				{
				    ParameterID                   = 142 + baseIndex,
				    Description                   = "bdrvDsmonBlankingTime",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 5,
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Drain-Source Mon Blanking Time", 
				    TextGerman                    = "Drain-Source Mon Blanking Time", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver drain-source monitoring blanking time selection.",
				    HelpTextGerman                = @"Bridge driver drain-source monitoring blanking time selection.", 
				    PCOrder                       = 131, 
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This is a 3-bit selector at bits 7 to 9, which holds eight steps (0 to 7).
				var subParameterDrainSourceMonvThreshold = new SParameterDefinition()
				{
				    ParameterID                   = 143 + baseIndex,
				    Description                   = "bdrvDsmonVThresh",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 3,
				    Bitoffset                     = 7,
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Drain-Source Mon Voltage Threshold", 
				    TextGerman                    = "Drain-Source Mon Voltage Threshold", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver drain-source monitoring voltage threshold selection.",
				    HelpTextGerman                = @"Bridge driver drain-source monitoring voltage threshold selection.", 
				    PCOrder                       = 132, 
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This single-bit enable is at bit 10, directly after the 3-bit voltage threshold
				// at 7 to 9. It is edited as a checkbox, like the drain-source override at bit 0.
				var subParameterCrossCurrentProtectionOverride = new SParameterDefinition()
				{
				    ParameterID                   = 144 + baseIndex,
				    Description                   = "bdrvCcpOverrideEnabled",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 10,
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Cross-Current Protection Override", 
				    TextGerman                    = "Cross-Current Protection Override", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver cross-current protection override enable.",
				    HelpTextGerman                = @"Bridge driver cross-current protection override enable.", 
				    PCOrder                       = 133, 
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This is the disable bit at bit 11. It sits next to the override-enable bit at
				// bit 10.
				var subParameterCrossCurrentProtectionDisable = new SParameterDefinition()
				{
				    ParameterID                   = 145 + baseIndex,
				    Description                   = "bdrvCcpDisable",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 11,
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Disable Cross-Current Protection", 
				    TextGerman                    = "Disable Cross-Current Protection",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver cross-current protection disable.",
				    HelpTextGerman                = @"Bridge driver cross-current protection disable.", 
				    PCOrder                       = 134, 
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This is a 2-bit time selector at bits 12 and 13, holding values 0 to 3. It comes
				// before the 2-bit multiplier at 14 and 15, which completes the 16-bit word.
				var subParameterCrossCurrentProtectionTimSelector = new SParameterDefinition()
				{
				    ParameterID                   = 146 + baseIndex,
				    Description                   = "bdrvCcpTimsel",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 12,
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Cross-Current Prot Time", 
				    TextGerman                    = "Cross-Current Prot Time", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver cross-current protection time selection.",
				    HelpTextGerman                = @"Bridge driver cross-current protection time selection.", 
				    PCOrder                       = 135, 
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This field occupies bits 14 and 15, the top of the 16-bit word.
				var subParameterCrossCurrentProtectionTimeMultiplier = new SParameterDefinition()
				{
				    ParameterID                   = 147 + baseIndex,
				    Description                   = "bdrvCcpTimmul",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 14,
				    Min                           = 0, 
				    Max                           = 0, 
				    Scaling                       = 0, 
				    Multiplier                    = 0, 
				    ACL                           = EAccessControls.READ_WRITE, 
				    CustomerVisibility            = EAccessControls.NO_ACCESS, 
				    ConvertFunctionToFW           = null, 
				    ConvertFunctionToPC           = null, 
				    TextEnglish                   = "Cross-Current Prot Time Multiplier", 
				    TextGerman                    = "Cross-Current Prot Time Multiplier", 
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bridge driver cross-current protection time multiplier selection.",
				    HelpTextGerman                = @"Bridge driver cross-current protection time multiplier selection.", 
				    PCOrder                       = 136, 
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

                #endregion

			    // The keys are 128 to 136, each matching its child's PCOrder.
			    parameterDrain_Source_Mon_Settings.ParameterList = new SortedList<int, SParameterDefinition>()
			    {
			        {
			            128, subParameterDrainSourceMonOverride
			        },
			        {
			            129, subParameterDrainSourceMonHsFilterTime
			        },
			        {
			            130, subParameterDrainSourceMonLsFilterTime
			        },
			        {
			            131, subParameterDrainSourceMonBlankingTime
			        },
			        {
			            132, subParameterDrainSourceMonvThreshold
			        },
			        {
			            133, subParameterCrossCurrentProtectionOverride
			        },
			        {
			            134, subParameterCrossCurrentProtectionDisable
			        },
			        {
			            135, subParameterCrossCurrentProtectionTimSelector
			        },
			        {
			            136, subParameterCrossCurrentProtectionTimeMultiplier
			        },
			    };

			    // Unsigned, as are all nine bit fields inside it.
			    parameterDrain_Source_Mon_Settings.SignedEn                 = ESigned.UNSIGNED;
			    // The width must match the child total: the last field ends at offset 14 + width 2
			    // = 16.
			    parameterDrain_Source_Mon_Settings.Bitcount                 = 16;
			    // The word sits at offset 0. Its children use offsets 0 through 15, from the
			    // drain-source override at 0 to the time multiplier at 14.
			    parameterDrain_Source_Mon_Settings.Bitoffset                = 0;
			    // Every child in this group also leaves Min and Max at 0, so the only bounds
			    // written here are the field widths: 1 bit holds 0 or 1, 2 bits hold 0 to 3, and 3
			    // bits hold 0 to 7.
			    parameterDrain_Source_Mon_Settings.Min                      = 0;
			    // Max stays 0 for the word, consistent with its children, none of which sets a
			    // non-zero Max.
			    parameterDrain_Source_Mon_Settings.Max                      = 0;
			    // Zero here and on all nine children. The selectors are stored as raw codes,
			    // without scaling.
			    parameterDrain_Source_Mon_Settings.Scaling                  = 0;
			    // Zero on the container and on every child.
			    parameterDrain_Source_Mon_Settings.Multiplier               = 0;
			    // Writable, like all nine fields, including the two override enables.
			    parameterDrain_Source_Mon_Settings.ACL                      = EAccessControls.READ_WRITE;
			    // NO_ACCESS, as everywhere in this release.
			    parameterDrain_Source_Mon_Settings.CustomerVisibility       = EAccessControls.NO_ACCESS;
			    // No delegate on the container, and none on any of the nine children.
			    parameterDrain_Source_Mon_Settings.ConvertFunctionToFW      = null;
			    // Null in both directions, matching the null firmware-side conversion.
			    parameterDrain_Source_Mon_Settings.ConvertFunctionToPC      = null;
			    // Empty. The children's labels, such as Bridge Drv Drain-Source Mon and
			    // Cross-Current Prot Time, are shown instead.
			    parameterDrain_Source_Mon_Settings.TextEnglish              = "";
			    // The German text matches the empty English one.
			    parameterDrain_Source_Mon_Settings.TextGerman               = "";
			    // No group name for the drain-source word.
			    parameterDrain_Source_Mon_Settings.GroupNameEnglish         = "";
			    // The German group name matches the empty English one.
			    parameterDrain_Source_Mon_Settings.GroupNameGerman          = "";
			    // PCOrder 127 puts the word after chargePumpStartupTimeMs (126) and ahead of its
			    // children (128 to 136) and productionTestMode (140).
			    parameterDrain_Source_Mon_Settings.PCOrder                  = 127;
			    // TEXTBOX at the word level. The children mix CHECKBOX for the three single-bit
			    // switches with TEXTBOX for the multi-bit selectors.
			    parameterDrain_Source_Mon_Settings.InputControl             = EInputControl.TEXTBOX;
                // A new empty list for the container. None of the nine children uses a combobox
                // either.
                parameterDrain_Source_Mon_Settings.ComboboxElements         = new List<Enum>();
			    // No unit on the word, and none on any of its children.
			    parameterDrain_Source_Mon_Settings.Unit                     = "";
			    // Zero decimals, as on every child in this group.
			    parameterDrain_Source_Mon_Settings.NumericPrecision         = 0;
			    // All nine children default to 0, so by default both override enables are off and
			    // the cross-current protection disable bit is clear. A word default of 0 agrees
			    // with that.
			    parameterDrain_Source_Mon_Settings.DefaultValue             = 0;


				#region Parameter List

			    // The container's slot is 127, ahead of its children at 128 to 136.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(127, parameterDrain_Source_Mon_Settings);

				#endregion

				// Set parameter ID 7197 "Production Test Mode" (Parameter)
				var parameterProductionTestMode = new SParameterDefinition()
				{
				    ParameterID                   = 97 + baseIndex,
				    Description                   = "productionTestMode",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 255,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Production Test Mode",
				    TextGerman                    = "Production Test Mode",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Selects specific production test mode (0 to disable production test support)",
				    HelpTextGerman                = @"Selects specific production test mode (0 to disable production test support)", 
				    PCOrder                       = 140,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // Value 0 turns off production test support, according to the help text.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(140, parameterProductionTestMode);

				#endregion

				// Set parameter ID 7188 "Unused/Padding" (Parameter)
				var parameterUnusedPadding7 = new SParameterDefinition()
				{
				    ParameterID                   = 88 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 141,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte is in slot 141 with ID 7188. It follows the 8-bit
			    // productionTestMode in slot 140, which makes a 16-bit pair before sensorType in
			    // slot 150.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(141, parameterUnusedPadding7);

				#endregion

				// Set parameter ID 7201 "sensorType" (Parameter)
				var parameterSensorType = new SParameterDefinition()
				{
				    ParameterID                   = 101 + baseIndex,
				    Description                   = "sensorType",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 255,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Sensor Type",
				    TextGerman                    = "Sensor Type",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).",
				    HelpTextGerman                = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).", 
				    PCOrder                       = 150,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements              = new List<Enum> { ESensorType.NONE, ESensorType.SINGLE, ESensorType.DUAL }, 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 2 
				};

				#region Parameter List

			    // The combobox offers NONE, SINGLE and DUAL, with value input disabled. The
			    // default is 2.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(150, parameterSensorType);

				#endregion

				// Set parameter ID 7202 "invertSensor" (Parameter)
				var parameterInvertSensor = new SParameterDefinition()
				{
				    ParameterID                   = 102 + baseIndex,
				    Description                   = "invertSensor",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 1,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Invert Sensor",
				    TextGerman                    = "Invert Sensor",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.",
				    HelpTextGerman                = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.", 
				    PCOrder                       = 151,
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				#region Parameter List

			    // This is stored as a full byte but edited as a checkbox, so only 0 and 1 are
			    // expected. The default is 1.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(151, parameterInvertSensor);

				#endregion

				// Set parameter ID 7203 "speedFactorSlow" (Parameter)
				var parameterSpeedFactorSlow = new SParameterDefinition()
				{
				    ParameterID                   = 103 + baseIndex,
				    Description                   = "speedFactorSlow",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = -7,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Speed Factor Slow Mode",
				    TextGerman                    = "Speed Factor Slow Mode",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
				    HelpTextGerman                = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.", 
				    PCOrder                       = 152,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "%", 
				    NumericPrecision              = 3, 
				    DefaultValue                  = 0.95m 
				};

				#region Parameter List

			    // Scaling is -7. The default of 0.95 is shown with 3 decimal places.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(152, parameterSpeedFactorSlow);

				#endregion

				// Set parameter ID 7204 "speedFactorFast" (Parameter)
				var parameterSpeedFactorFast = new SParameterDefinition()
				{
				    ParameterID                   = 104 + baseIndex,
				    Description                   = "speedFactorFast",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Speed Factor Fast Mode",
				    TextGerman                    = "Speed Factor Fast Mode",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.",
				    HelpTextGerman                = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.", 
				    PCOrder                       = 153,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "%", 
				    NumericPrecision              = 3, 
				    DefaultValue                  = 0.95m 
				};

				#region Parameter List

			    // Unlike speedFactorSlow, Scaling here is 0, even though the texts, limits and
			    // default are the same.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(153, parameterSpeedFactorFast);

				#endregion

				// Set parameter ID 7205 "impulseTimeoutInTicks" (Parameter)
				var parameterImpulseTimeoutInTicks = new SParameterDefinition()
				{
				    ParameterID                   = 105 + baseIndex,
				    Description                   = "impulseTimeoutInTicks",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 1000,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Impulse Timeout",
				    TextGerman                    = "Impulse Timeout",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
				    HelpTextGerman                = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.", 
				    PCOrder                       = 154,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "ms", 
				    NumericPrecision              = 2, 
				    DefaultValue                  = 800 
				};

				#region Parameter List

			    // This limit is in ms with 2 decimal places, up to 1000, with a default of 800.
			    // The help text says 0 disables the timeout.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(154, parameterImpulseTimeoutInTicks);

				#endregion

				// Set parameter ID 7206 "impulseTimeoutAfterStartInTicks" (Parameter)
				var parameterImpulseTimeoutAfterStartInTicks = new SParameterDefinition()
				{
				    ParameterID                   = 106 + baseIndex,
				    Description                   = "impulseTimeoutAfterStartInTicks",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 65535,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Impulse Timeout After Start",
				    TextGerman                    = "Impulse Timeout After Start",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.",
				    HelpTextGerman                = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.", 
				    PCOrder                       = 155,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "ms", 
				    NumericPrecision              = 2, 
				    DefaultValue                  = 1200 
				};

				#region Parameter List

			    // This is the timeout used after start, with the full 16-bit range and a default
			    // of 1200 ms.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(155, parameterImpulseTimeoutAfterStartInTicks);

				#endregion

				// Set parameter ID 7207 "directionMismatchTimeoutInTicks" (Parameter)
				var parameterDirectionMismatchTimeoutInTicks = new SParameterDefinition()
				{
				    ParameterID                   = 107 + baseIndex,
				    Description                   = "directionMismatchTimeoutInTicks",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 65535,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Direction Mismatch Timeout",
				    TextGerman                    = "Direction Mismatch Timeout",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Direction mismatch timeout",
				    HelpTextGerman                = @"Direction mismatch timeout", 
				    PCOrder                       = 156,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "ms", 
				    NumericPrecision              = 2, 
				    DefaultValue                  = 3000 
				};

				#region Parameter List

			    // This uses the full 16-bit range, with a default of 3000 ms.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(156, parameterDirectionMismatchTimeoutInTicks);

				#endregion

				// Set parameter ID 7208 "factAdaptiveTimeoutOn" (Parameter)
				var parameterFactAdaptiveTimeoutOn = new SParameterDefinition()
				{
				    ParameterID                   = 108 + baseIndex,
				    Description                   = "factAdaptiveTimeoutOn",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 1,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Adaptive Timeout",
				    TextGerman                    = "Adaptive Timeout",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.",
				    HelpTextGerman                = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.", 
				    PCOrder                       = 157,
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				#region Parameter List

			    // This is a checkbox stored in a full byte. When it is on, the help text says the
			    // timeout becomes factAdaptiveTimeout times the last hall time.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(157, parameterFactAdaptiveTimeoutOn);

				#endregion

				// Set parameter ID 7209 "factAdaptiveTimeout" (Parameter)
				var parameterFactAdaptiveTimeout = new SParameterDefinition()
				{
				    ParameterID                   = 109 + baseIndex,
				    Description                   = "factAdaptiveTimeout",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 31.87m,
				    Scaling                       = -3,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Factor Adaptive Timeout",
				    TextGerman                    = "Factor Adaptive Timeout",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.",
				    HelpTextGerman                = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.", 
				    PCOrder                       = 158,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "ms", 
				    NumericPrecision              = 3, 
				    DefaultValue                  = 2 
				};

				#region Parameter List

			    // With Scaling -3, the upper bound of 31.87 sits just below 255 / 2^3 = 31.875,
			    // the largest value an 8-bit field can hold at this scale.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(158, parameterFactAdaptiveTimeout);

				#endregion

				// Set parameter ID 7210 "minSpeedFastMode" (Parameter)
				var parameterMinSpeedFastMode = new SParameterDefinition()
				{
				    ParameterID                   = 110 + baseIndex,
				    Description                   = "minSpeedFastMode",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 255,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Min Speed Fast Mode",
				    TextGerman                    = "Min Speed Fast Mode",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).",
				    HelpTextGerman                = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).", 
				    PCOrder                       = 159,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "imp/s", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 25 
				};

				#region Parameter List

			    // This is 16-bit storage capped at 255 imp/s, with a default of 25.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(159, parameterMinSpeedFastMode);

				#endregion

				// Set parameter ID 7211 "factFromLastSpeed1Imp" (Parameter)
				var parameterFactFromLastSpeed1Imp = new SParameterDefinition()
				{
				    ParameterID                   = 111 + baseIndex,
				    Description                   = "factFromLastSpeed1Imp",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = -7,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Fact Last Speed - 1st Imp",
				    TextGerman                    = "Fact Last Speed - 1st Imp",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.",
				    HelpTextGerman                = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.", 
				    PCOrder                       = 160,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "%", 
				    NumericPrecision              = 2, 
				    DefaultValue                  = 10 
				};

				#region Parameter List

			    // Scaling is -7. The limits are 0 to 100 % and the default is 10.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(160, parameterFactFromLastSpeed1Imp);

				#endregion

				// Set parameter ID 7212 "factFromLastSpeed2Imp" (Parameter)
				var parameterFactFromLastSpeed2Imp = new SParameterDefinition()
				{
				    ParameterID                   = 112 + baseIndex,
				    Description                   = "factFromLastSpeed2Imp",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = -7,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Fact Last Speed - 2nd Imp",
				    TextGerman                    = "Fact Last Speed - 2nd Imp",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration",
				    HelpTextGerman                = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration", 
				    PCOrder                       = 161,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "%", 
				    NumericPrecision              = 2, 
				    DefaultValue                  = 25 
				};

				#region Parameter List

			    // Scaling is -7 and the default is 25 %. This factor is used before the 2nd edge,
			    // and the previous one before the 1st.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(161, parameterFactFromLastSpeed2Imp);

				#endregion

				// Set parameter ID 7213 "sleepModeSampleDelay" (Parameter)
				var parameterSleepModeSampleDelay = new SParameterDefinition()
				{
				    ParameterID                   = 113 + baseIndex,
				    Description                   = "sleepModeSampleDelay",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Sleep Mode Sample Delay",
				    TextGerman                    = "Sleep Mode Sample Delay",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.",
				    HelpTextGerman                = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.", 
				    PCOrder                       = 162,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "µs", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 2001 
				};

				#region Parameter List

			    // This value in µs uses the scale functions, but no explicit limits are set. The
			    // default is 2001.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(162, parameterSleepModeSampleDelay);

				#endregion

				// Set parameter ID 7214 "impulsesPerMechanicalRevolution" (Parameter)
				var parameterImpulsesPerMechanicalRevolution = new SParameterDefinition()
				{
				    ParameterID                   = 114 + baseIndex,
				    Description                   = "impulsesPerMechanicalRevolution",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Impulses per Mech Rev",
				    TextGerman                    = "Impulses per Mech Rev",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Conversion factor impulses to motor revolutions",
				    HelpTextGerman                = @"Conversion factor impulses to motor revolutions", 
				    PCOrder                       = 163,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "imp/rev", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 2 
				};

				#region Parameter List

			    // The default is 2 impulses per revolution.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(163, parameterImpulsesPerMechanicalRevolution);

				#endregion

				// Set parameter ID 7215 "Unused/Padding" (Parameter)
				var parameterUnusedPadding8 = new SParameterDefinition()
				{
				    ParameterID                   = 115 + baseIndex,
				    Description                   = "Unused/Padding",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Unused/Padding",
				    TextGerman                    = "Unused/Padding",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    PCOrder                       = 164,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // This padding byte follows the 8-bit impulse count.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(164, parameterUnusedPadding8);

				#endregion

				// Set parameter ID 7216 "calibrationValuesVcp" (Parameter)
				var parameterCalibrationValuesVcp = new SParameterDefinition()
				{
				    ParameterID                   = 116 + baseIndex,
				    Description                   = "calibrationValuesVcp.offset",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "VCP Offset",
				    TextGerman                    = "VCP Offset",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.",
				    HelpTextGerman                = "Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.", 
				    PCOrder                       = 170,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 127 
				};

				#region Parameter List

			    // This is a signed byte. The help text says 127, its default and the largest value
			    // a signed byte can hold, makes the device use its built-in calibration page.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(170, parameterCalibrationValuesVcp);

				#endregion

				// Set parameter ID 7217 "calibrationValuesVcp" (Parameter)
				var parameterCalibrationValuesVcp_Gain = new SParameterDefinition()
				{
				    ParameterID                   = 117 + baseIndex,
				    Description                   = "calibrationValuesVcp.gain",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "VCP Gain",
				    TextGerman                    = "VCP Gain",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.",
				    HelpTextGerman                = "Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.", 
				    PCOrder                       = 171,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 127 
				};

				#region Parameter List

			    // The gain follows the same rule as the offset: 127 selects the built-in
			    // calibration.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(171, parameterCalibrationValuesVcp_Gain);

				#endregion

				// Set parameter ID 7218 "calibrationValuesVmon" (Parameter)
				var parameterCalibrationValuesVmon = new SParameterDefinition()
				{
				    ParameterID                   = 118 + baseIndex,
				    Description                   = "calibrationValuesVmon.offset",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Vmon Offset",
				    TextGerman                    = "Vmon Offset",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.",
				    HelpTextGerman                = "Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.", 
				    PCOrder                       = 172,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 127 
				};

				#region Parameter List

			    // The Vmon offset follows the same 127 rule as the Vcp values.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(172, parameterCalibrationValuesVmon);

				#endregion

				// Set parameter ID 7219 "calibrationValuesVmon" (Parameter)
				var parameterCalibrationValuesVmon_Gain = new SParameterDefinition()
				{
				    ParameterID                   = 119 + baseIndex,
				    Description                   = "calibrationValuesVmon.gain",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Vmon Gain",
				    TextGerman                    = "Vmon Gain",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = "Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.",
				    HelpTextGerman                = "Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.", 
				    PCOrder                       = 173,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 127 
				};

				#region Parameter List

			    // The Vmon gain follows the same 127 rule.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(173, parameterCalibrationValuesVmon_Gain);

				#endregion

				// Set parameter ID 7225 "MCALMeasurementCore MON Settings" (Complex)
				var parameterMcal_Mon_Settings = new SParameterDefinition()
				{
				    ParameterID = 125 + baseIndex,
				    Description = "mcalmeasurementcore_mon_settings",
				    ParamClassificationEn = EParameterClassification.PARAMETER,
				    ParameterTypeEn = EFWParameterType.COMPLEX,
				};

				#region Sub Parameters

				// This is the first field of a 32-bit word. The ten fields add up to 1 + 1 + 8 + 8
				// + 2 + 3 + 2 + 3 + 2 + 2 = 32 bits.
				var subParameterMcal_Mon_CalibEnable = new SParameterDefinition()
				{
				    ParameterID                   = 126 + baseIndex,
				    Description                   = "calibEnable",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "calibEnable",
				    TextGerman                    = "calibEnable",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.", 
				    PCOrder                       = 181,
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				// This is a single-bit enable at offset 1, right after calibEnable at offset 0. It
				// is edited as a checkbox and defaults to 1, the same as calibEnable.
				var subParameterMcal_Mon_OutputFilterSelect = new SParameterDefinition()
				{
				    ParameterID                   = 127 + baseIndex,
				    Description                   = "outputFilterSelect",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 1,
				    Bitoffset                     = 1,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "outputFilterSelect",
				    TextGerman                    = "outputFilterSelect",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.", 
				    PCOrder                       = 182,
				    InputControl                  = EInputControl.CHECKBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				// This 8-bit field sits at bits 2 to 9. The limits of 24 to 226 are narrower than
				// the raw range of 0 to 255.
				var subParameterMcal_Mon_LowerTriggerLevel = new SParameterDefinition()
				{
				    ParameterID                   = 128 + baseIndex,
				    Description                   = "lowerTriggerLevel",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 2,
				    Min                           = 24,
				    Max                           = 226,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "lowerTriggerLevel",
				    TextGerman                    = "lowerTriggerLevel",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine + "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine + "That//s why the option of directly parameterizing the register value is provided.",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine + "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine + "That//s why the option of directly parameterizing the register value is provided.", 
				    PCOrder                       = 183,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 115 
				};

				// This field sits at bits 10 to 17. The default of 145 is above the lower trigger
				// default of 115.
				var subParameterMcal_Mon_UpperTriggerLevel = new SParameterDefinition()
				{
				    ParameterID                   = 129 + baseIndex,
				    Description                   = "upperTriggerLevel",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 10,
				    Min                           = 24,
				    Max                           = 226,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "upperTriggerLevel",
				    TextGerman                    = "upperTriggerLevel",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine + "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine + "That//s why the option of directly parameterizing the register value is provided.",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine + "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine + "That//s why the option of directly parameterizing the register value is provided.", 
				    PCOrder                       = 184,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 145 
				};

				// This field sits at bits 18 and 19. The four combobox entries map to values 0 to
				// 3, and the default of 2 selects the third entry.
				var subParameterMcal_Mon_FilterCoefficients = new SParameterDefinition()
				{
				    ParameterID                   = 130 + baseIndex,
				    Description                   = "filterCoefficients",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 18,
				    Min                           = 0,
				    Max                           = 3,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "filterCoefficients",
				    TextGerman                    = "filterCoefficients",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.", 
				    PCOrder                       = 185,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements              = new List<Enum> {
                                                        EFilterCoefficientsWeight.ONE_HALF, EFilterCoefficientsWeight.ONE_QUARTER, 
                                                        EFilterCoefficientsWeight.ONE_EIGHTH, EFilterCoefficientsWeight.ONE_SIXTEENTH
                                                    }, 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 2 
				};

				// The sample count is 2 to the power of the field value: 0 gives 1 sample and 7
				// gives 128 samples.
				var subParameterMcal_Mon_LowerTriggerTime = new SParameterDefinition()
				{
				    ParameterID                   = 131 + baseIndex,
				    Description                   = "lowerTriggerTime",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 3,
				    Bitoffset                     = 20,
				    Min                           = 0,
				    Max                           = 7,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "lowerTriggerTime",
				    TextGerman                    = "lowerTriggerTime",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)", 
				    PCOrder                       = 186,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				// This field sits at bits 23 and 24. The default of 1 selects the second
				// hysteresis entry.
				var subParameterMcal_Mon_LowerHysteresis = new SParameterDefinition()
				{
				    ParameterID                   = 132 + baseIndex,
				    Description                   = "lowerHysteresis",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 23,
				    Min                           = 0,
				    Max                           = 3,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "lowerHysteresis",
				    TextGerman                    = "lowerHysteresis",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold", 
				    PCOrder                       = 187,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements              = new List<Enum> {
                                                          EHysteresis.OFF, EHysteresis.FOUR, 
                                                          EHysteresis.EIGHT, EHysteresis.SIXTEEN
				                                    }, 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				// This 3-bit field sits at bits 25 to 27, with limits 0 to 7. Per its help text,
				// the filter acts after 1 << value samples, so the default of 0 means 1 sample and
				// 3 would mean 8.
				var subParameterMcal_Mon_UpperTriggerTime = new SParameterDefinition()
				{
				    ParameterID                   = 133 + baseIndex,
				    Description                   = "upperTriggerTime",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 3,
				    Bitoffset                     = 25,
				    Min                           = 0,
				    Max                           = 7,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "upperTriggerTime",
				    TextGerman                    = "upperTriggerTime",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)", 
				    PCOrder                       = 188,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0,
				    DefaultValue                  = 0
				};

				// This 2-bit field sits at bits 28 and 29 and offers the same four hysteresis
				// entries as lowerHysteresis. Its default of 1, which selects the second entry,
				// also matches the lower side.
				var subParameterMcal_Mon_UpperHysteresis = new SParameterDefinition()
				{
				    ParameterID                   = 134 + baseIndex,
				    Description                   = "upperHysteresis",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 28,
				    Min                           = 0,
				    Max                           = 3,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "upperHysteresis",
				    TextGerman                    = "upperHysteresis",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold", 
				    PCOrder                       = 189,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements              = new List<Enum> {
                                                        EHysteresis.OFF, EHysteresis.FOUR, 
                                                        EHysteresis.EIGHT, EHysteresis.SIXTEEN
                                                      }, 
				    EnableComboboxValueInput      = false,
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				// This field sits at bits 30 and 31. Only values 0 to 2 are allowed, which leaves
				// value 3 unused.
				var subParameterMcal_Mon_MeasurementMode = new SParameterDefinition()
				{
				    ParameterID                   = 135 + baseIndex,
				    Description                   = "measurementMode",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.BITELEMENT,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 2,
				    Bitoffset                     = 30,
				    Min                           = 0,
				    Max                           = 2,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "measurementMode",
				    TextGerman                    = "measurementMode",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal",
				    HelpTextGerman                = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal", 
				    PCOrder                       = 190,
				    InputControl                  = EInputControl.COMBOBOX,
                    ComboboxElements              = new List<Enum> {
                                                        EMeasurementMode.UPPER_LOWER_VOLT_LMT,
                                                        EMeasurementMode.LOWER_VOLT_LIMIT,
                                                        EMeasurementMode.UPPER_VOLT_LIMIT
                                                      }, 
				    EnableComboboxValueInput      = false,

				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

                #endregion

			    // The keys are 181 to 190, each matching its child's PCOrder.
			    parameterMcal_Mon_Settings.ParameterList = new SortedList<int, SParameterDefinition>()
			    {
			        {
			            181, subParameterMcal_Mon_CalibEnable
			        },
			        {
			            182, subParameterMcal_Mon_OutputFilterSelect
			        },
			        {
			            183, subParameterMcal_Mon_LowerTriggerLevel
			        },
			        {
			            184, subParameterMcal_Mon_UpperTriggerLevel
			        },
			        {
			            185, subParameterMcal_Mon_FilterCoefficients
			        },
			        {
			            186, subParameterMcal_Mon_LowerTriggerTime
			        },
			        {
			            187, subParameterMcal_Mon_LowerHysteresis
			        },
			        {
			            188, subParameterMcal_Mon_UpperTriggerTime
			        },
			        {
			            189, subParameterMcal_Mon_UpperHysteresis
			        },
			        {
			            190, subParameterMcal_Mon_MeasurementMode
			        },
			    };

			    // Unsigned, like all ten children. None of them is signed.
			    parameterMcal_Mon_Settings.SignedEn                 = ESigned.UNSIGNED;
			    // The width must match the child total: the last field ends at offset 30 + width 2
			    // = 32.
			    parameterMcal_Mon_Settings.Bitcount                 = 32;
			    // The word sits at offset 0. Its children run from calibEnable at offset 0 to
			    // measurementMode at offsets 30 and 31.
			    parameterMcal_Mon_Settings.Bitoffset                = 0;
			    // Not set at the word level. The explicit ranges are on the children: 24 to 226
			    // for both trigger levels, 0 to 3 for the filter coefficients and the two
			    // hysteresis fields, 0 to 7 for both trigger times, and 0 to 2 for
			    // measurementMode. The two enables keep 0 and 0.
			    parameterMcal_Mon_Settings.Min                      = 0;
			    // Max stays 0 on the word. The largest child bound written in this group is 226.
			    parameterMcal_Mon_Settings.Max                      = 0;
			    // Zero on the word and on all ten children. The trigger levels are given directly
			    // as 8-bit register values, not as volts.
			    parameterMcal_Mon_Settings.Scaling                  = 0;
			    // Zero here and on every child.
			    parameterMcal_Mon_Settings.Multiplier               = 0;
			    // Writable, the same as every field in this word.
			    parameterMcal_Mon_Settings.ACL                      = EAccessControls.READ_WRITE;
			    // NO_ACCESS, as everywhere in this release.
			    parameterMcal_Mon_Settings.CustomerVisibility       = EAccessControls.NO_ACCESS;
			    // No delegate on the container, and none on any of the ten children.
			    parameterMcal_Mon_Settings.ConvertFunctionToFW      = null;
			    // Null in both directions, matching the firmware-side setting.
			    parameterMcal_Mon_Settings.ConvertFunctionToPC      = null;
			    // Empty. The children are labelled with their raw field names, such as
			    // calibEnable, lowerTriggerLevel and measurementMode.
			    parameterMcal_Mon_Settings.TextEnglish              = "";
			    // The German text matches the empty English one.
			    parameterMcal_Mon_Settings.TextGerman               = "";
			    // No group name for this word.
			    parameterMcal_Mon_Settings.GroupNameEnglish         = "";
			    // The German group name matches the empty English one.
			    parameterMcal_Mon_Settings.GroupNameGerman          = "";
			    // PCOrder 180 puts the word after the Vmon gain (173) and ahead of its children
			    // (181 to 190) and upperVsLimit (200).
			    parameterMcal_Mon_Settings.PCOrder                  = 180;
			    // TEXTBOX at the word level. The children use three kinds of control: CHECKBOX for
			    // the enables, TEXTBOX for levels and times, and COMBOBOX for filter, hysteresis
			    // and mode.
			    parameterMcal_Mon_Settings.InputControl             = EInputControl.TEXTBOX;
                // A new empty list for the container. The combobox lists that matter here are on
                // filterCoefficients, both hysteresis fields and measurementMode.
                parameterMcal_Mon_Settings.ComboboxElements         = new List<Enum>();
			    // No unit on the word, and none on its children.
			    parameterMcal_Mon_Settings.Unit                     = "";
			    // Zero decimals, as on all ten children.
			    parameterMcal_Mon_Settings.NumericPrecision         = 0;
			    // The word-level default is 0, while most children carry non-zero defaults: 1 for
			    // both enables, 115 and 145 for the trigger levels, 2 for the filter coefficients
			    // and 1 for each hysteresis. Only the two trigger times and measurementMode
			    // default to 0.
			    parameterMcal_Mon_Settings.DefaultValue             = 0;

				#region Parameter List

			    // The container's slot is 180, ahead of its children at 181 to 190.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(180, parameterMcal_Mon_Settings);

				#endregion

				// Set parameter ID 7220 "upperVsLimit" (Parameter)
				var parameterUpperVsLimit = new SParameterDefinition()
				{
				    ParameterID                   = 120 + baseIndex,
				    Description                   = "upperVsLimit",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = -10,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Upper VS Limit",
				    TextGerman                    = "Upper VS Limit",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.",
				    HelpTextGerman                = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.", 
				    PCOrder                       = 200,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "V", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 31 
				};

				#region Parameter List

			    // Scaling is -10. The limits are 0 to 100 V and the default is 31 V.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(200, parameterUpperVsLimit);

				#endregion

				// Set parameter ID 7221 "lowerVsLimit" (Parameter)
				var parameterLowerVsLimit = new SParameterDefinition()
				{
				    ParameterID                   = 121 + baseIndex,
				    Description                   = "lowerVsLimit",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 100,
				    Scaling                       = -10,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "Lower VS Limit",
				    TextGerman                    = "Lower VS Limit",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.",
				    HelpTextGerman                = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.", 
				    PCOrder                       = 201,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "V", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 15 
				};

				#region Parameter List

			    // This uses the same scaling as the upper limit, with a default of 15 V.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(201, parameterLowerVsLimit);

				#endregion

				// Set parameter ID 7222 "bootErrorDetectionTimeout" (Parameter)
				var parameterBootErrorDetectionTimeout = new SParameterDefinition()
				{
				    ParameterID                   = 122 + baseIndex,
				    Description                   = "bootErrorDetectionTimeout",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 10000,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Boot Error Detection Time",
				    TextGerman                    = "Boot Error Detection Time",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Bootup blanking time for settings errors in measurements involving voltage.",
				    HelpTextGerman                = @"Bootup blanking time for settings errors in measurements involving voltage.", 
				    PCOrder                       = 202,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "ms", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 5000 
				};

				#region Parameter List

			    // This is raw ms with no conversion, a maximum of 10000 and a default of 5000.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(202, parameterBootErrorDetectionTimeout);

				#endregion

				// Set parameter ID 7248 "lockInAmpQuadraticCoefficient" (Parameter)
				var parameterLockInAmpQuadraticCoefficient = new SParameterDefinition()
				{
				    ParameterID                   = 148 + baseIndex,
				    Description                   = "lockInAmpQuadraticCoefficient",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = -0.0015m,
				    Max                           = +0.0015m,
				    Scaling                       = -15,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "lockInAmpQuadraticCoefficient",
				    TextGerman                    = "lockInAmpQuadraticCoefficient",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.",
				    HelpTextGerman                = @"Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.", 
				    PCOrder                       = 205,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 4, 
				    DefaultValue                  = 0
				};

				#region Parameter List

			    // With Scaling -15, the limit of ±0.0015 is close to ±0.0015 × 32768 ≈ ±49 raw
			    // counts. A value of 0 reduces the polynomial to linear.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(205, parameterLockInAmpQuadraticCoefficient);

				#endregion

				// Set parameter ID 7249 "lockInAmpLinearCoefficient" (Parameter)
				var parameterLockInAmpLinearCoefficient = new SParameterDefinition()
				{
				    ParameterID                   = 149 + baseIndex,
				    Description                   = "lockInAmpLinearCoefficient",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = -7,
				    Max                           = 7,
				    Scaling                       = -12,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = ScaleToFWFunction,
				    ConvertFunctionToPC           = ScaleToPCFunction,
				    TextEnglish                   = "lockInAmpLinearCoefficient",
				    TextGerman                    = "lockInAmpLinearCoefficient",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.",
				    HelpTextGerman                = @"Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.", 
				    PCOrder                       = 206,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 4, 
				    DefaultValue                  = 1 
				};

				#region Parameter List

			    // With Scaling -12, the limit of ±7 is about ±28672 raw counts, inside the signed
			    // 16-bit range. The default of 1 passes the raw value through unchanged.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(206, parameterLockInAmpLinearCoefficient);

				#endregion

				// Set parameter ID 7250 "lockInAmpConstant" (Parameter)
				var parameterLockInAmpConstant = new SParameterDefinition()
				{
				    ParameterID                   = 150 + baseIndex,
				    Description                   = "lockInAmpConstant",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.SIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "lockInAmpConstant",
				    TextGerman                    = "lockInAmpConstant",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Constant term for quadratic polynomial calculation.",
				    HelpTextGerman                = @"Constant term for quadratic polynomial calculation.", 
				    PCOrder                       = 207,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // No scaling or explicit limits are set, so the bounds come from the data type.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(207, parameterLockInAmpConstant);

				#endregion

				// Set parameter ID 7255 "brokenSensorAbsLimit" (Parameter)
				var parameterBrokenSensorAbsLimit = new SParameterDefinition()
				{
				    ParameterID                   = 155 + baseIndex,
				    Description                   = "brokenSensorAbsLimit",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 32767,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "brokenSensorAbsLimit",
				    TextGerman                    = "brokenSensorAbsLimit",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.",
				    HelpTextGerman                = @"Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.", 
				    PCOrder                       = 208,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = (short) (0x7FFF * 0.9) 
				};

				#region Parameter List

			    // The default is 32767 × 0.9 = 29490.3, which the cast to short truncates to
			    // 29490.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(208, parameterBrokenSensorAbsLimit);

				#endregion

				// Set parameter ID 7256 "brokenSensorDeltaLimit" (Parameter)
				var parameterBrokenSensorDeltaLimit = new SParameterDefinition()
				{
				    ParameterID                   = 156 + baseIndex,
				    Description                   = "brokenSensorDeltaLimit",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 32767,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "brokenSensorDeltaLimit",
				    TextGerman                    = "brokenSensorDeltaLimit",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.",
				    HelpTextGerman                = @"Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.", 
				    PCOrder                       = 209,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = (short)(0x7FFF * 0.3) 
				};

				#region Parameter List

			    // The default is 32767 × 0.3 = 9830.1, which the cast truncates to 9830.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(209, parameterBrokenSensorDeltaLimit);

				#endregion

				// Set parameter ID 7257 "brokenSensorHighpassFilterLimit" (Parameter)
				var parameterBrokenSensorHighpassFilterLimit = new SParameterDefinition()
				{
				    ParameterID                   = 157 + baseIndex,
				    Description                   = "brokenSensorHighpassFilterLimit",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 16,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 32767,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "brokenSensorHighpassFilterLimit",
				    TextGerman                    = "brokenSensorHighpassFilterLimit",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.",
				    HelpTextGerman                = @"Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.", 
				    PCOrder                       = 210,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1500 
				};

				#region Parameter List

			    // The limit is in raw units, with a default of 1500.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(210, parameterBrokenSensorHighpassFilterLimit);

				#endregion

				// Set parameter ID 7258 "brokenSensorHighpassFilterFactor" (Parameter)
				var parameterBrokenSensorHighpassFilterFactor = new SParameterDefinition()
				{
				    ParameterID                   = 158 + baseIndex,
				    Description                   = "brokenSensorHighpassFilterFactor ",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 1,
				    Max                           = 16,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "brokenSensorHighpassFilterFactor ",
				    TextGerman                    = "brokenSensorHighpassFilterFactor ",
				    GroupNameEnglish              = "",
				    GroupNameGerman               = "",
				    HelpTextEnglish               = @"Filter factor of the 1. order high-pass filter for the broken sensor detection.",
				    HelpTextGerman                = @"Filter factor of the 1. order high-pass filter for the broken sensor detection.", 
				    PCOrder                       = 211,
				    InputControl                  = EInputControl.TEXTBOX,
				    EnableComboboxValueInput      = false,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 1 
				};

				#region Parameter List

			    // The limits are 1 to 16, so 0 is rejected. The trailing space in the name is part
			    // of the stored text.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(211, parameterBrokenSensorHighpassFilterFactor);

				#endregion

				// Set parameter ID 7264 "defaultNumberOfNodesInNetwork" (Parameter)
				var parameterdefaultNumberOfNodesInNetwork = new SParameterDefinition()
				{
				    ParameterID                   = 164 + baseIndex,
				    Description                   = "defaultNumberOfNodesInNetwork",
				    ParamClassificationEn         = EParameterClassification.PARAMETER,
				    ParameterTypeEn               = EFWParameterType.PARAMETER,
				    ParameterList                 = null,
				    SignedEn                      = ESigned.UNSIGNED,
				    Bitcount                      = 8,
				    Bitoffset                     = 0,
				    Min                           = 0,
				    Max                           = 0,
				    Scaling                       = 0,
				    Multiplier                    = 0,
				    ACL                           = EAccessControls.READ_WRITE,
				    CustomerVisibility            = EAccessControls.NO_ACCESS,
				    ConvertFunctionToFW           = null,
				    ConvertFunctionToPC           = null,
				    TextEnglish                   = "Default Num of Network Nodes",
				    TextGerman                    = "Default Num of Network Nodes",
				    GroupNameEnglish              = "Developer Feature",
				    GroupNameGerman               = "Developer Feature",
				    HelpTextEnglish               = "Developer feature for ISP Tune firmware",
				    HelpTextGerman                = "Developer feature for ISP Tune firmware", 
				    PCOrder                       = 1001,
				    InputControl                  = EInputControl.TEXTBOX,
                    ComboboxElements              = new List<Enum>(), 
				    Unit                          = "", 
				    NumericPrecision              = 0, 
				    DefaultValue                  = 0 
				};

				#region Parameter List

			    // The slot is 212 while PCOrder is 1001, which places this entry in the Developer
			    // Feature group.
			    parameterSetDefinitionFactoryParameters_DMS150.Add(212, parameterdefaultNumberOfNodesInNetwork);

				#endregion
			#endregion
							
			#region Dependecies

			// This refers to the same list, not a copy, so any change below also changes
			// parameterSetDefinitionFactoryParameters_DMS150.
			var flattenParameterSetDefinition = parameterSetDefinitionFactoryParameters_DMS150;
			// The loop walks the top-level SortedList in ascending slot order and does not descend
			// into containers' ParameterList. It only appends to a list reached through each Value
			// and never adds or removes keys, so the enumeration stays valid while it runs.
			foreach (var currentParameter in flattenParameterSetDefinition)
			{
				// The IDs 7192 and 7194 are the charge and discharge selectors. Only top-level
				// entries are visited, which is enough here because both are top-level.
				if (currentParameter.Value.ParameterID == (7100 + 92) || currentParameter.Value.ParameterID == (7100 + 94))
				{
					// This appends every EChargeDischargeCurrent value to the lists that were
					// created empty above. Running it twice on the same objects would add each
					// value twice, but each call builds fresh definitions.
					currentParameter.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrent)).Cast<Enum>().ToList());
				}
			}

            // The charge and discharge selectors are registered as calculation bases.
            lstBaseParameterFWCalc.AddRange((new[] { 7100 + 92 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // The discharge selector's ID, 7194, is added after 7192. The Where filter is
            // evaluated as AddRange reads it, so an ID already in the list would be skipped. After
            // these two lines the list is [7192, 7194].
            lstBaseParameterFWCalc.AddRange((new[] { 7100 + 94 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));
            

            // The CSA gain (7158) and shunt calibration (7161) are recorded together with each
            // denominator: 7163, 7166, 7169 and 7172.
            lstBaseParameterFWCalc.AddRange((new[] { 7100 + 58, 7100 + 61, 7100 + 63 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));
			// 7158 and 7161 are already present from the previous line, so the filter lets only
			// 7166 through. The list becomes [7192, 7194, 7158, 7161, 7163, 7166].
			lstBaseParameterFWCalc.AddRange((new[] { 7100 + 58, 7100 + 61, 7100 + 66 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));
			// For the same reason only 7169 is added here, which gives seven IDs.
			lstBaseParameterFWCalc.AddRange((new[] { 7100 + 58, 7100 + 61, 7100 + 69 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));
			// Only 7172 passes the filter, which gives eight IDs: 7192, 7194, 7158, 7161, 7163,
			// 7166, 7169 and 7172.
			lstBaseParameterFWCalc.AddRange((new[] { 7100 + 58, 7100 + 61, 7100 + 72 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));
			// 7161 is already in the list from the groups above, so the filter passes nothing and
			// the list keeps its eight IDs in the order they were first added.
			lstBaseParameterFWCalc.AddRange((new[] { 7100 + 61 }).Where(x => !lstBaseParameterFWCalc.Contains(x)));

			// Distinct leaves each ID once, even though the groups above repeat 7158 and 7161.
			lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();
			#endregion

			// Min and Max values of 0 are filled in here from the data type. This must happen
			// before the set is flattened and stored.
			flattenParameterSetDefinition = SetMinMaxDataTypeLimits(flattenParameterSetDefinition, true);

			// Removing before adding lets a rebuild replace the stored layout instead of failing
			// on a duplicate key.
			if (oParameterSetDefinitionsDict.ContainsKey(currentFirmwareVersion))
			{
				// ContainsKey, Remove and Add run under the instance lock taken by the
				// Synchronized attribute. That lock only excludes other callers that take the same
				// lock on this instance.
				oParameterSetDefinitionsDict.Remove(currentFirmwareVersion);
			}
			// The flat form is built from the same definitions, after the limits have been set.
			oParameterSetDefinitionsDict.Add(currentFirmwareVersion, GetFlatParameterStructure(flattenParameterSetDefinition, currentFirmwareVersion));

			// The nested set follows the same replace-on-rebuild rule.
			if (oParameterSetDefinitions.ContainsKey(currentFirmwareVersion))
			{
				// An earlier nested set for 1.5.0 is dropped so that the Add below does not throw
				// on the existing key.
				oParameterSetDefinitions.Remove(currentFirmwareVersion);
			}
			// The value stored is the return value of SetMinMaxDataTypeLimits, which is the same
			// object that was passed to GetFlatParameterStructure above. Readers of the nested and
			// flat dictionaries therefore see the set as it stood after that call.
			oParameterSetDefinitions.Add(currentFirmwareVersion, flattenParameterSetDefinition);

			// The calculation-base IDs follow the same replace-on-rebuild rule.
			if (ParameterBaseFWCalculation.ContainsKey(currentFirmwareVersion))
			{
				// An earlier ID list for this version is removed before the new one is stored.
				ParameterBaseFWCalculation.Remove(currentFirmwareVersion);
			}
			// The stored list holds the eight calculation-base IDs in first-added order: 7192,
			// 7194, 7158, 7161, 7163, 7166, 7169, 7172. It is the list produced by Distinct, not
			// the one filled above.
			ParameterBaseFWCalculation.Add(currentFirmwareVersion, lstBaseParameterFWCalc);
		}
	}
}
