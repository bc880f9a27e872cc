/*
 * Builds the parameter table for layout 1.3 of the factory image and stores it in this instance's
 * version dictionaries. The method first records the image size for version 1.3. Unless a lazy
 * load is asked for, it then creates one SParameterDefinition for each field and adds it to a
 * SortedList keyed by sort order. Complex entries own separate child lists of bit elements that
 * divide one container word between them. After the last definition it fills the two
 * current-selector comboboxes from an enum, gathers a de-duplicated list of calculation-base IDs,
 * and passes the table through SetMinMaxDataTypeLimits. Finally it stores the tree, its flattened
 * form and the base list under version 1.3, replacing any earlier entries for that version.
 */
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool;
using GarroVik.FlashTool.DataTypes;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMS : IFactoryParameter
    {
        /// <summary>
        /// Synchronized locks on this instance for the whole build. Two builds therefore cannot
        /// interleave their writes to the shared version dictionaries filled at the end.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure130(bool lazyLoad = false)
        {
            // Every dictionary written by this method is keyed by this version, so all the tables
            // below belong to layout 1.3.
            Version cVersion = new Version(1, 3, 0);
            // The image size is registered before the lazy-load exit, so a size lookup works even
            // when the definitions were never built. The ContainsKey guard lets the method run
            // more than once without Add throwing on a duplicate key.
            if (!dictFactoryImageSizes.ContainsKey(cVersion)) dictFactoryImageSizes.Add(cVersion, C_FACTORY_IMAGE_SIZE);

            // A lazy call stops here. Only the image size is known for this version; no parameter
            // definitions or calculation bases exist for it yet.
            if (lazyLoad) return;
            // Collects the IDs of parameters that firmware-side calculations depend on. It is
            // stored per version at the end of the method.
            List<int> lstBaseParameterFWCalc = new List<int>();

            // This is the top-level table, keyed by sort order. SortedList.Add throws on a
            // duplicate key, so every key used with work.Add or sN.Add at this level must be
            // unique across the whole method.
            SortedList<int, SParameterDefinition> work = new SortedList<int, SParameterDefinition>();

            // #### Table of Contents ####                                                    
            // 7100  app_firmware_identity                        ==> complex                   
            //    7101  productVariant                            ==> bitelement                
            //    7102  productType                               ==> bitelement                
            //    7103  firmwareType                              ==> bitelement                
            //    7104  productLine                               ==> bitelement                
            //    7251  productVariantApplicable                  ==> bitelement                
            //    7252  productTypeApplicable                     ==> bitelement                
            //    7253  firmwareTypeApplicable                    ==> bitelement                
            //    7254  productLineApplicable                     ==> bitelement                
            // 7106  serial                                       ==> parameter                 
            // 7173  hardwareRevision                             ==> parameter                 
            // 7107  productionInfo_0-3                           ==> parameter                 
            // 7111  productionInfo_4-7                           ==> parameter                 
            // 7115  productionInfo_8-11                          ==> parameter                 
            // 7119  productionInfo_12-15                         ==> parameter                 
            // 7123  productionInfo_16-19                         ==> parameter                 
            // 7127  productionInfo_20-23                         ==> parameter                 
            // 7131  productionInfo_24-27                         ==> parameter                 
            // 7135  productionInfo_28-31                         ==> parameter                 
            // 7178  [Unused/Padding]                             ==> parameter                 
            // 7177  billOfMaterialRevision                       ==> parameter                 
            // 7174  flashWriteAutoFlushTimeout                   ==> complex                   
            //    7175  AutoFlushTimeout                          ==> bitelement                
            //    7176  AutoFlushTimeout Override                 ==> bitelement                
            // 7158  csaGain                                      ==> parameter                 
            // 7159  [Unused/Padding]                             ==> parameter                 
            // 7160  initialOffset                                ==> parameter                 
            // 7161  shuntValueCalibration                        ==> parameter                 
            // 7162  factorIDc_numerator                          ==> parameter                 
            // 7163  factorIDc_denominator                        ==> parameter                 
            // 7164  [Unused/Padding]                             ==> parameter                 
            // 7165  factor_numerator                             ==> parameter                 
            // 7166  factor_denominator                           ==> parameter                 
            // 7167  [Unused/Padding]                             ==> parameter                 
            // 7168  factor1_numerator                            ==> parameter                 
            // 7169  factor1_denominator                          ==> parameter                 
            // 7170  [Unused/Padding]                             ==> parameter                 
            // 7171  factor2_numerator                            ==> parameter                 
            // 7172  factor2_denominator                          ==> parameter                 
            // 7190  [Unused/Padding]                             ==> parameter                 
            // 7191  numberOfPolePairs                            ==> parameter                 
            // 7192  bdrvChargeCurrent_bdrvIchargeTrimSelector    ==> parameter                 
            // 7194  bdrvDischargeCurrent_bdrvIdischargeTrimSelector==> parameter                 
            // 7262  bdrvIchargeDischargeFullRange                ==> complex                   
            //    7193  bdrvChargeCurrent_bdrvIchargeFullRange    ==> bitelement                
            //    7195  bdrvDischargeCurrent_bdrvIdischargeFullRange==> bitelement                
            // 7196  bdrvDeadTime                                 ==> parameter                 
            // 7237  chargePumpStartupTimeMs                      ==> parameter                 
            // 7238  drain_source_mon_settings                    ==> complex                   
            //    7239  bdrvDsmonOverrideEnabled                  ==> bitelement                
            //    7240  bdrvDsmonHSFilterTime                     ==> bitelement                
            //    7241  bdrvDsmonLSFilterTime                     ==> bitelement                
            //    7242  bdrvDsmonBlankingTime                     ==> bitelement                
            //    7243  bdrvDsmonVThresh                          ==> bitelement                
            //    7244  bdrvCcpOverrideEnabled                    ==> bitelement                
            //    7245  bdrvCcpDisable                            ==> bitelement                
            //    7246  bdrvCcpTimsel                             ==> bitelement                
            //    7247  bdrvCcpTimmul                             ==> bitelement                
            // 7197  productionTestMode                           ==> parameter                 
            // 7188  [Unused/Padding]                             ==> parameter                 
            // 7201  sensorType                                   ==> parameter                 
            // 7202  invertSensor                                 ==> parameter                 
            // 7203  speedFactorSlow                              ==> parameter                 
            // 7204  speedFactorFast                              ==> parameter                 
            // 7205  impulseTimeoutInTicks                        ==> parameter                 
            // 7206  impulseTimeoutAfterStartInTicks              ==> parameter                 
            // 7207  directionMismatchTimeoutInTicks              ==> parameter                 
            // 7208  factAdaptiveTimeoutOn                        ==> parameter                 
            // 7209  factAdaptiveTimeout                          ==> parameter                 
            // 7210  minSpeedFastMode                             ==> parameter                 
            // 7211  factFromLastSpeed1Imp                        ==> parameter                 
            // 7212  factFromLastSpeed2Imp                        ==> parameter                 
            // 7213  sleepModeSampleDelay                         ==> parameter                 
            // 7214  impulsesPerMechanicalRevolution              ==> parameter                 
            // 7215  [Unused/Padding]                             ==> parameter                 
            // 7186  [Unused/Padding]                             ==> parameter                 
            // 7216  calibrationValuesVcp.offset                  ==> parameter                 
            // 7217  calibrationValuesVcp.gain                    ==> parameter                 
            // 7218  calibrationValuesVmon.offset                 ==> parameter                 
            // 7219  calibrationValuesVmon.gain                   ==> parameter                 
            // 7225  mcalmeasurementcore_mon_settings             ==> complex                   
            //    7226  calibEnable                               ==> bitelement                
            //    7227  outputFilterSelect                        ==> bitelement                
            //    7228  lowerTriggerLevel                         ==> bitelement                
            //    7229  upperTriggerLevel                         ==> bitelement                
            //    7230  filterCoefficients                        ==> bitelement                
            //    7231  lowerTriggerTime                          ==> bitelement                
            //    7232  lowerHysteresis                           ==> bitelement                
            //    7233  upperTriggerTime                          ==> bitelement                
            //    7234  upperHysteresis                           ==> bitelement                
            //    7235  measurementMode                           ==> bitelement                
            // 7220  upperVsLimit                                 ==> parameter                 
            // 7221  lowerVsLimit                                 ==> parameter                 
            // 7222  bootErrorDetectionTimeout                    ==> parameter                 
            // 7223  lockInAmpMaxAmplitude                        ==> parameter                 
            // 7224  [Unused/Padding]                             ==> parameter                 
            // 7248  lockInAmpQuadraticCoefficient                ==> parameter                 
            // 7249  lockInAmpLinearCoefficient                   ==> parameter                 
            // 7250  lockInAmpConstant                            ==> parameter                 

            // -------------------------------------------------------------
            // This is the definition for parameter 7100 (app_firmware_identity)

            SortedList<int, SParameterDefinition> s7100 = work;
            // This is the key of the complex entry in the top-level table. Its children use their
            // own keys inside their own child list.
            int sortOrder7100 = 0;

            // This complex entry is one 32-bit word made of eight bit elements. The widths
            // 4+12+8+4+1+1+1+1 add up to exactly 32, with offsets 0, 4, 16, 24, 28, 29, 30 and 31.
            SParameterDefinition d7100 = new SParameterDefinition();
            // ParameterID identifies the entry, and the local sort key 0 only places it in the
            // top-level table. No ID is used twice anywhere in this method, the bit elements
            // nested inside complex entries included, so the IDs stay distinct across the
            // container words and their children.
            d7100.ParameterID = 7100;
            // Description holds the identifier-style name that also appears in the table of
            // contents above. The labels shown to the user come from TextEnglish and TextGerman,
            // which this complex container leaves empty further down.
            d7100.Description = "app_firmware_identity";
            // PARAMETER is the classification most entries use. FW_PARAMETER appears only on
            // csaGain, the four numerators, and the 7262 container with its two full-range flags.
            d7100.ParamClassificationEn = EParameterClassification.PARAMETER;
            // COMPLEX marks an entry whose value is split among the bit elements in its
            // ParameterList. The container's own Bitcount, set further down once its children
            // exist, gives the width of the whole word. This method builds five such containers:
            // 7100, 7174, 7262, 7238 and 7225.
            d7100.ParameterTypeEn = EFWParameterType.COMPLEX;
            // This child list is the one instance that all eight bit elements of 7100 are added
            // to. The later s7152, s7153 and so on are only aliases of it.
            SortedList<int, SParameterDefinition> s7101 = new SortedList<int, SParameterDefinition>();
            // Keys in a child list only need to be unique inside that list.
            int sortOrder7101 = 1;  

            // Each bit element is its own SParameterDefinition object. Its Bitcount and Bitoffset
            // describe where it sits inside the word that the 7100 container spans, not a separate
            // slot of its own.
            SParameterDefinition d7101 = new SParameterDefinition();
            d7101.ParameterID = 7101;
            d7101.Description = "productVariant";
            d7101.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7101.ParameterTypeEn = EFWParameterType.BITELEMENT;
            // A null ParameterList marks a bit element as a leaf with nothing nested below it.
            // Only the five complex containers in this method get a non-null child list, and they
            // get it after all their children have been added.
            d7101.ParameterList = null;
            // Every bit element in this method is UNSIGNED. SIGNED is used only on a few top-level
            // entries: the initial offset, the four calibration bytes, and the three lock-in
            // polynomial terms.
            d7101.SignedEn = ESigned.UNSIGNED;
            // Bits 0 to 3 hold values 0 to 15.
            d7101.Bitcount = 4;
            // Offset 0 puts the variant in the lowest bits of the identity word. Read as a bit
            // field, its mask in the 32-bit word is 0x0000000F.
            d7101.Bitoffset = 0;
            // Min and Max are both 0 here, as for most entries in this method. Explicit limits are
            // set only on the entries that need them.
            d7101.Min = 0;
            // Entries that do need bounds, such as csaGain (10 to 20) or numberOfPolePairs (1 to
            // 255), set Min and Max explicitly. Here both remain at 0.
            d7101.Max = 0;
            // Scaling and Multiplier both stay 0. Entries that use a non-zero value set it
            // together with the two scale delegates, as the dead time does with Multiplier 10 and
            // several factors do with negative Scaling values.
            d7101.Scaling = 0;
            d7101.Multiplier = 0;
            // READ_WRITE is used by every entry except the eight production-info words, which are
            // READ.
            d7101.ACL = EAccessControls.READ_WRITE;
            // Every definition built in this method, children included, sets CustomerVisibility to
            // NO_ACCESS.
            d7101.CustomerVisibility = EAccessControls.NO_ACCESS;
            // With both delegates null, this entry has no conversion functions attached. The
            // delegate pair of ScaleToFWFunction and ScaleToPCFunction is set only on entries that
            // list it explicitly, such as the factors, limits and timeouts further down.
            d7101.ConvertFunctionToFW = null;
            d7101.ConvertFunctionToPC = null;
            // The English and German display texts are the same string here. The same holds for
            // the label and help texts of every entry in this method.
            d7101.TextEnglish = "Product Variant";
            d7101.TextGerman = "Product Variant";
            d7101.HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            d7101.HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            // Group names are left empty on every entry built here, so no definition in this
            // layout carries a group label.
            d7101.GroupNameEnglish = "";
            d7101.GroupNameGerman = "";
            // Inside the 7100 child list, PCOrder values 1 to 8 equal the child sort keys, so the
            // display position and the list position agree for each bit element.
            d7101.PCOrder = 1;
            // COMBOBOX goes together with the non-empty ComboboxElements list below. Checkbox and
            // textbox entries in this method get an empty list instead.
            d7101.InputControl = EInputControl.COMBOBOX;
            // Only one enum value is listed. Because EnableComboboxValueInput is true, values
            // outside this list can still be typed in.
            d7101.ComboboxElements = new List<Enum>() { EInternalProductVariant_Standard.STANDARD };
            d7101.EnableComboboxValueInput = true; // user can enter values for combobox
            d7101.Unit = "";
            // Precision 0 fits whole-number fields. The fractional entries raise it: shunt
            // calibration uses 5, dead time 1, the speed factors 3, the timeouts 2, and the
            // lock-in terms 4.
            d7101.NumericPrecision = 0;
            // The variant default is 0, the lowest value of its 4-bit range.
            d7101.DefaultValue = 0;

            // Key 1 makes the variant the first entry of the 7100 child list. SortedList orders
            // children by key whatever the order of the Add calls.
            s7101.Add(sortOrder7101, d7101);
            // This is an alias, not a new list. Adding through s7152 puts the element into the
            // same child list as 7101.
            SortedList<int, SParameterDefinition> s7152 = s7101;
            // Every key added through one of the aliases of s7101 must differ from every other key
            // in that one list, because all the aliases point at the same SortedList and Add
            // throws on a repeated key.
            int sortOrder7152 = 2;  

            // The variable name d7152 differs from the parameter ID 7102 set below. The
            // ParameterID is what identifies the entry.
            SParameterDefinition d7152 = new SParameterDefinition();
            d7152.ParameterID = 7102;
            d7152.Description = "productType";
            // The children of 7100 are classified PARAMETER, the same as their container.
            d7152.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7152.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7152.ParameterList = null;
            d7152.SignedEn = ESigned.UNSIGNED;
            // 12 bits at offset 4 occupy bits 4 to 15, so the value range is 0 to 4095.
            d7152.Bitcount = 12;
            // Offset 4 is 0 + 4, the first bit after the variant, so the two fields abut with no
            // gap. The product type mask is 0x0000FFF0.
            d7152.Bitoffset = 4;
            d7152.Min = 0;
            d7152.Max = 0;
            d7152.Scaling = 0;
            d7152.Multiplier = 0;
            d7152.ACL = EAccessControls.READ_WRITE;
            d7152.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7152.ConvertFunctionToFW = null;
            d7152.ConvertFunctionToPC = null;
            d7152.TextEnglish = "Product Type";
            d7152.TextGerman = "Product Type";
            d7152.HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            d7152.HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            d7152.GroupNameEnglish = "";
            d7152.GroupNameGerman = "";
            // PCOrder 2 equals sortOrder7152, so the child's display order matches its key in the
            // shared child list.
            d7152.PCOrder = 2;
            d7152.InputControl = EInputControl.COMBOBOX;
            // Five product-type enum members are named choices for this 12-bit field. The default
            // 13 set below is not tied to any one of them by this code.
            d7152.ComboboxElements = new List<Enum>() { EInternalProductType.UNKNOWN, EInternalProductType.DMS_GENERIC, EInternalProductType.DMS_DMD500, EInternalProductType.DMS_DMD660, EInternalProductType.DMS_DMG90 };
            d7152.EnableComboboxValueInput = true; // user can enter values for combobox
            d7152.Unit = "";
            d7152.NumericPrecision = 0;
            // The default 13 must be a value that fits the 12-bit field. It does not have to match
            // one of the listed combobox enum entries, since free input is enabled.
            d7152.DefaultValue = 13;

            s7152.Add(sortOrder7152, d7152);
            SortedList<int, SParameterDefinition> s7153 = s7101;
            int sortOrder7153 = 3;  

            SParameterDefinition d7153 = new SParameterDefinition();
            // firmwareType is the third child of 7100. Its key and its PCOrder are both 3.
            d7153.ParameterID = 7103;
            d7153.Description = "firmwareType";
            d7153.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7153.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7153.ParameterList = null;
            d7153.SignedEn = ESigned.UNSIGNED;
            // 8 bits at offset 16 occupy bits 16 to 23.
            d7153.Bitcount = 8;
            // Offset 16 is 4 + 12, the first bit after productType. As a bit field its mask is
            // 0x00FF0000.
            d7153.Bitoffset = 16;
            d7153.Min = 0;
            d7153.Max = 0;
            d7153.Scaling = 0;
            d7153.Multiplier = 0;
            d7153.ACL = EAccessControls.READ_WRITE;
            d7153.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7153.ConvertFunctionToFW = null;
            d7153.ConvertFunctionToPC = null;
            d7153.TextEnglish = "Firmware Type";
            d7153.TextGerman = "Firmware Type";
            d7153.HelpTextEnglish = "Firmware Type";
            d7153.HelpTextGerman = "Firmware Type";
            d7153.GroupNameEnglish = "";
            d7153.GroupNameGerman = "";
            d7153.PCOrder = 3;
            d7153.InputControl = EInputControl.COMBOBOX;
            // Six platform members are listed for an 8-bit field whose raw range is 0 to 255.
            d7153.ComboboxElements = new List<Enum>() { EFWPlatformType.UNKNOWN, EFWPlatformType.OFFICE_PLATFORM, EFWPlatformType.OFFICE_MODULEKIT, EFWPlatformType.HOME_CARE_PLATFORM, EFWPlatformType.HOME_MODULEKIT, EFWPlatformType.HANDSET_PLATFORM };
            d7153.EnableComboboxValueInput = true; // user can enter values for combobox
            d7153.Unit = "";
            d7153.NumericPrecision = 0;
            // The default 2 is a raw field value. Which listed member it matches depends on the
            // numeric values of EFWPlatformType.
            d7153.DefaultValue = 2;

            s7153.Add(sortOrder7153, d7153);
            SortedList<int, SParameterDefinition> s7154 = s7101;
            int sortOrder7154 = 4;  

            SParameterDefinition d7154 = new SParameterDefinition();
            d7154.ParameterID = 7104;
            d7154.Description = "productLine";
            d7154.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7154.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7154.ParameterList = null;
            d7154.SignedEn = ESigned.UNSIGNED;
            // 4 bits at offset 24 occupy bits 24 to 27, which leaves the top nibble for the four
            // applicable flags.
            d7154.Bitcount = 4;
            // Offset 24 is 16 + 8, directly after firmwareType. The mask is 0x0F000000.
            d7154.Bitoffset = 24;
            d7154.Min = 0;
            d7154.Max = 0;
            d7154.Scaling = 0;
            d7154.Multiplier = 0;
            d7154.ACL = EAccessControls.READ_WRITE;
            d7154.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7154.ConvertFunctionToFW = null;
            d7154.ConvertFunctionToPC = null;
            d7154.TextEnglish = "Product Line";
            d7154.TextGerman = "Product Line";
            d7154.HelpTextEnglish = "Product Line";
            d7154.HelpTextGerman = "Product Line";
            d7154.GroupNameEnglish = "";
            d7154.GroupNameGerman = "";
            d7154.PCOrder = 4;
            d7154.InputControl = EInputControl.COMBOBOX;
            // Four product lines are offered for the 4-bit field, whose raw range is 0 to 15.
            d7154.ComboboxElements = new List<Enum>() { EProductLine.UNKNOWN, EProductLine.OFFICE, EProductLine.HOME_CARE, EProductLine.HANDSET };
            d7154.EnableComboboxValueInput = true; // user can enter values for combobox
            d7154.Unit = "";
            d7154.NumericPrecision = 0;
            d7154.DefaultValue = 1;

            s7154.Add(sortOrder7154, d7154);
            // The variable name s7162 is reused later as an ID (factorIDc_numerator), but here it
            // is only another alias of the 7100 child list.
            SortedList<int, SParameterDefinition> s7162 = s7101;
            int sortOrder7162 = 5;  

            SParameterDefinition d7162 = new SParameterDefinition();
            // The "Applicable" flags take single bits 28 to 31, one per identity field above.
            d7162.ParameterID = 7251;
            d7162.Description = "productVariantApplicable";
            d7162.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7162.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7162.ParameterList = null;
            d7162.SignedEn = ESigned.UNSIGNED;
            // With one bit, the checkbox maps to 0 or 1.
            d7162.Bitcount = 1;
            // Bit 28 is 24 + 4, the first bit after productLine. Its mask is 0x10000000.
            d7162.Bitoffset = 28;
            d7162.Min = 0;
            d7162.Max = 0;
            d7162.Scaling = 0;
            d7162.Multiplier = 0;
            d7162.ACL = EAccessControls.READ_WRITE;
            d7162.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7162.ConvertFunctionToFW = null;
            d7162.ConvertFunctionToPC = null;
            d7162.TextEnglish = "productVariantApplicable";
            d7162.TextGerman = "productVariantApplicable";
            d7162.GroupNameEnglish = "";
            d7162.GroupNameGerman = "";
            d7162.HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            d7162.HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            d7162.PCOrder = 5;
            d7162.InputControl = EInputControl.CHECKBOX;
            // A checkbox needs no choices, so it gets an empty element list, the same as the
            // textbox entries.
            d7162.ComboboxElements = new List<Enum>() { };
            d7162.Unit = "";
            d7162.NumericPrecision = 0;
            // With this default of 0 and the three that follow, all four applicable flags start
            // cleared, so the top nibble of the identity word defaults to zero.
            d7162.DefaultValue = 0;

            s7162.Add(sortOrder7162, d7162);
            SortedList<int, SParameterDefinition> s7163 = s7101;
            int sortOrder7163 = 6;  

            SParameterDefinition d7163 = new SParameterDefinition();
            d7163.ParameterID = 7252;
            d7163.Description = "productTypeApplicable";
            d7163.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7163.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7163.ParameterList = null;
            d7163.SignedEn = ESigned.UNSIGNED;
            d7163.Bitcount = 1;
            // Bit 29 follows the productVariantApplicable flag. Its mask is 0x20000000.
            d7163.Bitoffset = 29;
            d7163.Min = 0;
            d7163.Max = 0;
            d7163.Scaling = 0;
            d7163.Multiplier = 0;
            d7163.ACL = EAccessControls.READ_WRITE;
            d7163.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7163.ConvertFunctionToFW = null;
            d7163.ConvertFunctionToPC = null;
            d7163.TextEnglish = "productTypeApplicable";
            d7163.TextGerman = "productTypeApplicable";
            d7163.GroupNameEnglish = "";
            d7163.GroupNameGerman = "";
            d7163.HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks).";
            d7163.HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks).";
            d7163.PCOrder = 6;
            d7163.InputControl = EInputControl.CHECKBOX;
            d7163.ComboboxElements = new List<Enum>() { };
            d7163.Unit = "";
            d7163.NumericPrecision = 0;
            d7163.DefaultValue = 0;

            s7163.Add(sortOrder7163, d7163);
            SortedList<int, SParameterDefinition> s7166 = s7101;
            int sortOrder7166 = 7;  

            SParameterDefinition d7166 = new SParameterDefinition();
            d7166.ParameterID = 7253;
            d7166.Description = "firmwareTypeApplicable";
            d7166.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7166.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7166.ParameterList = null;
            d7166.SignedEn = ESigned.UNSIGNED;
            d7166.Bitcount = 1;
            // Bit 30 holds firmwareTypeApplicable, with mask 0x40000000. Bit 31 is left for the
            // last flag.
            d7166.Bitoffset = 30;
            d7166.Min = 0;
            d7166.Max = 0;
            d7166.Scaling = 0;
            d7166.Multiplier = 0;
            d7166.ACL = EAccessControls.READ_WRITE;
            d7166.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7166.ConvertFunctionToFW = null;
            d7166.ConvertFunctionToPC = null;
            d7166.TextEnglish = "firmwareTypeApplicable";
            d7166.TextGerman = "firmwareTypeApplicable";
            d7166.GroupNameEnglish = "";
            d7166.GroupNameGerman = "";
            d7166.HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            d7166.HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            d7166.PCOrder = 7;
            d7166.InputControl = EInputControl.CHECKBOX;
            d7166.ComboboxElements = new List<Enum>() { };
            d7166.Unit = "";
            d7166.NumericPrecision = 0;
            d7166.DefaultValue = 0;

            s7166.Add(sortOrder7166, d7166);
            SortedList<int, SParameterDefinition> s7169 = s7101;
            int sortOrder7169 = 8;  

            SParameterDefinition d7169 = new SParameterDefinition();
            d7169.ParameterID = 7254;
            d7169.Description = "productLineApplicable";
            d7169.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7169.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7169.ParameterList = null;
            d7169.SignedEn = ESigned.UNSIGNED;
            d7169.Bitcount = 1;
            // Bit 31 is the most significant bit of the 32-bit container. Any wider field or
            // larger offset here would overflow the word.
            d7169.Bitoffset = 31;
            d7169.Min = 0;
            d7169.Max = 0;
            d7169.Scaling = 0;
            d7169.Multiplier = 0;
            d7169.ACL = EAccessControls.READ_WRITE;
            d7169.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7169.ConvertFunctionToFW = null;
            d7169.ConvertFunctionToPC = null;
            d7169.TextEnglish = "productLineApplicable";
            d7169.TextGerman = "productLineApplicable";
            d7169.GroupNameEnglish = "";
            d7169.GroupNameGerman = "";
            d7169.HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            d7169.HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            d7169.PCOrder = 8;
            d7169.InputControl = EInputControl.CHECKBOX;
            d7169.ComboboxElements = new List<Enum>() { };
            d7169.Unit = "";
            d7169.NumericPrecision = 0;
            d7169.DefaultValue = 0;

            // This is the eighth and last child. The list now holds keys 1 to 8, whose widths
            // 4+12+8+4+1+1+1+1 add up to the 32 bits declared for the container.
            s7169.Add(sortOrder7169, d7169);

            // The complex entry takes its children only after all of them have been added. The
            // list is shared by reference, so adding to it afterwards would still change this
            // entry.
            d7100.ParameterList = s7101;

            // A signed 32-bit reading would turn any word with bit 31 set into a negative number.
            // UNSIGNED keeps the container in the range 0 to 4294967295, in step with its unsigned
            // children.
            d7100.SignedEn = ESigned.UNSIGNED;
            // This width must equal the span of the child bit fields: 32 bits for the 7100 word.
            d7100.Bitcount = 32;
            // The container starts at offset 0 of its own value, and its children's offsets 0 to
            // 31 count from that bit.
            d7100.Bitoffset = 0;
            d7100.Min = 0;
            d7100.Max = 0;
            d7100.Scaling = 0;
            d7100.Multiplier = 0;
            d7100.ACL = EAccessControls.READ_WRITE;
            d7100.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7100.ConvertFunctionToFW = null;
            d7100.ConvertFunctionToPC = null;
            d7100.TextEnglish = "";
            d7100.TextGerman = "";
            d7100.GroupNameEnglish = "";
            d7100.GroupNameGerman = "";
            // PCOrder 0 equals sortOrder7100. It is the smallest key in the table, so the identity
            // word comes before every other entry.
            d7100.PCOrder = 0;
            // The container itself is given a TEXTBOX control, while its children carry the
            // combobox and checkbox controls.
            d7100.InputControl = EInputControl.TEXTBOX;
            d7100.ComboboxElements = new List<Enum>() { };
            d7100.Unit = "";
            d7100.NumericPrecision = 0;
            // The container default is 0, while its children default to 0, 13, 2 and 1 with all
            // flags clear. Packed at their offsets, those child defaults would form the word (1 <<
            // 24) | (2 << 16) | (13 << 4) = 0x010200D0.
            d7100.DefaultValue = 0;

            // Sort order 0 puts the identity word first in the top-level table.
            s7100.Add(sortOrder7100, d7100);

            // -------------------------------------------------------------
            // This is the definition for parameter 7106 

            SParameterDefinition d7106 = new SParameterDefinition();
            // This is a plain 32-bit unsigned parameter with no combobox or conversion. The help
            // text allows 0 when the firmware has another unique ID source.
            d7106.ParameterID = 7106;
            d7106.Description = "serial";
            d7106.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7106.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7106.ParameterList = null;
            d7106.SignedEn = ESigned.UNSIGNED;
            // 32 unsigned bits hold serial numbers from 0 to 4294967295.
            d7106.Bitcount = 32;
            d7106.Bitoffset = 0;
            d7106.Min = 0;
            d7106.Max = 0;
            d7106.Scaling = 0;
            d7106.Multiplier = 0;
            d7106.ACL = EAccessControls.READ_WRITE;
            d7106.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7106.ConvertFunctionToFW = null;
            d7106.ConvertFunctionToPC = null;
            d7106.TextEnglish = "Serial";
            d7106.TextGerman = "Serial";
            d7106.GroupNameEnglish = "";
            d7106.GroupNameGerman = "";
            d7106.HelpTextEnglish = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            d7106.HelpTextGerman = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            // PCOrder 10 equals the key used in work.Add below, as it does for most top-level
            // entries.
            d7106.PCOrder = 10;
            d7106.InputControl = EInputControl.TEXTBOX;
            d7106.ComboboxElements = new List<Enum>() { };
            d7106.Unit = "";
            d7106.NumericPrecision = 0;
            // The default 0 is the value that the help text describes as leaving the serial
            // unused.
            d7106.DefaultValue = 0;

            // The top-level keys jump from 0 to 10, leaving room for the child keys 1 to 8 used
            // inside 7100's own list.
            work.Add(10, d7106);

            // -------------------------------------------------------------
            // This is the definition for parameter 7173 

            SParameterDefinition d7171 = new SParameterDefinition();
            // The local is named d7171 but carries ID 7173, and a different local, d7263, carries
            // ID 7171 later on. The local names therefore do not match the IDs they hold.
            d7171.ParameterID = 7173;
            d7171.Description = "hardwareRevision";
            d7171.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7171.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7171.ParameterList = null;
            d7171.SignedEn = ESigned.UNSIGNED;
            // An 8-bit revision allows values 0 to 255. The default 1 is set below.
            d7171.Bitcount = 8;
            d7171.Bitoffset = 0;
            d7171.Min = 0;
            d7171.Max = 0;
            d7171.Scaling = 0;
            d7171.Multiplier = 0;
            d7171.ACL = EAccessControls.READ_WRITE;
            d7171.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7171.ConvertFunctionToFW = null;
            d7171.ConvertFunctionToPC = null;
            d7171.TextEnglish = "Hardware Revision";
            d7171.TextGerman = "Hardware Revision";
            d7171.GroupNameEnglish = "";
            d7171.GroupNameGerman = "";
            d7171.HelpTextGerman = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            d7171.HelpTextEnglish = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            d7171.PCOrder = 11;
            d7171.InputControl = EInputControl.TEXTBOX;
            d7171.ComboboxElements = new List<Enum>() { };
            d7171.Unit = "";
            d7171.NumericPrecision = 0;
            d7171.DefaultValue = 1;

            // Key 11 places the hardware revision directly after the serial at key 10.
            work.Add(11, d7171);

            // -------------------------------------------------------------
            // This is the definition for parameter 7107 

            SParameterDefinition d7107 = new SParameterDefinition();
            // The eight production-info IDs go from 7107 to 7135 in steps of 4. Each is a 32-bit
            // word, and together the words cover bytes 0 to 31 named in their descriptions.
            d7107.ParameterID = 7107;
            d7107.Description = "productionInfo_0-3";
            d7107.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7107.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7107.ParameterList = null;
            d7107.SignedEn = ESigned.UNSIGNED;
            // One 32-bit word carries four bytes of the stream, so eight words give its 32 bytes.
            d7107.Bitcount = 32;
            d7107.Bitoffset = 0;
            d7107.Min = 0;
            d7107.Max = 0;
            d7107.Scaling = 0;
            d7107.Multiplier = 0;
            // The production-info words are READ only, unlike most entries, which are READ_WRITE.
            d7107.ACL = EAccessControls.READ;
            d7107.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7107.ConvertFunctionToFW = null;
            d7107.ConvertFunctionToPC = null;
            d7107.TextEnglish = "ProductionInfo_0-3";
            d7107.TextGerman = "ProductionInfo_0-3";
            d7107.GroupNameEnglish = "";
            d7107.GroupNameGerman = "";
            d7107.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7107.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            // PCOrder steps by 4 across the productionInfo entries (12, 16, 20 ... 40), one step
            // per 4-byte block of the 32-byte stream.
            d7107.PCOrder = 12;
            d7107.InputControl = EInputControl.TEXTBOX;
            d7107.ComboboxElements = new List<Enum>() { };
            d7107.Unit = "";
            d7107.NumericPrecision = 0;
            d7107.DefaultValue = 0;

            // The top-level key is the same as PCOrder, here and for most entries below.
            work.Add(12, d7107);

            // -------------------------------------------------------------
            // This is the definition for parameter 7111 

            SParameterDefinition d7111 = new SParameterDefinition();
            // ID 7111 is 7107 + 4, keeping the step of four IDs per 4-byte block.
            d7111.ParameterID = 7111;
            d7111.Description = "productionInfo_4-7";
            d7111.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7111.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7111.ParameterList = null;
            d7111.SignedEn = ESigned.UNSIGNED;
            d7111.Bitcount = 32;
            d7111.Bitoffset = 0;
            d7111.Min = 0;
            d7111.Max = 0;
            d7111.Scaling = 0;
            d7111.Multiplier = 0;
            // The entry is READ, like the other production-info words.
            d7111.ACL = EAccessControls.READ;
            d7111.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7111.ConvertFunctionToFW = null;
            d7111.ConvertFunctionToPC = null;
            d7111.TextEnglish = "ProductionInfo_4-7";
            d7111.TextGerman = "ProductionInfo_4-7";
            d7111.GroupNameEnglish = "";
            d7111.GroupNameGerman = "";
            d7111.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7111.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7111.PCOrder = 16;
            d7111.InputControl = EInputControl.TEXTBOX;
            d7111.ComboboxElements = new List<Enum>() { };
            d7111.Unit = "";
            d7111.NumericPrecision = 0;
            d7111.DefaultValue = 0;

            // Key 16 is 12 + 4, keeping the key step of 4 between the blocks.
            work.Add(16, d7111);

            // -------------------------------------------------------------
            // This is the definition for parameter 7115 

            SParameterDefinition d7115 = new SParameterDefinition();
            d7115.ParameterID = 7115;
            d7115.Description = "productionInfo_8-11";
            d7115.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7115.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7115.ParameterList = null;
            d7115.SignedEn = ESigned.UNSIGNED;
            d7115.Bitcount = 32;
            d7115.Bitoffset = 0;
            d7115.Min = 0;
            d7115.Max = 0;
            d7115.Scaling = 0;
            d7115.Multiplier = 0;
            d7115.ACL = EAccessControls.READ;
            d7115.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7115.ConvertFunctionToFW = null;
            d7115.ConvertFunctionToPC = null;
            d7115.TextEnglish = "ProductionInfo_8-11";
            d7115.TextGerman = "ProductionInfo_8-11";
            d7115.GroupNameEnglish = "";
            d7115.GroupNameGerman = "";
            d7115.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7115.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7115.PCOrder = 20;
            d7115.InputControl = EInputControl.TEXTBOX;
            d7115.ComboboxElements = new List<Enum>() { };
            d7115.Unit = "";
            d7115.NumericPrecision = 0;
            d7115.DefaultValue = 0;

            // Key 20 holds the block for bytes 8 to 11.
            work.Add(20, d7115);

            // -------------------------------------------------------------
            // This is the definition for parameter 7119 

            SParameterDefinition d7119 = new SParameterDefinition();
            d7119.ParameterID = 7119;
            d7119.Description = "productionInfo_12-15";
            d7119.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7119.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7119.ParameterList = null;
            d7119.SignedEn = ESigned.UNSIGNED;
            d7119.Bitcount = 32;
            d7119.Bitoffset = 0;
            d7119.Min = 0;
            d7119.Max = 0;
            d7119.Scaling = 0;
            d7119.Multiplier = 0;
            d7119.ACL = EAccessControls.READ;
            d7119.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7119.ConvertFunctionToFW = null;
            d7119.ConvertFunctionToPC = null;
            d7119.TextEnglish = "ProductionInfo_12-15";
            d7119.TextGerman = "ProductionInfo_12-15";
            d7119.GroupNameEnglish = "";
            d7119.GroupNameGerman = "";
            d7119.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7119.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7119.PCOrder = 24;
            d7119.InputControl = EInputControl.TEXTBOX;
            d7119.ComboboxElements = new List<Enum>() { };
            d7119.Unit = "";
            d7119.NumericPrecision = 0;
            d7119.DefaultValue = 0;

            // Key 24 holds the block for bytes 12 to 15.
            work.Add(24, d7119);

            // -------------------------------------------------------------
            // This is the definition for parameter 7123 

            SParameterDefinition d7123 = new SParameterDefinition();
            d7123.ParameterID = 7123;
            d7123.Description = "productionInfo_16-19";
            d7123.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7123.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7123.ParameterList = null;
            d7123.SignedEn = ESigned.UNSIGNED;
            d7123.Bitcount = 32;
            d7123.Bitoffset = 0;
            d7123.Min = 0;
            d7123.Max = 0;
            d7123.Scaling = 0;
            d7123.Multiplier = 0;
            d7123.ACL = EAccessControls.READ;
            d7123.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7123.ConvertFunctionToFW = null;
            d7123.ConvertFunctionToPC = null;
            d7123.TextEnglish = "ProductionInfo_16-19";
            d7123.TextGerman = "ProductionInfo_16-19";
            d7123.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7123.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7123.GroupNameEnglish = "";
            d7123.GroupNameGerman = "";
            d7123.PCOrder = 28;
            d7123.InputControl = EInputControl.TEXTBOX;
            d7123.ComboboxElements = new List<Enum>() { };
            d7123.Unit = "";
            d7123.NumericPrecision = 0;
            d7123.DefaultValue = 0;

            // Key 28 holds the block for bytes 16 to 19.
            work.Add(28, d7123);

            // -------------------------------------------------------------
            // This is the definition for parameter 7127 

            SParameterDefinition d7127 = new SParameterDefinition();
            d7127.ParameterID = 7127;
            d7127.Description = "productionInfo_20-23";
            d7127.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7127.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7127.ParameterList = null;
            d7127.SignedEn = ESigned.UNSIGNED;
            d7127.Bitcount = 32;
            d7127.Bitoffset = 0;
            d7127.Min = 0;
            d7127.Max = 0;
            d7127.Scaling = 0;
            d7127.Multiplier = 0;
            d7127.ACL = EAccessControls.READ;
            d7127.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7127.ConvertFunctionToFW = null;
            d7127.ConvertFunctionToPC = null;
            d7127.TextEnglish = "ProductionInfo_20-23";
            d7127.TextGerman = "ProductionInfo_20-23";
            d7127.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7127.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7127.GroupNameEnglish = "";
            d7127.GroupNameGerman = "";
            d7127.PCOrder = 32;
            d7127.InputControl = EInputControl.TEXTBOX;
            d7127.ComboboxElements = new List<Enum>() { };
            d7127.Unit = "";
            d7127.NumericPrecision = 0;
            d7127.DefaultValue = 0;

            // Key 32 holds the block for bytes 20 to 23.
            work.Add(32, d7127);

            // -------------------------------------------------------------
            // This is the definition for parameter 7131 

            SParameterDefinition d7131 = new SParameterDefinition();
            d7131.ParameterID = 7131;
            d7131.Description = "productionInfo_24-27";
            d7131.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7131.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7131.ParameterList = null;
            d7131.SignedEn = ESigned.UNSIGNED;
            d7131.Bitcount = 32;
            d7131.Bitoffset = 0;
            d7131.Min = 0;
            d7131.Max = 0;
            d7131.Scaling = 0;
            d7131.Multiplier = 0;
            d7131.ACL = EAccessControls.READ;
            d7131.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7131.ConvertFunctionToFW = null;
            d7131.ConvertFunctionToPC = null;
            d7131.TextEnglish = "ProductionInfo_24-27";
            d7131.TextGerman = "ProductionInfo_24-27";
            d7131.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7131.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7131.GroupNameEnglish = "";
            d7131.GroupNameGerman = "";
            d7131.PCOrder = 36;
            d7131.InputControl = EInputControl.TEXTBOX;
            d7131.ComboboxElements = new List<Enum>() { };
            d7131.Unit = "";
            d7131.NumericPrecision = 0;
            d7131.DefaultValue = 0;

            // Key 36 holds the block for bytes 24 to 27.
            work.Add(36, d7131);

            // -------------------------------------------------------------
            // This is the definition for parameter 7135 

            SParameterDefinition d7135 = new SParameterDefinition();
            d7135.ParameterID = 7135;
            d7135.Description = "productionInfo_28-31";
            d7135.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7135.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7135.ParameterList = null;
            d7135.SignedEn = ESigned.UNSIGNED;
            d7135.Bitcount = 32;
            d7135.Bitoffset = 0;
            d7135.Min = 0;
            d7135.Max = 0;
            d7135.Scaling = 0;
            d7135.Multiplier = 0;
            d7135.ACL = EAccessControls.READ;
            d7135.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7135.ConvertFunctionToFW = null;
            d7135.ConvertFunctionToPC = null;
            d7135.TextEnglish = "ProductionInfo_28-31";
            d7135.TextGerman = "ProductionInfo_28-31";
            d7135.HelpTextEnglish = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7135.HelpTextGerman = @"Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            d7135.GroupNameEnglish = "";
            d7135.GroupNameGerman = "";
            d7135.PCOrder = 40;
            d7135.InputControl = EInputControl.TEXTBOX;
            d7135.ComboboxElements = new List<Enum>() { };
            d7135.Unit = "";
            d7135.NumericPrecision = 0;
            d7135.DefaultValue = 0;

            // Key 40 holds the last block, bytes 28 to 31.
            work.Add(40, d7135);

            // -------------------------------------------------------------
            // This is the definition for parameter 7178 

            SParameterDefinition d7149 = new SParameterDefinition();
            // Added up in key order, the top-level widths before this entry come to 41 bytes (4 +
            // 4 + 1 + 8 × 4). This one-byte padding brings the running total to 42, so the 16-bit
            // BOM revision that follows starts on an even byte.
            d7149.ParameterID = 7178;
            d7149.Description = "Unused/Padding";
            d7149.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7149.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7149.ParameterList = null;
            d7149.SignedEn = ESigned.UNSIGNED;
            d7149.Bitcount = 8;
            d7149.Bitoffset = 0;
            d7149.Min = 0;
            d7149.Max = 0;
            d7149.Scaling = 0;
            d7149.Multiplier = 0;
            d7149.ACL = EAccessControls.READ_WRITE;
            d7149.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7149.ConvertFunctionToFW = null;
            d7149.ConvertFunctionToPC = null;
            d7149.TextEnglish = "Unused/Padding";
            d7149.TextGerman = "Unused/Padding";
            d7149.GroupNameEnglish = "";
            d7149.GroupNameGerman = "";
            d7149.PCOrder = 41;
            d7149.InputControl = EInputControl.TEXTBOX;
            d7149.ComboboxElements = new List<Enum>() { };
            d7149.Unit = "";
            d7149.NumericPrecision = 0;
            d7149.DefaultValue = 0;

            // Key 41 places the padding directly after the last production-info block.
            work.Add(41, d7149);

            // -------------------------------------------------------------
            // This is the definition for parameter 7177 

            SParameterDefinition d7177 = new SParameterDefinition();
            // The revision is a top-level 16-bit entry. In key order it covers running bytes 42
            // and 43.
            d7177.ParameterID = 7177;
            d7177.Description = "billOfMaterialRevision";
            d7177.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7177.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7177.ParameterList = null;
            d7177.SignedEn = ESigned.UNSIGNED;
            // A 16-bit unsigned BOM revision allows values 0 to 65535.
            d7177.Bitcount = 16;
            d7177.Bitoffset = 0;
            d7177.Min = 0;
            d7177.Max = 0;
            d7177.Scaling = 0;
            d7177.Multiplier = 0;
            d7177.ACL = EAccessControls.READ_WRITE;
            d7177.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7177.ConvertFunctionToFW = null;
            d7177.ConvertFunctionToPC = null;
            d7177.TextEnglish = "Bill Of Material Rev";
            d7177.TextGerman = "Bill Of Material Rev";
            d7177.HelpTextEnglish = @"Bill Of Material (BOM) Number of Product";
            d7177.HelpTextGerman = @"Bill Of Material (BOM) Number of Product";
            d7177.GroupNameEnglish = "";
            d7177.GroupNameGerman = "";
            d7177.PCOrder = 44;
            d7177.InputControl = EInputControl.TEXTBOX;
            d7177.ComboboxElements = new List<Enum>() { };
            d7177.Unit = "";
            d7177.NumericPrecision = 0;
            d7177.DefaultValue = 0;

            // Key 44 leaves 42 to 43 unused as keys. In byte terms the running total goes from 42
            // to 44 here.
            work.Add(44, d7177);

            // -------------------------------------------------------------
            // This is the definition for parameter 7174 

            SortedList<int, SParameterDefinition> s7174 = work;
            // This is the key of the 7174 complex entry in the top-level table.
            int sortOrder7174 = 50;

            // This complex entry is a 16-bit word: a 15-bit timeout in bits 0 to 14 plus an
            // override flag in bit 15.
            SParameterDefinition d7174 = new SParameterDefinition();
            // The local sortOrder7174 gives this container key 50 in work, and its children get
            // keys 51 and 52 in their own list.
            d7174.ParameterID = 7174;
            d7174.Description = "flashWriteAutoFlushTimeout";
            d7174.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7174.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A new SortedList instance is created here, so the flush-timeout children can never
            // mix with the 7100 children held in s7101.
            SortedList<int, SParameterDefinition> s7175 = new SortedList<int, SParameterDefinition>();
            // Child keys 51 and 52 are in a separate list from the top-level keys, so they do not
            // collide with anything in work.
            int sortOrder7175 = 51;  

            SParameterDefinition d7175 = new SParameterDefinition();
            d7175.ParameterID = 7175;
            d7175.Description = "AutoFlushTimeout";
            d7175.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7175.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7175.ParameterList = null;
            d7175.SignedEn = ESigned.UNSIGNED;
            // 15 bits allow a timeout of up to 32767 ms. The help text says 0 disables write-back
            // buffering.
            d7175.Bitcount = 15;
            // The timeout starts at bit 0 of the 16-bit container. Its mask is 0x7FFF.
            d7175.Bitoffset = 0;
            d7175.Min = 0;
            d7175.Max = 0;
            d7175.Scaling = 0;
            d7175.Multiplier = 0;
            d7175.ACL = EAccessControls.READ_WRITE;
            d7175.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7175.ConvertFunctionToFW = null;
            d7175.ConvertFunctionToPC = null;
            d7175.TextEnglish = "AutoFlushTimeout";
            d7175.TextGerman = "AutoFlushTimeout";
            d7175.GroupNameEnglish = "";
            d7175.GroupNameGerman = "";
            d7175.HelpTextEnglish = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
            d7175.HelpTextGerman = @"Auto-flush timeout in milliseconds. This value only takes effect if useOverride is set. The actual maximum value depends on the implementation.  
                                                        A value of zero means the function is deactivated entirely (no write-back buffering)";
            // Child PCOrder 51 equals the child key, the same convention as in the 7100 list.
            d7175.PCOrder = 51;
            d7175.InputControl = EInputControl.TEXTBOX;
            d7175.ComboboxElements = new List<Enum>() { };
            d7175.Unit = "ms";
            d7175.NumericPrecision = 0;
            d7175.DefaultValue = 0;

            // Added first, the timeout takes key 51 and sorts before the override flag at key 52.
            s7175.Add(sortOrder7175, d7175);
            // This is an alias of s7175; the override flag goes into the same child list as the
            // timeout.
            SortedList<int, SParameterDefinition> s7176 = s7175;
            int sortOrder7176 = 52;  

            SParameterDefinition d7176 = new SParameterDefinition();
            d7176.ParameterID = 7176;
            d7176.Description = "AutoFlushTimeout Override";
            d7176.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7176.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7176.ParameterList = null;
            d7176.SignedEn = ESigned.UNSIGNED;
            d7176.Bitcount = 1;
            // Bit 15 is the top bit of the 16-bit container given below.
            d7176.Bitoffset = 15;
            d7176.Min = 0;
            d7176.Max = 0;
            d7176.Scaling = 0;
            d7176.Multiplier = 0;
            d7176.ACL = EAccessControls.READ_WRITE;
            d7176.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7176.ConvertFunctionToFW = null;
            d7176.ConvertFunctionToPC = null;
            d7176.TextEnglish = "AutoFlushTimeout Override";
            d7176.TextGerman = "AutoFlushTimeout Override";
            d7176.GroupNameEnglish = "";
            d7176.GroupNameGerman = "";
            d7176.HelpTextEnglish = @"A boolean flag that must be set in order for the override to take effect.";
            d7176.HelpTextGerman = @"A boolean flag that must be set in order for the override to take effect.";
            d7176.PCOrder = 52;
            // The single override bit is edited through a CHECKBOX, which gives 0 or 1.
            d7176.InputControl = EInputControl.CHECKBOX;
            d7176.ComboboxElements = new List<Enum>() { };
            d7176.Unit = "";
            d7176.NumericPrecision = 0;
            // With the default 0 the override flag is clear. By the timeout's help text, the
            // timeout value then has no effect.
            d7176.DefaultValue = 0;

            // Key 52 makes the override flag the second and last child of 7174. Its 1-bit mask at
            // offset 15 is 0x8000.
            s7176.Add(sortOrder7176, d7176);

            // This attaches the two-element child list to 7174.
            d7174.ParameterList = s7175;

            d7174.SignedEn = ESigned.UNSIGNED;
            // The width 15 + 1 = 16 must match the span of the children.
            d7174.Bitcount = 16;
            d7174.Bitoffset = 0;
            d7174.Min = 0;
            d7174.Max = 0;
            d7174.Scaling = 0;
            d7174.Multiplier = 0;
            d7174.ACL = EAccessControls.READ_WRITE;
            d7174.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7174.ConvertFunctionToFW = null;
            d7174.ConvertFunctionToPC = null;
            d7174.TextEnglish = "";
            d7174.TextGerman = "";
            d7174.GroupNameEnglish = "";
            d7174.GroupNameGerman = "";
            // PCOrder 50 equals sortOrder7174, one below its children's 51 and 52.
            d7174.PCOrder = 50;
            d7174.InputControl = EInputControl.TEXTBOX;
            d7174.ComboboxElements = new List<Enum>() { };
            d7174.Unit = "";
            d7174.NumericPrecision = 0;
            d7174.DefaultValue = 0;

            // Key 50 falls between the BOM revision at 44 and csaGain at 90. In key order the
            // running byte total reaches 46 after this 16-bit word.
            s7174.Add(sortOrder7174, d7174);

            // -------------------------------------------------------------
            // This is the definition for parameter 7158 

            SParameterDefinition d7250 = new SParameterDefinition();
            // The local d7250 holds ID 7158. ID 7250 itself belongs to lockInAmpConstant, held by
            // the local d7350 near the end.
            d7250.ParameterID = 7158;
            d7250.Description = "csaGain";
            // This is classified as FW_PARAMETER, as are the numerators and the 7262 full-range
            // entries. csaGain is also listed below as a calculation base.
            d7250.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7250.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7250.ParameterList = null;
            d7250.SignedEn = ESigned.UNSIGNED;
            // 8 unsigned bits hold 0 to 255, which covers the bounds 10 and 20 set below.
            d7250.Bitcount = 8;
            d7250.Bitoffset = 0;
            // Limits 10 to 20 match the two listed gain values.
            d7250.Min = 10;
            d7250.Max = 20;
            d7250.Scaling = 0;
            d7250.Multiplier = 0;
            d7250.ACL = EAccessControls.READ_WRITE;
            d7250.CustomerVisibility = EAccessControls.NO_ACCESS;
            // The scale delegates are attached, but Scaling is 0 and Multiplier is 0 for this
            // entry.
            d7250.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7250.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7250.TextEnglish = "Csa Gain";
            d7250.TextGerman = "Csa Gain";
            d7250.GroupNameEnglish = "";
            d7250.GroupNameGerman = "";
            d7250.HelpTextEnglish = @"Gain for current sense amplifier";
            d7250.HelpTextGerman = @"Gain for current sense amplifier";
            d7250.PCOrder = 90;
            d7250.InputControl = EInputControl.COMBOBOX;
            // Free input is off here, unlike on the identity fields, so only the listed gain
            // values are offered.
            d7250.EnableComboboxValueInput = false;
            d7250.ComboboxElements = new List<Enum>() { ECSAGainValue.Gain_10, ECSAGainValue.Gain_20 };
            d7250.Unit = "";
            d7250.NumericPrecision = 0;
            // The default 20 equals Max.
            d7250.DefaultValue = 20;

            // Key 90 jumps from 50. In key order the running total before csaGain is 46 bytes and
            // 47 after it.
            work.Add(90, d7250);

            // -------------------------------------------------------------
            // This is the definition for parameter 7159 

            SParameterDefinition d7251 = new SParameterDefinition();
            // This padding after the 8-bit gain moves the running total from 47 to 48, so the
            // signed 16-bit initial offset after it starts on an even byte.
            d7251.ParameterID = 7159;
            d7251.Description = "Unused/Padding";
            d7251.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7251.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7251.ParameterList = null;
            d7251.SignedEn = ESigned.UNSIGNED;
            d7251.Bitcount = 8;
            d7251.Bitoffset = 0;
            d7251.Min = 0;
            d7251.Max = 0;
            d7251.Scaling = 0;
            d7251.Multiplier = 0;
            d7251.ACL = EAccessControls.READ_WRITE;
            d7251.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7251.ConvertFunctionToFW = null;
            d7251.ConvertFunctionToPC = null;
            d7251.TextEnglish = "Unused/Padding";
            d7251.TextGerman = "Unused/Padding";
            d7251.GroupNameEnglish = "";
            d7251.GroupNameGerman = "";
            d7251.PCOrder = 91;
            d7251.InputControl = EInputControl.TEXTBOX;
            d7251.ComboboxElements = new List<Enum>() { };
            d7251.Unit = "";
            d7251.NumericPrecision = 0;
            d7251.DefaultValue = 0;

            work.Add(91, d7251);

            // -------------------------------------------------------------
            // This is the definition for parameter 7160 

            SParameterDefinition d7252 = new SParameterDefinition();
            d7252.ParameterID = 7160;
            d7252.Description = "initialOffset";
            d7252.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7252.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7252.ParameterList = null;
            // This is a signed 16-bit value, although Min is 0, so negative offsets fall outside
            // the given limits.
            d7252.SignedEn = ESigned.SIGNED;
            d7252.Bitcount = 16;
            d7252.Bitoffset = 0;
            d7252.Min = 0;
            // The bound is 100, matching the "%" unit given below.
            d7252.Max = 100;
            d7252.Scaling = 0;
            d7252.Multiplier = 0;
            d7252.ACL = EAccessControls.READ_WRITE;
            d7252.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7252.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7252.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7252.TextEnglish = "Initial Offset";
            d7252.TextGerman = "Initial Offset";
            d7252.GroupNameEnglish = "";
            d7252.GroupNameGerman = "";
            d7252.HelpTextEnglish = @"Initial offset value of current sense amplifier.";
            d7252.HelpTextGerman = @"Initial offset value of current sense amplifier.";
            d7252.PCOrder = 92;
            d7252.InputControl = EInputControl.TEXTBOX;
            d7252.ComboboxElements = new List<Enum>() { };
            d7252.Unit = "%";
            d7252.NumericPrecision = 0;
            // The default 40 % lies inside the 0 to 100 bounds.
            d7252.DefaultValue = 40;

            // Key 92 places the offset right after the padding at 91. Its two bytes take the
            // running total from 48 to 50.
            work.Add(92, d7252);

            // -------------------------------------------------------------
            // This is the definition for parameter 7161 

            SParameterDefinition d7253 = new SParameterDefinition();
            d7253.ParameterID = 7161;
            d7253.Description = "shuntValueCalibration";
            d7253.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7253.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7253.ParameterList = null;
            d7253.SignedEn = ESigned.UNSIGNED;
            d7253.Bitcount = 16;
            d7253.Bitoffset = 0;
            d7253.Min = 0;
            d7253.Max = 20;
            // Scaling -12 applies to this entry. The displayed value has 5 decimals in mΩ, and the
            // range is 0 to 20.
            d7253.Scaling = -12;
            d7253.Multiplier = 0;
            d7253.ACL = EAccessControls.READ_WRITE;
            d7253.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7253.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7253.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7253.TextEnglish = "Shunt Value Calibration";
            d7253.TextGerman = "Shunt Value Calibration";
            d7253.GroupNameEnglish = "";
            d7253.GroupNameGerman = "";
            d7253.HelpTextEnglish = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
            d7253.HelpTextGerman = @"Measured shunt vale in calibration step. This is not used further on, it is just the result in calibration used further in production to derive other factors.";
            d7253.PCOrder = 93;
            d7253.InputControl = EInputControl.TEXTBOX;
            d7253.ComboboxElements = new List<Enum>() { };
            // The unit string contains the non-ASCII Ω sign, so it depends on the source and
            // display encoding handling that character.
            d7253.Unit = "mΩ";
            d7253.NumericPrecision = 5;
            // The decimal default 3.5 is stored through the scale delegates, not as a raw integer.
            d7253.DefaultValue = 3.5M;

            // Key 93 places the shunt calibration after the initial offset. The running total goes
            // from 50 to 52.
            work.Add(93, d7253);

            // -------------------------------------------------------------
            // This is the definition for parameter 7162 

            SParameterDefinition d7254 = new SParameterDefinition();
            d7254.ParameterID = 7162;
            d7254.Description = "factorIDc_numerator";
            // The numerator is 16 bits; its denominator below is an 8-bit exponent.
            d7254.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7254.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7254.ParameterList = null;
            d7254.SignedEn = ESigned.UNSIGNED;
            // A 16-bit unsigned numerator allows 0 to 65535. The default 292 needs only 9 of those
            // bits.
            d7254.Bitcount = 16;
            d7254.Bitoffset = 0;
            d7254.Min = 0;
            d7254.Max = 0;
            d7254.Scaling = 0;
            d7254.Multiplier = 0;
            d7254.ACL = EAccessControls.READ_WRITE;
            d7254.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7254.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7254.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7254.TextEnglish = "FactorIDc Numerator";
            d7254.TextGerman = "FactorIDc Numerator";
            d7254.GroupNameEnglish = "";
            d7254.GroupNameGerman = "";
            d7254.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to DC link current.";
            d7254.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to DC link current.";
            d7254.PCOrder = 94;
            d7254.InputControl = EInputControl.TEXTBOX;
            d7254.ComboboxElements = new List<Enum>() { };
            d7254.Unit = "";
            d7254.NumericPrecision = 0;
            // With the denominator exponent 13 below, the factor is 292 / 2^13 = 292 / 8192 ≈
            // 0.0356.
            d7254.DefaultValue = 292;

            // Key 94 starts the IDc factor pair. In key order the running total is 52 bytes before
            // it and 54 after it.
            work.Add(94, d7254);

            // -------------------------------------------------------------
            // This is the definition for parameter 7163 

            SParameterDefinition d7255 = new SParameterDefinition();
            d7255.ParameterID = 7163;
            d7255.Description = "factorIDc_denominator";
            d7255.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7255.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7255.ParameterList = null;
            d7255.SignedEn = ESigned.UNSIGNED;
            // The help text says this value is an exponent of 2. The stored 8-bit value is
            // therefore the shift count, not the divisor.
            d7255.Bitcount = 8;
            d7255.Bitoffset = 0;
            // Min and Max stay 0, so no explicit bound is placed on the exponent here. The field
            // itself holds 0 to 255.
            d7255.Min = 0;
            d7255.Max = 0;
            d7255.Scaling = 0;
            d7255.Multiplier = 0;
            d7255.ACL = EAccessControls.READ_WRITE;
            d7255.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7255.ConvertFunctionToFW = null;
            d7255.ConvertFunctionToPC = null;
            d7255.TextEnglish = "FactorIDc Denominator";
            d7255.TextGerman = "FactorIDc Denominator";
            d7255.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7255.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7255.GroupNameEnglish = "";
            d7255.GroupNameGerman = "";
            d7255.PCOrder = 95;
            d7255.InputControl = EInputControl.TEXTBOX;
            d7255.ComboboxElements = new List<Enum>() { };
            d7255.Unit = "";
            d7255.NumericPrecision = 0;
            // 13 means a divisor of 8192.
            d7255.DefaultValue = 13;

            // Key 95 keeps the denominator directly after its numerator at 94.
            work.Add(95, d7255);

            // -------------------------------------------------------------
            // This is the definition for parameter 7164 

            SParameterDefinition d7256 = new SParameterDefinition();
            // This padding after the 8-bit IDc denominator moves the running total from 55 to 56,
            // so factor_numerator starts on an even byte.
            d7256.ParameterID = 7164;
            d7256.Description = "Unused/Padding";
            d7256.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7256.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7256.ParameterList = null;
            d7256.SignedEn = ESigned.UNSIGNED;
            d7256.Bitcount = 8;
            d7256.Bitoffset = 0;
            d7256.Min = 0;
            d7256.Max = 0;
            d7256.Scaling = 0;
            d7256.Multiplier = 0;
            d7256.ACL = EAccessControls.READ_WRITE;
            d7256.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7256.ConvertFunctionToFW = null;
            d7256.ConvertFunctionToPC = null;
            d7256.TextEnglish = "Unused/Padding";
            d7256.TextGerman = "Unused/Padding";
            d7256.GroupNameEnglish = "";
            d7256.GroupNameGerman = "";
            d7256.PCOrder = 96;
            d7256.InputControl = EInputControl.TEXTBOX;
            d7256.ComboboxElements = new List<Enum>() { };
            d7256.Unit = "";
            d7256.NumericPrecision = 0;
            d7256.DefaultValue = 0;

            work.Add(96, d7256);

            // -------------------------------------------------------------
            // This is the definition for parameter 7165 

            SParameterDefinition d7257 = new SParameterDefinition();
            // The phase-current numerator is FW_PARAMETER, like the other numerators, while its
            // denominator below is PARAMETER.
            d7257.ParameterID = 7165;
            d7257.Description = "factor_numerator";
            d7257.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7257.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7257.ParameterList = null;
            d7257.SignedEn = ESigned.UNSIGNED;
            d7257.Bitcount = 16;
            d7257.Bitoffset = 0;
            d7257.Min = 0;
            d7257.Max = 0;
            d7257.Scaling = 0;
            d7257.Multiplier = 0;
            d7257.ACL = EAccessControls.READ_WRITE;
            d7257.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7257.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7257.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7257.TextEnglish = "Factor Numerator";
            d7257.TextGerman = "Factor Numerator";
            d7257.GroupNameEnglish = "";
            d7257.GroupNameGerman = "";
            d7257.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            d7257.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            d7257.PCOrder = 97;
            d7257.InputControl = EInputControl.TEXTBOX;
            d7257.ComboboxElements = new List<Enum>() { };
            d7257.Unit = "";
            d7257.NumericPrecision = 0;
            // With the exponent 3 below, the factor is 285 / 8 = 35.625.
            d7257.DefaultValue = 285;

            // Key 97 places this numerator after the padding at 96. The running total goes from 56
            // to 58.
            work.Add(97, d7257);

            // -------------------------------------------------------------
            // This is the definition for parameter 7166 

            SParameterDefinition d7258 = new SParameterDefinition();
            // The denominator is an 8-bit exponent of 2. Its default 3 is set further down.
            d7258.ParameterID = 7166;
            d7258.Description = "factor_denominator";
            d7258.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7258.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7258.ParameterList = null;
            d7258.SignedEn = ESigned.UNSIGNED;
            d7258.Bitcount = 8;
            d7258.Bitoffset = 0;
            d7258.Min = 0;
            d7258.Max = 0;
            d7258.Scaling = 0;
            d7258.Multiplier = 0;
            d7258.ACL = EAccessControls.READ_WRITE;
            d7258.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7258.ConvertFunctionToFW = null;
            d7258.ConvertFunctionToPC = null;
            d7258.TextEnglish = "Factor Denominator";
            d7258.TextGerman = "Factor Denominator";
            d7258.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7258.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7258.GroupNameEnglish = "";
            d7258.GroupNameGerman = "";
            d7258.PCOrder = 98;
            d7258.InputControl = EInputControl.TEXTBOX;
            d7258.ComboboxElements = new List<Enum>() { };
            d7258.Unit = "";
            d7258.NumericPrecision = 0;
            // The exponent 3 gives a divisor of 8.
            d7258.DefaultValue = 3;

            // Key 98 keeps the denominator directly after its numerator. The running total goes
            // from 58 to 59.
            work.Add(98, d7258);

            // -------------------------------------------------------------
            // This is the definition for parameter 7167 

            SParameterDefinition d7259 = new SParameterDefinition();
            // This padding moves the running total from 59 to 60, so factor1_numerator starts on
            // an even byte.
            d7259.ParameterID = 7167;
            d7259.Description = "Unused/Padding";
            d7259.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7259.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7259.ParameterList = null;
            d7259.SignedEn = ESigned.UNSIGNED;
            d7259.Bitcount = 8;
            d7259.Bitoffset = 0;
            d7259.Min = 0;
            d7259.Max = 0;
            d7259.Scaling = 0;
            d7259.Multiplier = 0;
            d7259.ACL = EAccessControls.READ_WRITE;
            d7259.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7259.ConvertFunctionToFW = null;
            d7259.ConvertFunctionToPC = null;
            d7259.TextEnglish = "Unused/Padding";
            d7259.TextGerman = "Unused/Padding";
            d7259.GroupNameEnglish = "";
            d7259.GroupNameGerman = "";
            d7259.PCOrder = 99;
            d7259.InputControl = EInputControl.TEXTBOX;
            d7259.ComboboxElements = new List<Enum>() { };
            d7259.Unit = "";
            d7259.NumericPrecision = 0;
            d7259.DefaultValue = 0;

            work.Add(99, d7259);

            // -------------------------------------------------------------
            // This is the definition for parameter 7168 

            SParameterDefinition d7260 = new SParameterDefinition();
            // The milliampere numerator is 16 bits with FW_PARAMETER classification, matching the
            // other numerators.
            d7260.ParameterID = 7168;
            d7260.Description = "factor1_numerator";
            d7260.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7260.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7260.ParameterList = null;
            d7260.SignedEn = ESigned.UNSIGNED;
            d7260.Bitcount = 16;
            d7260.Bitoffset = 0;
            d7260.Min = 0;
            d7260.Max = 0;
            d7260.Scaling = 0;
            d7260.Multiplier = 0;
            d7260.ACL = EAccessControls.READ_WRITE;
            d7260.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7260.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7260.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7260.TextEnglish = "Factor1 Numerator";
            d7260.TextGerman = "Factor1 Numerator";
            d7260.GroupNameEnglish = "";
            d7260.GroupNameGerman = "";
            d7260.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
            d7260.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere.";
            d7260.PCOrder = 100;
            d7260.InputControl = EInputControl.TEXTBOX;
            d7260.ComboboxElements = new List<Enum>() { };
            d7260.Unit = "";
            d7260.NumericPrecision = 0;
            // With the exponent 6 below, the factor is 4464 / 64 = 69.75.
            d7260.DefaultValue = 4464;

            // Key 100 places this numerator after the padding at 99. The running total goes from
            // 60 to 62.
            work.Add(100, d7260);

            // -------------------------------------------------------------
            // This is the definition for parameter 7169 

            SParameterDefinition d7261 = new SParameterDefinition();
            // The 8-bit exponent for factor1. Its default 6 is set further down.
            d7261.ParameterID = 7169;
            d7261.Description = "factor1_denominator";
            d7261.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7261.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7261.ParameterList = null;
            d7261.SignedEn = ESigned.UNSIGNED;
            d7261.Bitcount = 8;
            d7261.Bitoffset = 0;
            d7261.Min = 0;
            d7261.Max = 0;
            d7261.Scaling = 0;
            d7261.Multiplier = 0;
            d7261.ACL = EAccessControls.READ_WRITE;
            d7261.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7261.ConvertFunctionToFW = null;
            d7261.ConvertFunctionToPC = null;
            d7261.TextEnglish = "Factor1 Denominator";
            d7261.TextGerman = "Factor1 Denominator";
            d7261.GroupNameEnglish = "";
            d7261.GroupNameGerman = "";
            d7261.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7261.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7261.PCOrder = 101;
            d7261.InputControl = EInputControl.TEXTBOX;
            d7261.ComboboxElements = new List<Enum>() { };
            d7261.Unit = "";
            d7261.NumericPrecision = 0;
            // The exponent 6 gives a divisor of 64.
            d7261.DefaultValue = 6;

            // Key 101 keeps the pair adjacent. The running total goes from 62 to 63.
            work.Add(101, d7261);

            // -------------------------------------------------------------
            // This is the definition for parameter 7170 

            SParameterDefinition d7262 = new SParameterDefinition();
            // This padding moves the running total from 63 to 64, so factor2_numerator starts on
            // an even byte.
            d7262.ParameterID = 7170;
            d7262.Description = "Unused/Padding";
            d7262.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7262.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7262.ParameterList = null;
            d7262.SignedEn = ESigned.UNSIGNED;
            d7262.Bitcount = 8;
            d7262.Bitoffset = 0;
            d7262.Min = 0;
            d7262.Max = 0;
            d7262.Scaling = 0;
            d7262.Multiplier = 0;
            d7262.ACL = EAccessControls.READ_WRITE;
            d7262.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7262.ConvertFunctionToFW = null;
            d7262.ConvertFunctionToPC = null;
            d7262.TextEnglish = "Unused/Padding";
            d7262.TextGerman = "Unused/Padding";
            d7262.GroupNameEnglish = "";
            d7262.GroupNameGerman = "";
            d7262.PCOrder = 102;
            d7262.InputControl = EInputControl.TEXTBOX;
            d7262.ComboboxElements = new List<Enum>() { };
            d7262.Unit = "";
            d7262.NumericPrecision = 0;
            d7262.DefaultValue = 0;

            work.Add(102, d7262);

            // -------------------------------------------------------------
            // This is the definition for parameter 7171 

            SParameterDefinition d7263 = new SParameterDefinition();
            // The RMS numerator follows the same numerator layout as the other three: 16 bits,
            // FW_PARAMETER, and the scale delegates attached.
            d7263.ParameterID = 7171;
            d7263.Description = "factor2_numerator";
            d7263.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7263.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7263.ParameterList = null;
            d7263.SignedEn = ESigned.UNSIGNED;
            d7263.Bitcount = 16;
            d7263.Bitoffset = 0;
            d7263.Min = 0;
            d7263.Max = 0;
            d7263.Scaling = 0;
            d7263.Multiplier = 0;
            d7263.ACL = EAccessControls.READ_WRITE;
            d7263.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7263.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7263.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7263.TextEnglish = "Factor2 Numerator";
            d7263.TextGerman = "Factor2 Numerator";
            d7263.GroupNameEnglish = "";
            d7263.GroupNameGerman = "";
            d7263.HelpTextEnglish = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
            d7263.HelpTextGerman = @"Numerator of factor to transform internal current measurement values to phase current in milli Ampere RMS.";
            d7263.PCOrder = 103;
            d7263.InputControl = EInputControl.TEXTBOX;
            d7263.ComboboxElements = new List<Enum>() { };
            d7263.Unit = "";
            d7263.NumericPrecision = 0;
            // With the exponent 5 below, the factor is 1578 / 32 = 49.3125.
            d7263.DefaultValue = 1578;

            // Key 103 places the numerator after the padding at 102. The running total goes from
            // 64 to 66.
            work.Add(103, d7263);

            // -------------------------------------------------------------
            // This is the definition for parameter 7172 

            SParameterDefinition d7264 = new SParameterDefinition();
            // The 8-bit exponent for factor2. Its default 5 is set further down.
            d7264.ParameterID = 7172;
            d7264.Description = "factor2_denominator";
            d7264.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7264.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7264.ParameterList = null;
            d7264.SignedEn = ESigned.UNSIGNED;
            d7264.Bitcount = 8;
            d7264.Bitoffset = 0;
            d7264.Min = 0;
            d7264.Max = 0;
            d7264.Scaling = 0;
            d7264.Multiplier = 0;
            d7264.ACL = EAccessControls.READ_WRITE;
            d7264.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7264.ConvertFunctionToFW = null;
            d7264.ConvertFunctionToPC = null;
            d7264.TextEnglish = "Factor2 Denominator";
            d7264.TextGerman = "Factor2 Denominator";
            d7264.GroupNameEnglish = "";
            d7264.GroupNameGerman = "";
            d7264.HelpTextEnglish = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7264.HelpTextGerman = @"Denominator of factor to transform internal current measurement values to phase current in milli Ampere RMS. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            d7264.PCOrder = 104;
            d7264.InputControl = EInputControl.TEXTBOX;
            d7264.ComboboxElements = new List<Enum>() { };
            d7264.Unit = "";
            d7264.NumericPrecision = 0;
            // The exponent 5 gives a divisor of 32.
            d7264.DefaultValue = 5;

            // Key 104 keeps the pair adjacent. The running total goes from 66 to 67.
            work.Add(104, d7264);

            // -------------------------------------------------------------
            // This is the definition for parameter 7190 

            SParameterDefinition d7265 = new SParameterDefinition();
            // This padding moves the running total from 67 to 68 before the run of 8-bit entries
            // that starts with numberOfPolePairs.
            d7265.ParameterID = 7190;
            d7265.Description = "Unused/Padding";
            d7265.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7265.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7265.ParameterList = null;
            d7265.SignedEn = ESigned.UNSIGNED;
            d7265.Bitcount = 8;
            d7265.Bitoffset = 0;
            d7265.Min = 0;
            d7265.Max = 0;
            d7265.Scaling = 0;
            d7265.Multiplier = 0;
            d7265.ACL = EAccessControls.READ_WRITE;
            d7265.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7265.ConvertFunctionToFW = null;
            d7265.ConvertFunctionToPC = null;
            d7265.TextEnglish = "Unused/Padding";
            d7265.TextGerman = "Unused/Padding";
            d7265.GroupNameEnglish = "";
            d7265.GroupNameGerman = "";
            d7265.PCOrder = 105;
            d7265.InputControl = EInputControl.TEXTBOX;
            d7265.ComboboxElements = new List<Enum>() { };
            d7265.Unit = "";
            d7265.NumericPrecision = 0;
            d7265.DefaultValue = 0;

            work.Add(105, d7265);

            // -------------------------------------------------------------
            // This is the definition for parameter 7191 

            SParameterDefinition d7266 = new SParameterDefinition();
            // Pole pairs are an unsigned byte, edited as a textbox with no conversion delegates.
            d7266.ParameterID = 7191;
            d7266.Description = "numberOfPolePairs";
            d7266.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7266.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7266.ParameterList = null;
            d7266.SignedEn = ESigned.UNSIGNED;
            d7266.Bitcount = 8;
            d7266.Bitoffset = 0;
            // Min is 1, so zero pole pairs cannot be entered.
            d7266.Min = 1;
            // Max 255 is the top of the 8-bit unsigned range.
            d7266.Max = 255;
            d7266.Scaling = 0;
            d7266.Multiplier = 0;
            d7266.ACL = EAccessControls.READ_WRITE;
            d7266.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7266.ConvertFunctionToFW = null;
            d7266.ConvertFunctionToPC = null;
            d7266.TextEnglish = "Number Of Pole Pairs";
            d7266.TextGerman = "Number Of Pole Pairs";
            d7266.GroupNameEnglish = "";
            d7266.GroupNameGerman = "";
            d7266.HelpTextEnglish = @"Number of pole pairs of rotor of the motor.";
            d7266.HelpTextGerman = @"Number of pole pairs of rotor of the motor.";
            d7266.PCOrder = 110;
            d7266.InputControl = EInputControl.TEXTBOX;
            d7266.ComboboxElements = new List<Enum>() { };
            d7266.Unit = "";
            d7266.NumericPrecision = 0;
            // The default 2 lies inside the bounds 1 to 255.
            d7266.DefaultValue = 2;

            // Key 110 jumps from 105. In key order the running total goes from 68 to 69.
            work.Add(110, d7266);

            // -------------------------------------------------------------
            // This is the definition for parameter 7192 

            SParameterDefinition d7270 = new SParameterDefinition();
            // This charge-current selector is one of the two entries that the loop after the last
            // definition finds by ID. It is also listed as a calculation base.
            d7270.ParameterID = 7192;
            d7270.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector";
            d7270.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7270.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7270.ParameterList = null;
            d7270.SignedEn = ESigned.UNSIGNED;
            // 8 bits store the selector, which the bounds keep in 0 to 59.
            d7270.Bitcount = 8;
            d7270.Bitoffset = 0;
            d7270.Min = 0;
            // Limits 0 to 59 bound the trim selector value stored in 8 bits.
            d7270.Max = 59;
            d7270.Scaling = 0;
            d7270.Multiplier = 0;
            d7270.ACL = EAccessControls.READ_WRITE;
            d7270.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7270.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7270.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7270.TextEnglish = "Bridge Driver Charge Current";
            d7270.TextGerman = "Bridge Driver Charge Current";
            d7270.GroupNameEnglish = "";
            d7270.GroupNameGerman = "";
            d7270.HelpTextEnglish = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            d7270.HelpTextGerman = @"Charge current of the bridge driver. The current is determined bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            d7270.PCOrder = 120;
            d7270.InputControl = EInputControl.COMBOBOX;
            d7270.EnableComboboxValueInput = false;
            d7270.EnableComboboxValueEnter = true; // user can enter values for combobox
            d7270.DisableComboboxShowValue = true;
            // Combobox labels are built from enum names. For example, a name "Current_12_5mA"
            // would display as "12.5", or "12,5" where the current culture uses a comma as the
            // decimal separator.
            d7270.ComboboxTextFormat = value => value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
            // This list starts empty. It is filled with every EChargeDischargeCurrent value in the
            // loop near the end of the method.
            d7270.ComboboxElements = new List<Enum>() { };
            d7270.Unit = "mA";
            d7270.NumericPrecision = 0;
            // 25 is the stored selector value, not a current in mA.
            d7270.DefaultValue = 25;

            // Key 120. The combobox fill loop matches this entry by ParameterID 7192, not by this
            // key, so changing the key does not affect the fill.
            work.Add(120, d7270);

            // -------------------------------------------------------------
            // This is the definition for parameter 7194 

            SParameterDefinition d7282 = new SParameterDefinition();
            // The discharge selector mirrors 7192 in width, bounds, delegates and combobox
            // settings. The fill loop and the calculation-base list also include it by ID.
            d7282.ParameterID = 7194;
            d7282.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector";
            d7282.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7282.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7282.ParameterList = null;
            d7282.SignedEn = ESigned.UNSIGNED;
            d7282.Bitcount = 8;
            d7282.Bitoffset = 0;
            d7282.Min = 0;
            d7282.Max = 59;
            d7282.Scaling = 0;
            d7282.Multiplier = 0;
            d7282.ACL = EAccessControls.READ_WRITE;
            d7282.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7282.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7282.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7282.TextEnglish = "Bridge Driver Discharge Current";
            d7282.TextGerman = "Bridge Driver Discharge Current";
            d7282.GroupNameEnglish = "";
            d7282.GroupNameGerman = "";
            d7282.HelpTextEnglish = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            d7282.HelpTextGerman = @"Discharge current of the bridge driver. The current is determined bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            d7282.PCOrder = 122;
            d7282.InputControl = EInputControl.COMBOBOX;
            d7282.EnableComboboxValueInput = false;
            d7282.EnableComboboxValueEnter = true; // user can enter values for combobox
            d7282.DisableComboboxShowValue = true;
            // This is the same formatting rule as on the charge selector: the "Current_" and "mA"
            // parts are dropped, and the remaining underscore becomes the current culture's
            // decimal separator.
            d7282.ComboboxTextFormat = value => value.Replace("Current_", "").Replace("mA", "").Replace("_", System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator);
            d7282.ComboboxElements = new List<Enum>() { };
            d7282.Unit = "mA";
            d7282.NumericPrecision = 0;
            // The default 25 is the same raw selector value as the charge selector's default.
            d7282.DefaultValue = 25;

            // This entry uses top-level key 121 while its PCOrder is 122. Key 122 is taken by the
            // 7262 complex entry just below.
            work.Add(121, d7282);

            // -------------------------------------------------------------
            // This is the definition for parameter 7262 

            SortedList<int, SParameterDefinition> s7282 = work;
            int sortOrder7282 = 122;  

            // Only bits 0 and 1 of this 8-bit container are used. The help text of 7192 and 7194
            // says a flag value of FALSE halves the respective current.
            SParameterDefinition dFullRange = new SParameterDefinition();
            // ID 7262 is the highest ID in this method. Its two children take IDs 7193 and 7195,
            // which lie between the selector IDs 7192 and 7194.
            dFullRange.ParameterID = 7262;
            dFullRange.Description = "bdrvIchargeDischargeFullRange";
            // The container, like both of its flags, is FW_PARAMETER.
            dFullRange.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            dFullRange.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A fresh list for the two full-range flags, separate from the work table and from
            // every other child list.
            SortedList<int, SParameterDefinition> s7283 = new SortedList<int, SParameterDefinition>();
            // Keys 123 and 124 live in the child list only.
            int sortOrder7283 = 123;  

            SParameterDefinition d7283 = new SParameterDefinition();
            d7283.ParameterID = 7193;
            d7283.Description = "bdrvChargeCurrent_bdrvIchargeFullRange";
            d7283.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7283.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7283.ParameterList = null;
            d7283.SignedEn = ESigned.UNSIGNED;
            d7283.Bitcount = 1;
            // The charge full-range flag sits in bit 0, with mask 0x01.
            d7283.Bitoffset = 0;
            d7283.Min = 0;
            // Max 1 limits the flag to 0 or 1, even though it is edited through a textbox rather
            // than a checkbox.
            d7283.Max = 1;
            d7283.Scaling = 0;
            d7283.Multiplier = 0;
            d7283.ACL = EAccessControls.READ_WRITE;
            d7283.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7283.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7283.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7283.TextEnglish = "bdrvIchargeFullRange";
            d7283.TextGerman = "bdrvIchargeFullRange";
            d7283.GroupNameEnglish = "";
            d7283.GroupNameGerman = "";
            d7283.HelpTextEnglish = @"";
            d7283.HelpTextGerman = @"";
            d7283.PCOrder = 123;
            d7283.InputControl = EInputControl.TEXTBOX;
            d7283.ComboboxElements = new List<Enum>() { };
            d7283.Unit = "";
            d7283.NumericPrecision = 0;
            // Default 0 leaves charge full range off. By the help text of 7192, that halves the
            // selected charge current.
            d7283.DefaultValue = 0;

            // Key 123 makes the charge flag the first child. It is separate from work, where 123
            // is not used.
            s7283.Add(sortOrder7283, d7283);
            // This is an alias; the discharge flag joins the same child list as the charge flag.
            SortedList<int, SParameterDefinition> s7284 = s7283;
            int sortOrder7284 = 124;  

            SParameterDefinition d7284 = new SParameterDefinition();
            d7284.ParameterID = 7195;
            d7284.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange";
            d7284.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            d7284.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7284.ParameterList = null;
            d7284.SignedEn = ESigned.UNSIGNED;
            d7284.Bitcount = 1;
            // The discharge flag sits in bit 1, with mask 0x02.
            d7284.Bitoffset = 1;
            d7284.Min = 0;
            d7284.Max = 1;
            d7284.Scaling = 0;
            d7284.Multiplier = 0;
            d7284.ACL = EAccessControls.READ_WRITE;
            d7284.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7284.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7284.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7284.TextEnglish = "bdrvIdischargeFullRange";
            d7284.TextGerman = "bdrvIdischargeFullRange";
            d7284.GroupNameEnglish = "";
            d7284.GroupNameGerman = "";
            d7284.HelpTextEnglish = @"";
            d7284.HelpTextGerman = @"";
            d7284.PCOrder = 124;
            d7284.InputControl = EInputControl.TEXTBOX;
            d7284.ComboboxElements = new List<Enum>() { };
            d7284.Unit = "";
            d7284.NumericPrecision = 0;
            d7284.DefaultValue = 0;

            // Key 124 makes the discharge flag the second and last child of 7262.
            s7284.Add(sortOrder7284, d7284);

            // This attaches the two flags to 7262.
            dFullRange.ParameterList = s7283;

            dFullRange.SignedEn = ESigned.UNSIGNED;
            // This is an 8-bit container for 2 used bits; bits 2 to 7 belong to no child.
            dFullRange.Bitcount = 8;
            dFullRange.Bitoffset = 0;
            dFullRange.Min = 0;
            dFullRange.Max = 0;
            dFullRange.Scaling = 0;
            dFullRange.Multiplier = 0;
            dFullRange.ACL = EAccessControls.READ_WRITE;
            dFullRange.CustomerVisibility = EAccessControls.NO_ACCESS;
            dFullRange.ConvertFunctionToFW = null;
            dFullRange.ConvertFunctionToPC = null;
            dFullRange.TextEnglish = "";
            dFullRange.TextGerman = "";
            dFullRange.GroupNameEnglish = "";
            dFullRange.GroupNameGerman = "";
            // PCOrder 122 equals sortOrder7282 and the key used in work.
            dFullRange.PCOrder = 122;
            dFullRange.InputControl = EInputControl.TEXTBOX;
            dFullRange.ComboboxElements = new List<Enum>() { };
            dFullRange.Unit = "";
            dFullRange.NumericPrecision = 0;
            dFullRange.DefaultValue = 0;

            // Key 122 is already taken by this container, which is why the discharge selector
            // above uses key 121. A second Add with 122 would throw. In key order the running
            // total goes from 71 to 72 here.
            s7282.Add(sortOrder7282, dFullRange);

            // -------------------------------------------------------------
            // This is the definition for parameter 7196 

            SParameterDefinition d7285 = new SParameterDefinition();
            // Dead time is stored as one unsigned byte of ticks and shown in microseconds through
            // Multiplier 10.
            d7285.ParameterID = 7196;
            d7285.Description = "bdrvDeadTime";
            d7285.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7285.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7285.ParameterList = null;
            d7285.SignedEn = ESigned.UNSIGNED;
            d7285.Bitcount = 8;
            d7285.Bitoffset = 0;
            d7285.Min = 0;
            // Max 25.5 times Multiplier 10 gives 255, the top of an 8-bit unsigned field.
            d7285.Max = 25.5M;
            d7285.Scaling = 0;
            // The Multiplier of 10 matches the help text's 10 ticks per µs.
            d7285.Multiplier = 10;
            d7285.ACL = EAccessControls.READ_WRITE;
            d7285.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7285.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7285.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7285.TextEnglish = "Dead Time";
            d7285.TextGerman = "Dead Time";
            d7285.GroupNameEnglish = "";
            d7285.GroupNameGerman = "";
            d7285.HelpTextEnglish = @"Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.";
            d7285.HelpTextGerman = @"Dead time - the delay between switching the passive state to the active state of the PWM signal in processor ticks (10 ticks = 1 microsecond). Effective dead time is bdrvDeadTime/2 because of the timer center alignment.";
            d7285.PCOrder = 125;
            d7285.InputControl = EInputControl.TEXTBOX;
            d7285.ComboboxElements = new List<Enum>() { };
            d7285.Unit = "0.5µs";
            // One decimal place matches the 0.1 step that Multiplier 10 gives per stored tick. For
            // example, 3.6 is stored as 36 and 25.5 as 255.
            d7285.NumericPrecision = 1;
            // The default 3.6 times 10 gives 36 ticks.
            d7285.DefaultValue = 3.6M;

            // Key 125 follows the 7262 container. The running total goes from 72 to 73.
            work.Add(125, d7285);

            // -------------------------------------------------------------
            // This is the definition for parameter 7237 

            SParameterDefinition d7286 = new SParameterDefinition();
            // The charge-pump time is an unsigned byte in milliseconds with the scale delegates
            // attached.
            d7286.ParameterID = 7237;
            d7286.Description = "chargePumpStartupTimeMs";
            d7286.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7286.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7286.ParameterList = null;
            d7286.SignedEn = ESigned.UNSIGNED;
            d7286.Bitcount = 8;
            d7286.Bitoffset = 0;
            d7286.Min = 0;
            // Max 255 is the full 8-bit range in ms.
            d7286.Max = 255;
            d7286.Scaling = 0;
            d7286.Multiplier = 0;
            d7286.ACL = EAccessControls.READ_WRITE;
            d7286.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7286.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7286.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7286.TextEnglish = "Charge Pump ON Time";
            d7286.TextGerman = "Charge Pump ON Time";
            d7286.GroupNameEnglish = "";
            d7286.GroupNameGerman = "";
            d7286.HelpTextEnglish = @"Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
            d7286.HelpTextGerman = @"Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
            d7286.PCOrder = 126;
            d7286.InputControl = EInputControl.TEXTBOX;
            d7286.ComboboxElements = new List<Enum>() { };
            d7286.Unit = "ms";
            d7286.NumericPrecision = 0;
            // The default 30 ms lies inside the bounds 0 to 255.
            d7286.DefaultValue = 30;

            // Key 126. The running total goes from 73 to 74 before the 16-bit drain-source word.
            work.Add(126, d7286);

            // -------------------------------------------------------------
            // This is the definition for parameter 7238 

            SortedList<int, SParameterDefinition> s7287 = work;
            // This is the top-level key for the drain-source settings word.
            int sortOrder7287 = 127;

            // This is a 16-bit complex entry. Its children take widths 1+2+2+2+3+1+1+2+2 = 16 at
            // offsets 0, 1, 3, 5, 7, 10, 11, 12 and 14.
            SParameterDefinition d7287 = new SParameterDefinition();
            // The drain-source container is PARAMETER, and so are all nine of its children.
            d7287.ParameterID = 7238;
            d7287.Description = "drain_source_mon_settings";
            d7287.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7287.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A new list for the drain-source and cross-current fields, kept separate from every
            // other child list.
            SortedList<int, SParameterDefinition> s7288 = new SortedList<int, SParameterDefinition>();
            // Child keys 128 to 136 are separate from the top-level keys 126 and 140.
            int sortOrder7288 = 128;  

            SParameterDefinition d7288 = new SParameterDefinition();
            d7288.ParameterID = 7239;
            d7288.Description = "bdrvDsmonOverrideEnabled";
            d7288.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7288.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7288.ParameterList = null;
            d7288.SignedEn = ESigned.UNSIGNED;
            d7288.Bitcount = 1;
            // The override flag sits in bit 0 of the 16-bit word, with mask 0x0001.
            d7288.Bitoffset = 0;
            d7288.Min = 0;
            d7288.Max = 0;
            d7288.Scaling = 0;
            d7288.Multiplier = 0;
            d7288.ACL = EAccessControls.READ_WRITE;
            d7288.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7288.ConvertFunctionToFW = null;
            d7288.ConvertFunctionToPC = null;
            d7288.TextEnglish = "Bridge Drv Drain-Source Mon";
            d7288.TextGerman = "Bridge Drv Drain-Source Mon";
            d7288.GroupNameEnglish = "";
            d7288.GroupNameGerman = "";
            d7288.HelpTextEnglish = @"Enable override values for bridge driver drain-source monitoring.";
            d7288.HelpTextGerman = @"Enable override values for bridge driver drain-source monitoring.";
            d7288.PCOrder = 128;
            d7288.InputControl = EInputControl.CHECKBOX;
            d7288.ComboboxElements = new List<Enum>() { };
            d7288.EnableComboboxValueInput = false;
            d7288.Unit = "";
            d7288.NumericPrecision = 0;
            d7288.DefaultValue = 0;

            // Key 128 makes the override flag the first of nine children.
            s7288.Add(sortOrder7288, d7288);
            // This is an alias of s7288. All nine drain-source and cross-current fields share this
            // list.
            SortedList<int, SParameterDefinition> s7289 = s7288;
            int sortOrder7289 = 129;  

            SParameterDefinition d7289 = new SParameterDefinition();
            d7289.ParameterID = 7240;
            d7289.Description = "bdrvDsmonHSFilterTime";
            d7289.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7289.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7289.ParameterList = null;
            d7289.SignedEn = ESigned.UNSIGNED;
            d7289.Bitcount = 2;
            // Offset 1 follows the 1-bit override flag. The 2-bit field covers bits 1 and 2, with
            // mask 0x0006.
            d7289.Bitoffset = 1;
            d7289.Min = 0;
            d7289.Max = 0;
            d7289.Scaling = 0;
            d7289.Multiplier = 0;
            d7289.ACL = EAccessControls.READ_WRITE;
            d7289.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7289.ConvertFunctionToFW = null;
            d7289.ConvertFunctionToPC = null;
            d7289.TextEnglish = "Drain-Source Mon High Side Filter Time";
            d7289.TextGerman = "Drain-Source Mon High Side Filter Time";
            d7289.GroupNameEnglish = "";
            d7289.GroupNameGerman = "";
            d7289.HelpTextEnglish = @"Bridge driver drain-source monitoring high side filter time selection.";
            d7289.HelpTextGerman = @"Bridge driver drain-source monitoring high side filter time selection.";
            d7289.PCOrder = 129;
            d7289.InputControl = EInputControl.TEXTBOX;
            d7289.ComboboxElements = new List<Enum>() { };
            d7289.EnableComboboxValueInput = false;
            d7289.Unit = "";
            d7289.NumericPrecision = 0;
            d7289.DefaultValue = 0;

            s7289.Add(sortOrder7289, d7289);
            SortedList<int, SParameterDefinition> s7290 = s7288;
            int sortOrder7290 = 130;  

            SParameterDefinition d7290 = new SParameterDefinition();
            d7290.ParameterID = 7241;
            d7290.Description = "bdrvDsmonLSFilterTime";
            d7290.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7290.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7290.ParameterList = null;
            d7290.SignedEn = ESigned.UNSIGNED;
            d7290.Bitcount = 2;
            // Offset 3 is 1 + 2, directly after the high-side filter. The mask is 0x0018.
            d7290.Bitoffset = 3;
            d7290.Min = 0;
            d7290.Max = 0;
            d7290.Scaling = 0;
            d7290.Multiplier = 0;
            d7290.ACL = EAccessControls.READ_WRITE;
            d7290.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7290.ConvertFunctionToFW = null;
            d7290.ConvertFunctionToPC = null;
            d7290.TextEnglish = "Drain-Source Mon Low Side Filter Time";
            d7290.TextGerman = "Drain-Source Mon Low Side Filter Time";
            d7290.GroupNameEnglish = "";
            d7290.GroupNameGerman = "";
            d7290.HelpTextEnglish = @"Bridge driver drain-source monitoring low side filter time selection.";
            d7290.HelpTextGerman = @"Bridge driver drain-source monitoring low side filter time selection.";
            d7290.PCOrder = 130;
            d7290.InputControl = EInputControl.TEXTBOX;
            d7290.ComboboxElements = new List<Enum>() { };
            d7290.EnableComboboxValueInput = false;
            d7290.Unit = "";
            d7290.NumericPrecision = 0;
            d7290.DefaultValue = 0;

            s7290.Add(sortOrder7290, d7290);
            SortedList<int, SParameterDefinition> s7291 = s7288;
            int sortOrder7291 = 131;  

            SParameterDefinition d7291 = new SParameterDefinition();
            d7291.ParameterID = 7242;
            d7291.Description = "bdrvDsmonBlankingTime";
            d7291.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7291.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7291.ParameterList = null;
            d7291.SignedEn = ESigned.UNSIGNED;
            d7291.Bitcount = 2;
            // Offset 5 is 3 + 2. The blanking time mask is 0x0060.
            d7291.Bitoffset = 5;
            d7291.Min = 0;
            d7291.Max = 0;
            d7291.Scaling = 0;
            d7291.Multiplier = 0;
            d7291.ACL = EAccessControls.READ_WRITE;
            d7291.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7291.ConvertFunctionToFW = null;
            d7291.ConvertFunctionToPC = null;
            d7291.TextEnglish = "Drain-Source Mon Blanking Time";
            d7291.TextGerman = "Drain-Source Mon Blanking Time";
            d7291.GroupNameEnglish = "";
            d7291.GroupNameGerman = "";
            d7291.HelpTextEnglish = @"Bridge driver drain-source monitoring blanking time selection.";
            d7291.HelpTextGerman = @"Bridge driver drain-source monitoring blanking time selection.";
            d7291.PCOrder = 131;
            d7291.InputControl = EInputControl.TEXTBOX;
            d7291.ComboboxElements = new List<Enum>() { };
            d7291.EnableComboboxValueInput = false;
            d7291.Unit = "";
            d7291.NumericPrecision = 0;
            d7291.DefaultValue = 0;

            s7291.Add(sortOrder7291, d7291);
            SortedList<int, SParameterDefinition> s7292 = s7288;
            int sortOrder7292 = 132;  

            SParameterDefinition d7292 = new SParameterDefinition();
            d7292.ParameterID = 7243;
            d7292.Description = "bdrvDsmonVThresh";
            d7292.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7292.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7292.ParameterList = null;
            d7292.SignedEn = ESigned.UNSIGNED;
            // Offset 7 is 5 + 2, so the threshold directly follows the blanking time. Its 3-bit
            // mask is 0x0380.
            d7292.Bitcount = 3;
            // 3 bits at offset 7 occupy bits 7 to 9, the only 3-bit field in this word.
            d7292.Bitoffset = 7;
            d7292.Min = 0;
            d7292.Max = 0;
            d7292.Scaling = 0;
            d7292.Multiplier = 0;
            d7292.ACL = EAccessControls.READ_WRITE;
            d7292.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7292.ConvertFunctionToFW = null;
            d7292.ConvertFunctionToPC = null;
            d7292.TextEnglish = "Drain-Source Mon Voltage Threshold";
            d7292.TextGerman = "Drain-Source Mon Voltage Threshold";
            d7292.GroupNameEnglish = "";
            d7292.GroupNameGerman = "";
            d7292.HelpTextEnglish = @"Bridge driver drain-source monitoring voltage threshold selection.";
            d7292.HelpTextGerman = @"Bridge driver drain-source monitoring voltage threshold selection.";
            d7292.PCOrder = 132;
            d7292.InputControl = EInputControl.TEXTBOX;
            d7292.ComboboxElements = new List<Enum>() { };
            d7292.EnableComboboxValueInput = false;
            d7292.Unit = "";
            d7292.NumericPrecision = 0;
            d7292.DefaultValue = 0;

            s7292.Add(sortOrder7292, d7292);
            SortedList<int, SParameterDefinition> s7293 = s7288;
            int sortOrder7293 = 133;  

            SParameterDefinition d7293 = new SParameterDefinition();
            d7293.ParameterID = 7244;
            d7293.Description = "bdrvCcpOverrideEnabled";
            d7293.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7293.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7293.ParameterList = null;
            d7293.SignedEn = ESigned.UNSIGNED;
            d7293.Bitcount = 1;
            // Bit 10 is 7 + 3, the first bit after the voltage threshold. The mask is 0x0400.
            d7293.Bitoffset = 10;
            d7293.Min = 0;
            d7293.Max = 0;
            d7293.Scaling = 0;
            d7293.Multiplier = 0;
            d7293.ACL = EAccessControls.READ_WRITE;
            d7293.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7293.ConvertFunctionToFW = null;
            d7293.ConvertFunctionToPC = null;
            d7293.TextEnglish = "Cross-Current Protection Override";
            d7293.TextGerman = "Cross-Current Protection Override";
            d7293.GroupNameEnglish = "";
            d7293.GroupNameGerman = "";
            d7293.HelpTextEnglish = @"Bridge driver cross-current protection override enable.";
            d7293.HelpTextGerman = @"Bridge driver cross-current protection override enable.";
            d7293.PCOrder = 133;
            d7293.InputControl = EInputControl.CHECKBOX;
            d7293.ComboboxElements = new List<Enum>() { };
            d7293.EnableComboboxValueInput = false;
            d7293.Unit = "";
            d7293.NumericPrecision = 0;
            d7293.DefaultValue = 0;

            s7293.Add(sortOrder7293, d7293);
            SortedList<int, SParameterDefinition> s7294 = s7288;
            int sortOrder7294 = 134;  

            SParameterDefinition d7294 = new SParameterDefinition();
            d7294.ParameterID = 7245;
            d7294.Description = "bdrvCcpDisable";
            d7294.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7294.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7294.ParameterList = null;
            d7294.SignedEn = ESigned.UNSIGNED;
            d7294.Bitcount = 1;
            // Bit 11 follows the cross-current override. The mask is 0x0800.
            d7294.Bitoffset = 11;
            d7294.Min = 0;
            d7294.Max = 0;
            d7294.Scaling = 0;
            d7294.Multiplier = 0;
            d7294.ACL = EAccessControls.READ_WRITE;
            d7294.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7294.ConvertFunctionToFW = null;
            d7294.ConvertFunctionToPC = null;
            d7294.TextEnglish = "Disable Cross-Current Protection";
            d7294.TextGerman = "Disable Cross-Current Protection";
            d7294.GroupNameEnglish = "";
            d7294.GroupNameGerman = "";
            d7294.HelpTextEnglish = @"Bridge driver cross-current protection disable.";
            d7294.HelpTextGerman = @"Bridge driver cross-current protection disable.";
            d7294.PCOrder = 134;
            d7294.InputControl = EInputControl.CHECKBOX;
            d7294.ComboboxElements = new List<Enum>() { };
            d7294.EnableComboboxValueInput = false;
            d7294.Unit = "";
            d7294.NumericPrecision = 0;
            d7294.DefaultValue = 0;

            s7294.Add(sortOrder7294, d7294);
            SortedList<int, SParameterDefinition> s7295 = s7288;
            int sortOrder7295 = 135;  

            SParameterDefinition d7295 = new SParameterDefinition();
            d7295.ParameterID = 7246;
            d7295.Description = "bdrvCcpTimsel";
            d7295.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7295.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7295.ParameterList = null;
            d7295.SignedEn = ESigned.UNSIGNED;
            d7295.Bitcount = 2;
            // The time selection covers bits 12 and 13, with mask 0x3000.
            d7295.Bitoffset = 12;
            d7295.Min = 0;
            d7295.Max = 0;
            d7295.Scaling = 0;
            d7295.Multiplier = 0;
            d7295.ACL = EAccessControls.READ_WRITE;
            d7295.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7295.ConvertFunctionToFW = null;
            d7295.ConvertFunctionToPC = null;
            d7295.TextEnglish = "Cross-Current Prot Time";
            d7295.TextGerman = "Cross-Current Prot Time";
            d7295.GroupNameEnglish = "";
            d7295.GroupNameGerman = "";
            d7295.HelpTextEnglish = @"Bridge driver cross-current protection time selection.";
            d7295.HelpTextGerman = @"Bridge driver cross-current protection time selection.";
            d7295.PCOrder = 135;
            d7295.InputControl = EInputControl.TEXTBOX;
            d7295.ComboboxElements = new List<Enum>() { };
            d7295.EnableComboboxValueInput = false;
            d7295.Unit = "";
            d7295.NumericPrecision = 0;
            d7295.DefaultValue = 0;

            s7295.Add(sortOrder7295, d7295);
            SortedList<int, SParameterDefinition> s7296 = s7288;
            int sortOrder7296 = 136;  

            SParameterDefinition d7296 = new SParameterDefinition();
            d7296.ParameterID = 7247;
            d7296.Description = "bdrvCcpTimmul";
            d7296.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7296.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7296.ParameterList = null;
            d7296.SignedEn = ESigned.UNSIGNED;
            // Two bits at offset 14 give mask 0xC000. OR-ing all nine masks gives exactly 0xFFFF
            // with no overlap.
            d7296.Bitcount = 2;
            // Bits 14 and 15 are the top of the 16-bit container.
            d7296.Bitoffset = 14;
            d7296.Min = 0;
            d7296.Max = 0;
            d7296.Scaling = 0;
            d7296.Multiplier = 0;
            d7296.ACL = EAccessControls.READ_WRITE;
            d7296.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7296.ConvertFunctionToFW = null;
            d7296.ConvertFunctionToPC = null;
            d7296.TextEnglish = "Cross-Current Prot Time Multiplier";
            d7296.TextGerman = "Cross-Current Prot Time Multiplier";
            d7296.GroupNameEnglish = "";
            d7296.GroupNameGerman = "";
            d7296.HelpTextEnglish = @"Bridge driver cross-current protection time multiplier selection.";
            d7296.HelpTextGerman = @"Bridge driver cross-current protection time multiplier selection.";
            d7296.PCOrder = 136;
            d7296.InputControl = EInputControl.TEXTBOX;
            d7296.ComboboxElements = new List<Enum>() { };
            d7296.EnableComboboxValueInput = false;
            d7296.Unit = "";
            d7296.NumericPrecision = 0;
            d7296.DefaultValue = 0;

            // Key 136 makes the multiplier the ninth and last child of 7238.
            s7296.Add(sortOrder7296, d7296);

            // This attaches all nine children to 7238.
            d7287.ParameterList = s7288;

            d7287.SignedEn = ESigned.UNSIGNED;
            // The width must equal the 16 bits spanned by the children.
            d7287.Bitcount = 16;
            d7287.Bitoffset = 0;
            d7287.Min = 0;
            d7287.Max = 0;
            d7287.Scaling = 0;
            d7287.Multiplier = 0;
            d7287.ACL = EAccessControls.READ_WRITE;
            d7287.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7287.ConvertFunctionToFW = null;
            d7287.ConvertFunctionToPC = null;
            d7287.TextEnglish = "";
            d7287.TextGerman = "";
            d7287.GroupNameEnglish = "";
            d7287.GroupNameGerman = "";
            // PCOrder 127 equals sortOrder7287 and comes before the child orders 128 to 136.
            d7287.PCOrder = 127;
            d7287.InputControl = EInputControl.TEXTBOX;
            d7287.ComboboxElements = new List<Enum>() { };
            d7287.Unit = "";
            d7287.NumericPrecision = 0;
            d7287.DefaultValue = 0;

            // Key 127. In key order the running total is 74 bytes before this 16-bit word, an even
            // position, and 76 after it.
            s7287.Add(sortOrder7287, d7287);

            // -------------------------------------------------------------
            // This is the definition for parameter 7197 

            SParameterDefinition d7200 = new SParameterDefinition();
            // The production test mode is an unsigned byte bounded 0 to 255 and edited as a
            // textbox.
            d7200.ParameterID = 7197;
            d7200.Description = "productionTestMode";
            d7200.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7200.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7200.ParameterList = null;
            d7200.SignedEn = ESigned.UNSIGNED;
            d7200.Bitcount = 8;
            d7200.Bitoffset = 0;
            d7200.Min = 0;
            // The full 8-bit range is allowed. The help text says 0 disables production test
            // support.
            d7200.Max = 255;
            d7200.Scaling = 0;
            d7200.Multiplier = 0;
            d7200.ACL = EAccessControls.READ_WRITE;
            d7200.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7200.ConvertFunctionToFW = null;
            d7200.ConvertFunctionToPC = null;
            d7200.TextEnglish = "Production Test Mode";
            d7200.TextGerman = "Production Test Mode";
            d7200.GroupNameEnglish = "";
            d7200.GroupNameGerman = "";
            d7200.HelpTextEnglish = @"Selects specific production test mode (0 to disable production test support)";
            d7200.HelpTextGerman = @"Selects specific production test mode (0 to disable production test support)";
            d7200.PCOrder = 140;
            d7200.InputControl = EInputControl.TEXTBOX;
            d7200.ComboboxElements = new List<Enum>() { };
            d7200.Unit = "";
            d7200.NumericPrecision = 0;
            d7200.DefaultValue = 0;

            // Key 140 jumps from 127. The running total goes from 76 to 77.
            work.Add(140, d7200);

            // -------------------------------------------------------------
            // This is the definition for parameter 7188 

            SParameterDefinition d7201 = new SParameterDefinition();
            // This padding moves the running total from 77 to 78, before the sensor settings.
            d7201.ParameterID = 7188;
            d7201.Description = "Unused/Padding";
            d7201.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7201.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7201.ParameterList = null;
            d7201.SignedEn = ESigned.UNSIGNED;
            d7201.Bitcount = 8;
            d7201.Bitoffset = 0;
            d7201.Min = 0;
            d7201.Max = 0;
            d7201.Scaling = 0;
            d7201.Multiplier = 0;
            d7201.ACL = EAccessControls.READ_WRITE;
            d7201.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7201.ConvertFunctionToFW = null;
            d7201.ConvertFunctionToPC = null;
            d7201.TextEnglish = "Unused/Padding";
            d7201.TextGerman = "Unused/Padding";
            d7201.GroupNameEnglish = "";
            d7201.GroupNameGerman = "";
            d7201.PCOrder = 141;
            d7201.InputControl = EInputControl.TEXTBOX;
            d7201.ComboboxElements = new List<Enum>() { };
            d7201.Unit = "";
            d7201.NumericPrecision = 0;
            d7201.DefaultValue = 0;

            work.Add(141, d7201);

            // -------------------------------------------------------------
            // This is the definition for parameter 7201 

            SParameterDefinition d7205 = new SParameterDefinition();
            // The sensor type is a combobox over an unsigned byte, with free input turned off.
            d7205.ParameterID = 7201;
            d7205.Description = "sensorType";
            d7205.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7205.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7205.ParameterList = null;
            d7205.SignedEn = ESigned.UNSIGNED;
            d7205.Bitcount = 8;
            d7205.Bitoffset = 0;
            d7205.Min = 0;
            d7205.Max = 255;
            d7205.Scaling = 0;
            d7205.Multiplier = 0;
            d7205.ACL = EAccessControls.READ_WRITE;
            d7205.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7205.ConvertFunctionToFW = null;
            d7205.ConvertFunctionToPC = null;
            d7205.TextEnglish = "Sensor Type";
            d7205.TextGerman = "Sensor Type";
            d7205.GroupNameEnglish = "";
            d7205.GroupNameGerman = "";
            d7205.HelpTextEnglish = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
            d7205.HelpTextGerman = @"This is the overriding configuration for the impulse detection driver: if this is set to DEVACTIMPDET_SENSORTYPE_NONE, no action whatsoever will be taken for that motor group (position and speed will always be zero).";
            d7205.PCOrder = 150;
            d7205.InputControl = EInputControl.COMBOBOX;
            // Three sensor types are offered, inside bounds of 0 to 255.
            d7205.ComboboxElements = new List<Enum>() { ESensorType.NONE, ESensorType.SINGLE, ESensorType.DUAL };
            d7205.EnableComboboxValueInput = false;
            d7205.Unit = "";
            d7205.NumericPrecision = 0;
            // The default 2 is a raw value in the 0 to 255 range; the combobox offers three sensor
            // types.
            d7205.DefaultValue = 2;

            // Key 150 starts the impulse-detection block. The running total goes from 78 to 79.
            work.Add(150, d7205);

            // -------------------------------------------------------------
            // This is the definition for parameter 7202 

            SParameterDefinition d7206 = new SParameterDefinition();
            d7206.ParameterID = 7202;
            d7206.Description = "invertSensor";
            d7206.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7206.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7206.ParameterList = null;
            d7206.SignedEn = ESigned.UNSIGNED;
            // The field is stored in 8 bits but edited as a checkbox with Max 1.
            d7206.Bitcount = 8;
            d7206.Bitoffset = 0;
            d7206.Min = 0;
            d7206.Max = 1;
            d7206.Scaling = 0;
            d7206.Multiplier = 0;
            d7206.ACL = EAccessControls.READ_WRITE;
            d7206.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7206.ConvertFunctionToFW = null;
            d7206.ConvertFunctionToPC = null;
            d7206.TextEnglish = "Invert Sensor";
            d7206.TextGerman = "Invert Sensor";
            d7206.GroupNameEnglish = "";
            d7206.GroupNameGerman = "";
            d7206.HelpTextEnglish = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
            d7206.HelpTextGerman = @"If sensors are inverted UP direction is like DOWN direction in regular configuration and vice versa.";
            d7206.PCOrder = 151;
            d7206.InputControl = EInputControl.CHECKBOX;
            d7206.ComboboxElements = new List<Enum>() { };

            d7206.Unit = "";
            d7206.NumericPrecision = 0;
            // Default 1 turns the invert option on.
            d7206.DefaultValue = 1;

            // Key 151. This byte brings the running total to 80, so the 16-bit speed factors start
            // on an even byte.
            work.Add(151, d7206);

            // -------------------------------------------------------------
            // This is the definition for parameter 7203 

            SParameterDefinition d7207 = new SParameterDefinition();
            d7207.ParameterID = 7203;
            d7207.Description = "speedFactorSlow";
            d7207.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7207.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7207.ParameterList = null;
            d7207.SignedEn = ESigned.UNSIGNED;
            // The slow-mode factor uses 16 bits with the scale delegates attached.
            d7207.Bitcount = 16;
            d7207.Bitoffset = 0;
            d7207.Min = 0;
            d7207.Max = 100;
            // Scaling -7 is applied here, while the otherwise identical speedFactorFast below has
            // Scaling 0.
            d7207.Scaling = -7;
            d7207.Multiplier = 0;
            d7207.ACL = EAccessControls.READ_WRITE;
            d7207.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7207.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7207.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7207.TextEnglish = "Speed Factor Slow Mode";
            d7207.TextGerman = "Speed Factor Slow Mode";
            d7207.GroupNameEnglish = "";
            d7207.GroupNameGerman = "";
            d7207.HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            d7207.HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            d7207.PCOrder = 152;
            d7207.InputControl = EInputControl.TEXTBOX;
            d7207.ComboboxElements = new List<Enum>() { };
            d7207.EnableComboboxValueInput = false;
            d7207.Unit = "%";
            d7207.NumericPrecision = 3;
            // The default 0.95 is a fraction, although the unit is shown as "%".
            d7207.DefaultValue = 0.95M;

            // Key 152. The running total goes from 80 to 82.
            work.Add(152, d7207);

            // -------------------------------------------------------------
            // This is the definition for parameter 7204 

            SParameterDefinition d7208 = new SParameterDefinition();
            d7208.ParameterID = 7204;
            d7208.Description = "speedFactorFast";
            d7208.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7208.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7208.ParameterList = null;
            d7208.SignedEn = ESigned.UNSIGNED;
            d7208.Bitcount = 16;
            d7208.Bitoffset = 0;
            d7208.Min = 0;
            d7208.Max = 100;
            d7208.Scaling = 0;
            d7208.Multiplier = 0;
            d7208.ACL = EAccessControls.READ_WRITE;
            d7208.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7208.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7208.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7208.TextEnglish = "Speed Factor Fast Mode";
            d7208.TextGerman = "Speed Factor Fast Mode";
            d7208.GroupNameEnglish = "";
            d7208.GroupNameGerman = "";
            d7208.HelpTextEnglish = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            d7208.HelpTextGerman = @"To get a cleaner speed signal, the pulse detection driver applies a low-pass filter to speed samples computed pulse/edge times. This is the weight for exact speed samples computed in FAST and SLOW mode.";
            d7208.PCOrder = 153;
            d7208.InputControl = EInputControl.TEXTBOX;
            d7208.ComboboxElements = new List<Enum>() { };
            d7208.EnableComboboxValueInput = false;
            d7208.Unit = "%";
            d7208.NumericPrecision = 3;
            d7208.DefaultValue = 0.95M;

            // Key 153 keeps the fast-mode factor after the slow-mode one. The running total goes
            // from 82 to 84.
            work.Add(153, d7208);

            // -------------------------------------------------------------
            // This is the definition for parameter 7205 

            SParameterDefinition d7209 = new SParameterDefinition();
            d7209.ParameterID = 7205;
            d7209.Description = "impulseTimeoutInTicks";
            d7209.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7209.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7209.ParameterList = null;
            d7209.SignedEn = ESigned.UNSIGNED;
            d7209.Bitcount = 16;
            d7209.Bitoffset = 0;
            d7209.Min = 0;
            // This limit is 1000, while the two following timeouts allow up to 65535.
            d7209.Max = 1000;
            d7209.Scaling = 0;
            d7209.Multiplier = 0;
            d7209.ACL = EAccessControls.READ_WRITE;
            d7209.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7209.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7209.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7209.TextEnglish = "Impulse Timeout";
            d7209.TextGerman = "Impulse Timeout";
            d7209.GroupNameEnglish = "";
            d7209.GroupNameGerman = "";
            // The help text says 0 disables timeout detection.
            d7209.HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            d7209.HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            d7209.PCOrder = 154;
            d7209.InputControl = EInputControl.TEXTBOX;
            d7209.ComboboxElements = new List<Enum>() { };
            d7209.EnableComboboxValueInput = false;
            d7209.Unit = "ms";
            d7209.NumericPrecision = 2;
            // The default 800 lies inside the bounds 0 to 1000.
            d7209.DefaultValue = 800;

            // Key 154. The running total goes from 84 to 86.
            work.Add(154, d7209);

            // -------------------------------------------------------------
            // This is the definition for parameter 7206 

            SParameterDefinition d7210 = new SParameterDefinition();
            d7210.ParameterID = 7206;
            d7210.Description = "impulseTimeoutAfterStartInTicks";
            d7210.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7210.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7210.ParameterList = null;
            d7210.SignedEn = ESigned.UNSIGNED;
            d7210.Bitcount = 16;
            d7210.Bitoffset = 0;
            d7210.Min = 0;
            // Max 65535 is the full unsigned 16-bit range.
            d7210.Max = 65535;
            d7210.Scaling = 0;
            d7210.Multiplier = 0;
            d7210.ACL = EAccessControls.READ_WRITE;
            d7210.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7210.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7210.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7210.TextEnglish = "Impulse Timeout After Start";
            d7210.TextGerman = "Impulse Timeout After Start";
            d7210.GroupNameEnglish = "";
            d7210.GroupNameGerman = "";
            d7210.HelpTextEnglish = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            d7210.HelpTextGerman = @"Hall timeout thresholds in the internal, power-of-two scaled representation. Zero means no timeout is detected.";
            d7210.PCOrder = 155;
            d7210.InputControl = EInputControl.TEXTBOX;
            d7210.ComboboxElements = new List<Enum>() { };
            d7210.EnableComboboxValueInput = false;
            d7210.Unit = "ms";
            d7210.NumericPrecision = 2;
            // The default 1200 is 1.5 times the 800 default of the plain impulse timeout.
            d7210.DefaultValue = 1200;

            // Key 155. The running total goes from 86 to 88.
            work.Add(155, d7210);

            // -------------------------------------------------------------
            // This is the definition for parameter 7207 

            SParameterDefinition d7211 = new SParameterDefinition();
            d7211.ParameterID = 7207;
            d7211.Description = "directionMismatchTimeoutInTicks";
            d7211.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7211.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7211.ParameterList = null;
            d7211.SignedEn = ESigned.UNSIGNED;
            d7211.Bitcount = 16;
            d7211.Bitoffset = 0;
            d7211.Min = 0;
            d7211.Max = 65535;
            d7211.Scaling = 0;
            d7211.Multiplier = 0;
            d7211.ACL = EAccessControls.READ_WRITE;
            d7211.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7211.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7211.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7211.TextEnglish = "Direction Mismatch Timeout";
            d7211.TextGerman = "Direction Mismatch Timeout";
            d7211.GroupNameEnglish = "";
            d7211.GroupNameGerman = "";
            d7211.HelpTextEnglish = @"Direction mismatch timeout";
            d7211.HelpTextGerman = @"Direction mismatch timeout";
            d7211.PCOrder = 156;
            d7211.InputControl = EInputControl.TEXTBOX;
            d7211.ComboboxElements = new List<Enum>() { };
            d7211.EnableComboboxValueInput = false;
            d7211.Unit = "ms";
            d7211.NumericPrecision = 2;
            // The default 3000 lies inside the 16-bit bounds set above.
            d7211.DefaultValue = 3000;

            // Key 156. The running total goes from 88 to 90.
            work.Add(156, d7211);

            // -------------------------------------------------------------
            // This is the definition for parameter 7208 

            SParameterDefinition d7212 = new SParameterDefinition();
            d7212.ParameterID = 7208;
            d7212.Description = "factAdaptiveTimeoutOn";
            d7212.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7212.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7212.ParameterList = null;
            d7212.SignedEn = ESigned.UNSIGNED;
            d7212.Bitcount = 8;
            d7212.Bitoffset = 0;
            d7212.Min = 0;
            // Max 1 turns this 8-bit field into a 0/1 switch, edited through a checkbox.
            d7212.Max = 1;
            d7212.Scaling = 0;
            d7212.Multiplier = 0;
            d7212.ACL = EAccessControls.READ_WRITE;
            d7212.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7212.ConvertFunctionToFW = null;
            d7212.ConvertFunctionToPC = null;
            d7212.TextEnglish = "Adaptive Timeout";
            d7212.TextGerman = "Adaptive Timeout";
            d7212.GroupNameEnglish = "";
            d7212.GroupNameGerman = "";
            d7212.HelpTextEnglish = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
            d7212.HelpTextGerman = @"If enabled, the actual timeout threshold while moving will be //Fact Adaptive Timeout// times the last hall time. If disabled, the timeout threshold is always the fixed threshold //Pulse Timeout//.";
            d7212.PCOrder = 157;
            d7212.InputControl = EInputControl.CHECKBOX;
            d7212.ComboboxElements = new List<Enum>() { };
            d7212.EnableComboboxValueInput = false;
            d7212.Unit = "";
            d7212.NumericPrecision = 0;
            // Default 1 enables the adaptive timeout. By the help text, the threshold then follows
            // the last hall time multiplied by factAdaptiveTimeout.
            d7212.DefaultValue = 1;

            // Key 157. The running total goes from 90 to 91.
            work.Add(157, d7212);

            // -------------------------------------------------------------
            // This is the definition for parameter 7209 

            SParameterDefinition d7213 = new SParameterDefinition();
            d7213.ParameterID = 7209;
            d7213.Description = "factAdaptiveTimeout";
            d7213.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7213.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7213.ParameterList = null;
            d7213.SignedEn = ESigned.UNSIGNED;
            d7213.Bitcount = 8;
            d7213.Bitoffset = 0;
            d7213.Min = 0;
            // Max 31.87 with Scaling -3 is the range given for the 8-bit factor.
            d7213.Max = 31.87M;
            d7213.Scaling = -3;
            d7213.Multiplier = 0;
            d7213.ACL = EAccessControls.READ_WRITE;
            d7213.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7213.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7213.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7213.TextEnglish = "Factor Adaptive Timeout";
            d7213.TextGerman = "Factor Adaptive Timeout";
            d7213.GroupNameEnglish = "";
            d7213.GroupNameGerman = "";
            d7213.HelpTextEnglish = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
            d7213.HelpTextGerman = @"These are multiplicative factors in an internal, power-of-two scaled representation. Example: an input value of 5 means that if the speed signal changes by more than 500% between pulses/edges, a timeout is detected. Naturally, timeout detection is only for decreases in speed.";
            d7213.PCOrder = 158;
            d7213.InputControl = EInputControl.TEXTBOX;
            d7213.ComboboxElements = new List<Enum>() { };
            d7213.EnableComboboxValueInput = false;
            d7213.Unit = "ms";
            d7213.NumericPrecision = 3;
            // The default 2 lies inside the bounds 0 to 31.87.
            d7213.DefaultValue = 2;

            // Key 158. The running total goes from 91 to 92, ahead of the 16-bit minimum speed.
            work.Add(158, d7213);

            // -------------------------------------------------------------
            // This is the definition for parameter 7210 

            SParameterDefinition d7214 = new SParameterDefinition();
            d7214.ParameterID = 7210;
            d7214.Description = "minSpeedFastMode";
            d7214.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7214.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7214.ParameterList = null;
            d7214.SignedEn = ESigned.UNSIGNED;
            d7214.Bitcount = 16;
            d7214.Bitoffset = 0;
            d7214.Min = 0;
            // The 16-bit field is limited to 255 imp/s.
            d7214.Max = 255;
            d7214.Scaling = 0;
            d7214.Multiplier = 0;
            d7214.ACL = EAccessControls.READ_WRITE;
            d7214.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7214.ConvertFunctionToFW = null;
            d7214.ConvertFunctionToPC = null;
            d7214.TextEnglish = "Min Speed Fast Mode";
            d7214.TextGerman = "Min Speed Fast Mode";
            d7214.GroupNameEnglish = "";
            d7214.GroupNameGerman = "";
            d7214.HelpTextEnglish = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
            d7214.HelpTextGerman = @"A MOTOR GROUP-sized array of speed thresholds for entering/exiting FAST mode. In SLOW mode, the pulse detection driver evaluates every edge it can get for computing position and speed. In FAST mode, only 1 edge is used for counting position (rising edge sensor 1 for upward movement, falling edge sensor 1 for downward movement) and computing speed (always rising edge sensor 1).";
            d7214.PCOrder = 159;
            d7214.InputControl = EInputControl.TEXTBOX;
            d7214.ComboboxElements = new List<Enum>() { };
            d7214.EnableComboboxValueInput = false;
            d7214.Unit = "imp/s";
            d7214.NumericPrecision = 0;
            // The default 25 imp/s lies inside the bounds 0 to 255.
            d7214.DefaultValue = 25;

            // Key 159. The running total goes from 92 to 94.
            work.Add(159, d7214);

            // -------------------------------------------------------------
            // This is the definition for parameter 7211 

            SParameterDefinition d7215 = new SParameterDefinition();
            d7215.ParameterID = 7211;
            d7215.Description = "factFromLastSpeed1Imp";
            d7215.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7215.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7215.ParameterList = null;
            d7215.SignedEn = ESigned.UNSIGNED;
            d7215.Bitcount = 16;
            d7215.Bitoffset = 0;
            d7215.Min = 0;
            d7215.Max = 100;
            // Scaling -7 is the same value used on speedFactorSlow and on factFromLastSpeed2Imp.
            d7215.Scaling = -7;
            d7215.Multiplier = 0;
            d7215.ACL = EAccessControls.READ_WRITE;
            d7215.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7215.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7215.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7215.TextEnglish = "Fact Last Speed - 1st Imp";
            d7215.TextGerman = "Fact Last Speed - 1st Imp";
            d7215.GroupNameEnglish = "";
            d7215.GroupNameGerman = "";
            d7215.HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
            d7215.HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts BEFORE the 1st pulse/edge has been seen.";
            d7215.PCOrder = 160;
            d7215.InputControl = EInputControl.TEXTBOX;
            d7215.ComboboxElements = new List<Enum>() { };
            d7215.EnableComboboxValueInput = false;
            d7215.Unit = "%";
            d7215.NumericPrecision = 2;
            // The first-edge factor defaults to 10 %, while the second-edge factor after it
            // defaults to 25 %.
            d7215.DefaultValue = 10;

            // Key 160. The running total goes from 94 to 96.
            work.Add(160, d7215);

            // -------------------------------------------------------------
            // This is the definition for parameter 7212 

            SParameterDefinition d7216 = new SParameterDefinition();
            d7216.ParameterID = 7212;
            d7216.Description = "factFromLastSpeed2Imp";
            d7216.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7216.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7216.ParameterList = null;
            d7216.SignedEn = ESigned.UNSIGNED;
            d7216.Bitcount = 16;
            d7216.Bitoffset = 0;
            d7216.Min = 0;
            d7216.Max = 100;
            d7216.Scaling = -7;
            d7216.Multiplier = 0;
            d7216.ACL = EAccessControls.READ_WRITE;
            d7216.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7216.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7216.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7216.TextEnglish = "Fact Last Speed - 2nd Imp";
            d7216.TextGerman = "Fact Last Speed - 2nd Imp";
            d7216.GroupNameEnglish = "";
            d7216.GroupNameGerman = "";
            d7216.HelpTextEnglish = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
            d7216.HelpTextGerman = @"Decrement (multiplicative factor) for the system speed reported when movement starts AFTER the 1st pulse/edge has been seen and BEFORE the 2nd pulse/edge has been seen. Together //Factor Last Speed - 1st Pulse//, this is a cheap and simple model for the expected acceleration";
            d7216.PCOrder = 161;
            d7216.InputControl = EInputControl.TEXTBOX;
            d7216.ComboboxElements = new List<Enum>() { };
            d7216.EnableComboboxValueInput = false;
            d7216.Unit = "%";
            d7216.NumericPrecision = 2;
            // The default 25 lies inside the bounds 0 to 100.
            d7216.DefaultValue = 25;

            // Key 161. The running total goes from 96 to 98.
            work.Add(161, d7216);

            // -------------------------------------------------------------
            // This is the definition for parameter 7213 

            SParameterDefinition d7217 = new SParameterDefinition();
            d7217.ParameterID = 7213;
            d7217.Description = "sleepModeSampleDelay";
            d7217.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7217.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7217.ParameterList = null;
            d7217.SignedEn = ESigned.UNSIGNED;
            d7217.Bitcount = 16;
            d7217.Bitoffset = 0;
            d7217.Min = 0;
            d7217.Max = 0;
            d7217.Scaling = 0;
            d7217.Multiplier = 0;
            d7217.ACL = EAccessControls.READ_WRITE;
            d7217.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7217.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7217.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7217.TextEnglish = "Sleep Mode Sample Delay";
            d7217.TextGerman = "Sleep Mode Sample Delay";
            d7217.GroupNameEnglish = "";
            d7217.GroupNameGerman = "";
            d7217.HelpTextEnglish = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
            d7217.HelpTextGerman = @"Delay-time used for impulse-detection sleep-mode. This is the time we need to wait between turning the hall-supply on and taking the first sample. This may be different for each type of actuator, as it is effectively the slew rate of the hall signal after hall-power is supplied.";
            d7217.PCOrder = 162;
            d7217.InputControl = EInputControl.TEXTBOX;
            d7217.ComboboxElements = new List<Enum>() { };
            d7217.EnableComboboxValueInput = false;
            d7217.Unit = "µs";
            d7217.NumericPrecision = 0;
            // The default 2001 µs must fit the 16-bit field.
            d7217.DefaultValue = 2001;

            // Key 162. The running total goes from 98 to 100.
            work.Add(162, d7217);

            // -------------------------------------------------------------
            // This is the definition for parameter 7214 

            SParameterDefinition d7218 = new SParameterDefinition();
            d7218.ParameterID = 7214;
            d7218.Description = "impulsesPerMechanicalRevolution";
            d7218.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7218.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7218.ParameterList = null;
            d7218.SignedEn = ESigned.UNSIGNED;
            // 8 unsigned bits hold the impulse count per revolution, from 0 to 255.
            d7218.Bitcount = 8;
            d7218.Bitoffset = 0;
            d7218.Min = 0;
            d7218.Max = 0;
            d7218.Scaling = 0;
            d7218.Multiplier = 0;
            d7218.ACL = EAccessControls.READ_WRITE;
            d7218.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7218.ConvertFunctionToFW = null;
            d7218.ConvertFunctionToPC = null;
            d7218.TextEnglish = "Impulses per Mech Rev";
            d7218.TextGerman = "Impulses per Mech Rev";
            d7218.GroupNameEnglish = "";
            d7218.GroupNameGerman = "";
            d7218.HelpTextEnglish = @"Conversion factor impulses to motor revolutions";
            d7218.HelpTextGerman = @"Conversion factor impulses to motor revolutions";
            d7218.PCOrder = 163;
            d7218.InputControl = EInputControl.TEXTBOX;
            d7218.ComboboxElements = new List<Enum>() { };
            d7218.EnableComboboxValueInput = false;
            d7218.Unit = "imp/rev";
            d7218.NumericPrecision = 0;
            // The default is 2 impulses per revolution.
            d7218.DefaultValue = 2;

            // Key 163. The running total goes from 100 to 101.
            work.Add(163, d7218);

            // -------------------------------------------------------------
            // This is the definition for parameter 7215 

            SParameterDefinition d7219 = new SParameterDefinition();
            // This padding moves the running total from 101 to 102.
            d7219.ParameterID = 7215;
            d7219.Description = "Unused/Padding";
            d7219.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7219.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7219.ParameterList = null;
            d7219.SignedEn = ESigned.UNSIGNED;
            d7219.Bitcount = 8;
            d7219.Bitoffset = 0;
            d7219.Min = 0;
            d7219.Max = 0;
            d7219.Scaling = 0;
            d7219.Multiplier = 0;
            d7219.ACL = EAccessControls.READ_WRITE;
            d7219.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7219.ConvertFunctionToFW = null;
            d7219.ConvertFunctionToPC = null;
            d7219.TextEnglish = "Unused/Padding";
            d7219.TextGerman = "Unused/Padding";
            d7219.GroupNameEnglish = "";
            d7219.GroupNameGerman = "";
            d7219.PCOrder = 164;
            d7219.InputControl = EInputControl.TEXTBOX;
            d7219.ComboboxElements = new List<Enum>() { };
            d7219.Unit = "";
            d7219.NumericPrecision = 0;
            d7219.DefaultValue = 0;

            work.Add(164, d7219);

            // -------------------------------------------------------------
            // This is the definition for parameter 7186 

            SParameterDefinition d7186 = new SParameterDefinition();
            // This 16-bit padding moves the running total from 102 to 104. The calibration bytes
            // then fill 104 to 107, so the 32-bit measurement word at key 180 starts at byte 108,
            // a multiple of 4.
            d7186.ParameterID = 7186;
            d7186.Description = "Unused/Padding";
            d7186.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7186.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7186.ParameterList = null;
            d7186.SignedEn = ESigned.UNSIGNED;
            // This padding is 16 bits wide, unlike the 8-bit padding entries elsewhere.
            d7186.Bitcount = 16;
            d7186.Bitoffset = 0;
            d7186.Min = 0;
            d7186.Max = 0;
            d7186.Scaling = 0;
            d7186.Multiplier = 0;
            d7186.ACL = EAccessControls.READ_WRITE;
            d7186.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7186.ConvertFunctionToFW = null;
            d7186.ConvertFunctionToPC = null;
            d7186.TextEnglish = "Unused/Padding";
            d7186.TextGerman = "Unused/Padding";
            d7186.GroupNameEnglish = "";
            d7186.GroupNameGerman = "";
            d7186.PCOrder = 165;
            d7186.InputControl = EInputControl.TEXTBOX;
            d7186.ComboboxElements = new List<Enum>() { };
            d7186.Unit = "";
            d7186.NumericPrecision = 0;
            d7186.DefaultValue = 0;

            // Key 165 is the last key of the impulse block. The calibration values start at 170.
            work.Add(165, d7186);

            // -------------------------------------------------------------
            // This is the definition for parameter 7216 

            SParameterDefinition d7370 = new SParameterDefinition();
            // The four calibration values, 7216 to 7219, are all signed bytes with no bounds and
            // no conversion delegates.
            d7370.ParameterID = 7216;
            d7370.Description = "calibrationValuesVcp.offset";
            d7370.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7370.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7370.ParameterList = null;
            // This is a signed 8-bit value whose highest value is 127. The help text says 127
            // selects the chip's default calibration, so the default points there.
            d7370.SignedEn = ESigned.SIGNED;
            // 8 signed bits give the range -128 to 127.
            d7370.Bitcount = 8;
            d7370.Bitoffset = 0;
            d7370.Min = 0;
            d7370.Max = 0;
            d7370.Scaling = 0;
            d7370.Multiplier = 0;
            d7370.ACL = EAccessControls.READ_WRITE;
            d7370.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7370.ConvertFunctionToFW = null;
            d7370.ConvertFunctionToPC = null;
            d7370.TextEnglish = "VCP Offset";
            d7370.TextGerman = "VCP Offset";
            d7370.GroupNameEnglish = "";
            d7370.GroupNameGerman = "";
            // The help text is joined with Environment.NewLine, so its line break follows the
            // platform convention.
            d7370.HelpTextEnglish = @"Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7370.HelpTextGerman = @"Offset correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7370.PCOrder = 170;
            d7370.InputControl = EInputControl.TEXTBOX;
            d7370.ComboboxElements = new List<Enum>() { };
            d7370.EnableComboboxValueInput = false;
            d7370.Unit = "";
            d7370.NumericPrecision = 0;
            // 127 is the top of the signed byte range.
            d7370.DefaultValue = 127;

            // Key 170. The running total goes from 104 to 105.
            work.Add(170, d7370);

            // -------------------------------------------------------------
            // This is the definition for parameter 7217 

            SParameterDefinition d7371 = new SParameterDefinition();
            // The gain correction mirrors the offset entry: a signed byte with default 127.
            d7371.ParameterID = 7217;
            d7371.Description = "calibrationValuesVcp.gain";
            d7371.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7371.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7371.ParameterList = null;
            d7371.SignedEn = ESigned.SIGNED;
            d7371.Bitcount = 8;
            d7371.Bitoffset = 0;
            d7371.Min = 0;
            d7371.Max = 0;
            d7371.Scaling = 0;
            d7371.Multiplier = 0;
            d7371.ACL = EAccessControls.READ_WRITE;
            d7371.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7371.ConvertFunctionToFW = null;
            d7371.ConvertFunctionToPC = null;
            d7371.TextEnglish = "VCP Gain";
            d7371.TextGerman = "VCP Gain";
            d7371.GroupNameEnglish = "";
            d7371.GroupNameGerman = "";
            d7371.HelpTextEnglish = @"Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7371.HelpTextGerman = @"Gain correction of Vcp (charge pump voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7371.PCOrder = 171;
            d7371.InputControl = EInputControl.TEXTBOX;
            d7371.ComboboxElements = new List<Enum>() { };
            d7371.EnableComboboxValueInput = false;
            d7371.Unit = "";
            d7371.NumericPrecision = 0;
            // The default 127 is the highest value of a signed byte.
            d7371.DefaultValue = 127;

            // Key 171. The running total goes from 105 to 106.
            work.Add(171, d7371);

            // -------------------------------------------------------------
            // This is the definition for parameter 7218 

            SParameterDefinition d7372 = new SParameterDefinition();
            // The Vmon offset uses the same signed-byte layout as the Vcp entries.
            d7372.ParameterID = 7218;
            d7372.Description = "calibrationValuesVmon.offset";
            d7372.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7372.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7372.ParameterList = null;
            d7372.SignedEn = ESigned.SIGNED;
            d7372.Bitcount = 8;
            d7372.Bitoffset = 0;
            d7372.Min = 0;
            d7372.Max = 0;
            d7372.Scaling = 0;
            d7372.Multiplier = 0;
            d7372.ACL = EAccessControls.READ_WRITE;
            d7372.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7372.ConvertFunctionToFW = null;
            d7372.ConvertFunctionToPC = null;
            d7372.TextEnglish = "Vmon Offset";
            d7372.TextGerman = "Vmon Offset";
            d7372.GroupNameEnglish = "";
            d7372.GroupNameGerman = "";
            d7372.HelpTextEnglish = @"Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7372.HelpTextGerman = @"Offset correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7372.PCOrder = 172;
            d7372.InputControl = EInputControl.TEXTBOX;
            d7372.ComboboxElements = new List<Enum>() { };
            d7372.EnableComboboxValueInput = false;
            d7372.Unit = "";
            d7372.NumericPrecision = 0;
            // The default 127 is the same as on the other calibration bytes.
            d7372.DefaultValue = 127;

            // Key 172. The running total goes from 106 to 107.
            work.Add(172, d7372);

            // -------------------------------------------------------------
            // This is the definition for parameter 7219 

            SParameterDefinition d7373 = new SParameterDefinition();
            // The Vmon gain is the last of the four calibration bytes.
            d7373.ParameterID = 7219;
            d7373.Description = "calibrationValuesVmon.gain";
            d7373.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7373.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7373.ParameterList = null;
            d7373.SignedEn = ESigned.SIGNED;
            d7373.Bitcount = 8;
            d7373.Bitoffset = 0;
            d7373.Min = 0;
            d7373.Max = 0;
            d7373.Scaling = 0;
            d7373.Multiplier = 0;
            d7373.ACL = EAccessControls.READ_WRITE;
            d7373.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7373.ConvertFunctionToFW = null;
            d7373.ConvertFunctionToPC = null;
            d7373.TextEnglish = "Vmon Gain";
            d7373.TextGerman = "Vmon Gain";
            d7373.GroupNameEnglish = "";
            d7373.GroupNameGerman = "";
            d7373.HelpTextEnglish = @"Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7373.HelpTextGerman = @"Gain correction of Vmon (monitoring voltage) measurement" + Environment.NewLine + "If set to 127, Infineon default calibration values 100TP page are used.";
            d7373.PCOrder = 173;
            d7373.InputControl = EInputControl.TEXTBOX;
            d7373.ComboboxElements = new List<Enum>() { };
            d7373.EnableComboboxValueInput = false;
            d7373.Unit = "";
            d7373.NumericPrecision = 0;
            d7373.DefaultValue = 127;

            // Key 173. The running total reaches 108 bytes.
            work.Add(173, d7373);

            // -------------------------------------------------------------
            // This is the definition for parameter 7225 

            SortedList<int, SParameterDefinition> s7380 = work;
            // This is the top-level key for the MON measurement settings word.
            int sortOrder7380 = 180;

            // This is a 32-bit complex entry. Its children take widths 1+1+8+8+2+3+2+3+2+2 = 32 at
            // offsets 0, 1, 2, 10, 18, 20, 23, 25, 28 and 30.
            SParameterDefinition d7380 = new SParameterDefinition();
            // The MON settings container is PARAMETER, the same as its ten children.
            d7380.ParameterID = 7225;
            d7380.Description = "mcalmeasurementcore_mon_settings";
            d7380.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7380.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A new list for the ten MON fields, kept separate from every other child list.
            SortedList<int, SParameterDefinition> s7381 = new SortedList<int, SParameterDefinition>();
            // Child keys 181 to 190 are separate from the top-level keys 173 and 200.
            int sortOrder7381 = 181;  

            SParameterDefinition d7381 = new SParameterDefinition();
            d7381.ParameterID = 7226;
            d7381.Description = "calibEnable";
            d7381.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7381.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7381.ParameterList = null;
            d7381.SignedEn = ESigned.UNSIGNED;
            d7381.Bitcount = 1;
            // calibEnable sits in bit 0, with mask 0x00000001.
            d7381.Bitoffset = 0;
            d7381.Min = 0;
            d7381.Max = 0;
            d7381.Scaling = 0;
            d7381.Multiplier = 0;
            d7381.ACL = EAccessControls.READ_WRITE;
            d7381.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7381.ConvertFunctionToFW = null;
            d7381.ConvertFunctionToPC = null;
            d7381.TextEnglish = "calibEnable";
            d7381.TextGerman = "calibEnable";
            d7381.GroupNameEnglish = "";
            d7381.GroupNameGerman = "";
            d7381.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
            d7381.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable use of calibration values for this ADC channel.";
            d7381.PCOrder = 181;
            d7381.InputControl = EInputControl.CHECKBOX;
            d7381.ComboboxElements = new List<Enum>() { };
            d7381.EnableComboboxValueInput = false;
            d7381.Unit = "";
            d7381.NumericPrecision = 0;
            // Default 1 turns calibration use on.
            d7381.DefaultValue = 1;

            // Key 181 makes calibEnable the first of ten children.
            s7381.Add(sortOrder7381, d7381);
            // This is an alias of s7381. All ten MON fields share this list.
            SortedList<int, SParameterDefinition> s7382 = s7381;
            int sortOrder7382 = 182;  

            SParameterDefinition d7382 = new SParameterDefinition();
            d7382.ParameterID = 7227;
            d7382.Description = "outputFilterSelect";
            d7382.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7382.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7382.ParameterList = null;
            d7382.SignedEn = ESigned.UNSIGNED;
            d7382.Bitcount = 1;
            // Bit 1 follows calibEnable, with mask 0x00000002.
            d7382.Bitoffset = 1;
            d7382.Min = 0;
            d7382.Max = 0;
            d7382.Scaling = 0;
            d7382.Multiplier = 0;
            d7382.ACL = EAccessControls.READ_WRITE;
            d7382.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7382.ConvertFunctionToFW = null;
            d7382.ConvertFunctionToPC = null;
            d7382.TextEnglish = "outputFilterSelect";
            d7382.TextGerman = "outputFilterSelect";
            d7382.GroupNameEnglish = "";
            d7382.GroupNameGerman = "";
            d7382.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
            d7382.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Enable hardware filtering for this ADC channel.";
            d7382.PCOrder = 182;
            d7382.InputControl = EInputControl.CHECKBOX;
            d7382.ComboboxElements = new List<Enum>() { };
            d7382.EnableComboboxValueInput = false;
            d7382.Unit = "";
            d7382.NumericPrecision = 0;
            // Default 1 turns hardware filtering on.
            d7382.DefaultValue = 1;

            s7382.Add(sortOrder7382, d7382);
            SortedList<int, SParameterDefinition> s7383 = s7381;
            int sortOrder7383 = 183;  

            SParameterDefinition d7383 = new SParameterDefinition();
            d7383.ParameterID = 7228;
            d7383.Description = "lowerTriggerLevel";
            d7383.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7383.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7383.ParameterList = null;
            d7383.SignedEn = ESigned.UNSIGNED;
            d7383.Bitcount = 8;
            // Offset 2 is 1 + 1. The 8 bits cover bits 2 to 9, with mask 0x000003FC.
            d7383.Bitoffset = 2;
            // Limits 24 to 226 restrict the 8-bit register value.
            d7383.Min = 24;
            d7383.Max = 226;
            d7383.Scaling = 0;
            d7383.Multiplier = 0;
            d7383.ACL = EAccessControls.READ_WRITE;
            d7383.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7383.ConvertFunctionToFW = null;
            d7383.ConvertFunctionToPC = null;
            d7383.TextEnglish = "lowerTriggerLevel";
            d7383.TextGerman = "lowerTriggerLevel";
            d7383.GroupNameEnglish = "";
            d7383.GroupNameGerman = "";
            // The three-part help text is joined with Environment.NewLine, so its line breaks
            // follow the platform convention.
            d7383.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine +
                "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                "That//s why the option of directly parameterizing the register value is provided.";
            d7383.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Undervoltage detection in internal 8-Bit ADC2 register representation. " + Environment.NewLine +
                "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                "That//s why the option of directly parameterizing the register value is provided.";
            d7383.PCOrder = 183;
            d7383.InputControl = EInputControl.TEXTBOX;
            d7383.ComboboxElements = new List<Enum>() { };
            d7383.EnableComboboxValueInput = false;
            d7383.Unit = "";
            d7383.NumericPrecision = 0;
            // The default lower level of 115 sits below the default upper level of 145.
            d7383.DefaultValue = 115;

            // Key 183 places the lower trigger level as the third child.
            s7383.Add(sortOrder7383, d7383);
            SortedList<int, SParameterDefinition> s7384 = s7381;
            int sortOrder7384 = 184;  

            SParameterDefinition d7384 = new SParameterDefinition();
            d7384.ParameterID = 7229;
            d7384.Description = "upperTriggerLevel";
            d7384.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7384.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7384.ParameterList = null;
            d7384.SignedEn = ESigned.UNSIGNED;
            d7384.Bitcount = 8;
            // Offset 10 is 2 + 8, directly after the lower level. The 8 bits cover bits 10 to 17,
            // with mask 0x0003FC00.
            d7384.Bitoffset = 10;
            d7384.Min = 24;
            d7384.Max = 226;
            d7384.Scaling = 0;
            d7384.Multiplier = 0;
            d7384.ACL = EAccessControls.READ_WRITE;
            d7384.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7384.ConvertFunctionToFW = null;
            d7384.ConvertFunctionToPC = null;
            d7384.TextEnglish = "upperTriggerLevel";
            d7384.TextGerman = "upperTriggerLevel";
            d7384.GroupNameEnglish = "";
            d7384.GroupNameGerman = "";
            d7384.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine +
                "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                "That//s why the option of directly parameterizing the register value is provided.";
            d7384.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Trigger level for MON Overvoltage detection in internal 8-Bit ADC2 register representation.  This //overvoltage// really is the lower //voltage is good// threshold above which driving might be possible.  (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)" + Environment.NewLine +
                "Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don//t always add up the simple linear formula." + Environment.NewLine +
                "That//s why the option of directly parameterizing the register value is provided.";
            d7384.PCOrder = 184;
            d7384.InputControl = EInputControl.TEXTBOX;
            d7384.ComboboxElements = new List<Enum>() { };
            d7384.EnableComboboxValueInput = false;
            d7384.Unit = "";
            d7384.NumericPrecision = 0;
            // The default 145 lies inside the bounds 24 to 226, above the lower default of 115.
            d7384.DefaultValue = 145;

            s7384.Add(sortOrder7384, d7384);
            SortedList<int, SParameterDefinition> s7385 = s7381;
            int sortOrder7385 = 185;  

            SParameterDefinition d7385 = new SParameterDefinition();
            d7385.ParameterID = 7230;
            d7385.Description = "filterCoefficients";
            d7385.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7385.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7385.ParameterList = null;
            d7385.SignedEn = ESigned.UNSIGNED;
            d7385.Bitcount = 2;
            // Offset 18 is 10 + 8. The 2-bit mask is 0x000C0000.
            d7385.Bitoffset = 18;
            d7385.Min = 0;
            // Max 3 is the full 2-bit range, one value for each of the four listed weights.
            d7385.Max = 3;
            d7385.Scaling = 0;
            d7385.Multiplier = 0;
            d7385.ACL = EAccessControls.READ_WRITE;
            d7385.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7385.ConvertFunctionToFW = null;
            d7385.ConvertFunctionToPC = null;
            d7385.TextEnglish = "filterCoefficients";
            d7385.TextGerman = "filterCoefficients";
            d7385.GroupNameEnglish = "";
            d7385.GroupNameGerman = "";
            d7385.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
            d7385.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  IIR filter coefficients for hardware-filtering MON input signal.";
            d7385.PCOrder = 185;
            d7385.InputControl = EInputControl.COMBOBOX;
            d7385.ComboboxElements = new List<Enum>() { EFilterCoefficientsWeight.ONE_HALF, EFilterCoefficientsWeight.ONE_QUARTER, EFilterCoefficientsWeight.ONE_EIGHTH, EFilterCoefficientsWeight.ONE_SIXTEENTH };
            d7385.EnableComboboxValueInput = false;
            d7385.Unit = "";
            d7385.NumericPrecision = 0;
            // The default 2 is an index into the four weights listed.
            d7385.DefaultValue = 2;

            s7385.Add(sortOrder7385, d7385);
            SortedList<int, SParameterDefinition> s7386 = s7381;
            int sortOrder7386 = 186;  

            SParameterDefinition d7386 = new SParameterDefinition();
            d7386.ParameterID = 7231;
            d7386.Description = "lowerTriggerTime";
            d7386.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7386.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7386.ParameterList = null;
            d7386.SignedEn = ESigned.UNSIGNED;
            d7386.Bitcount = 3;
            // Offset 20 is 18 + 2. The 3 bits cover bits 20 to 22, with mask 0x00700000.
            d7386.Bitoffset = 20;
            d7386.Min = 0;
            // Values 0 to 7 select 1 to 128 samples (1 << value), according to the help text.
            d7386.Max = 7;
            d7386.Scaling = 0;
            d7386.Multiplier = 0;
            d7386.ACL = EAccessControls.READ_WRITE;
            d7386.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7386.ConvertFunctionToFW = null;
            d7386.ConvertFunctionToPC = null;
            d7386.TextEnglish = "lowerTriggerTime";
            d7386.TextGerman = "lowerTriggerTime";
            d7386.GroupNameEnglish = "";
            d7386.GroupNameGerman = "";
            d7386.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            d7386.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            d7386.PCOrder = 186;
            d7386.InputControl = EInputControl.TEXTBOX;
            d7386.ComboboxElements = new List<Enum>() { };
            d7386.Unit = "";
            d7386.NumericPrecision = 0;
            // Default 0 means a single sample, since by the help text the count is 1 << 0 = 1.
            d7386.DefaultValue = 0;

            s7386.Add(sortOrder7386, d7386);
            SortedList<int, SParameterDefinition> s7387 = s7381;
            int sortOrder7387 = 187;  

            SParameterDefinition d7387 = new SParameterDefinition();
            d7387.ParameterID = 7232;
            d7387.Description = "lowerHysteresis";
            d7387.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7387.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7387.ParameterList = null;
            d7387.SignedEn = ESigned.UNSIGNED;
            d7387.Bitcount = 2;
            // Offset 23 is 20 + 3. The mask is 0x01800000.
            d7387.Bitoffset = 23;
            d7387.Min = 0;
            d7387.Max = 3;
            d7387.Scaling = 0;
            d7387.Multiplier = 0;
            d7387.ACL = EAccessControls.READ_WRITE;
            d7387.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7387.ConvertFunctionToFW = null;
            d7387.ConvertFunctionToPC = null;
            d7387.TextEnglish = "lowerHysteresis";
            d7387.TextGerman = "lowerHysteresis";
            d7387.GroupNameEnglish = "";
            d7387.GroupNameGerman = "";
            d7387.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
            d7387.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, lower threshold";
            d7387.PCOrder = 187;
            d7387.InputControl = EInputControl.COMBOBOX;
            // The four hysteresis members fill the 2-bit range 0 to 3.
            d7387.ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
            d7387.EnableComboboxValueInput = false;
            d7387.Unit = "";
            d7387.NumericPrecision = 0;
            // Default 1 is a raw value within 0 to 3.
            d7387.DefaultValue = 1;

            s7387.Add(sortOrder7387, d7387);
            SortedList<int, SParameterDefinition> s7388 = s7381;
            int sortOrder7388 = 188;  

            SParameterDefinition d7388 = new SParameterDefinition();
            d7388.ParameterID = 7233;
            d7388.Description = "upperTriggerTime";
            d7388.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7388.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7388.ParameterList = null;
            d7388.SignedEn = ESigned.UNSIGNED;
            d7388.Bitcount = 3;
            // Offset 25 is 23 + 2. The 3 bits cover bits 25 to 27, with mask 0x0E000000.
            d7388.Bitoffset = 25;
            d7388.Min = 0;
            d7388.Max = 7;
            d7388.Scaling = 0;
            d7388.Multiplier = 0;
            d7388.ACL = EAccessControls.READ_WRITE;
            d7388.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7388.ConvertFunctionToFW = null;
            d7388.ConvertFunctionToPC = null;
            d7388.TextEnglish = "upperTriggerTime";
            d7388.TextGerman = "upperTriggerTime";
            d7388.GroupNameEnglish = "";
            d7388.GroupNameGerman = "";
            d7388.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            d7388.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Time-based hardware-filtering for MON input signal.  Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample.  Time 7 -> 128 samples.)";
            d7388.PCOrder = 188;
            d7388.InputControl = EInputControl.TEXTBOX;
            d7388.ComboboxElements = new List<Enum>() { };
            d7388.Unit = "";
            d7388.NumericPrecision = 0;
            // Default 0 means a single sample above the threshold, since 1 << 0 = 1.
            d7388.DefaultValue = 0;

            s7388.Add(sortOrder7388, d7388);
            SortedList<int, SParameterDefinition> s7389 = s7381;
            int sortOrder7389 = 189;  

            SParameterDefinition d7389 = new SParameterDefinition();
            d7389.ParameterID = 7234;
            d7389.Description = "upperHysteresis";
            d7389.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7389.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7389.ParameterList = null;
            d7389.SignedEn = ESigned.UNSIGNED;
            d7389.Bitcount = 2;
            // Offset 28 is 25 + 3. The mask is 0x30000000.
            d7389.Bitoffset = 28;
            d7389.Min = 0;
            d7389.Max = 3;
            d7389.Scaling = 0;
            d7389.Multiplier = 0;
            d7389.ACL = EAccessControls.READ_WRITE;
            d7389.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7389.ConvertFunctionToFW = null;
            d7389.ConvertFunctionToPC = null;
            d7389.TextEnglish = "upperHysteresis";
            d7389.TextGerman = "upperHysteresis";
            d7389.GroupNameEnglish = "";
            d7389.GroupNameGerman = "";
            d7389.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
            d7389.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Hysteresis for hardware-filtering of MON input signal, upper threshold";
            d7389.PCOrder = 189;
            d7389.InputControl = EInputControl.COMBOBOX;
            d7389.ComboboxElements = new List<Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
            d7389.EnableComboboxValueInput = false;
            d7389.Unit = "";
            d7389.NumericPrecision = 0;
            d7389.DefaultValue = 1;

            s7389.Add(sortOrder7389, d7389);
            SortedList<int, SParameterDefinition> s7390 = s7381;
            int sortOrder7390 = 190;  

            SParameterDefinition d7390 = new SParameterDefinition();
            d7390.ParameterID = 7235;
            d7390.Description = "measurementMode";
            d7390.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7390.ParameterTypeEn = EFWParameterType.BITELEMENT;
            d7390.ParameterList = null;
            d7390.SignedEn = ESigned.UNSIGNED;
            d7390.Bitcount = 2;
            // Offset 30 is 28 + 2. The mode takes bits 30 and 31, with mask 0xC0000000, and OR-ing
            // all ten child masks gives 0xFFFFFFFF with no overlap.
            d7390.Bitoffset = 30;
            d7390.Min = 0;
            // The 2-bit field could hold 3, but Max is 2, matching the three listed modes.
            d7390.Max = 2;
            d7390.Scaling = 0;
            d7390.Multiplier = 0;
            d7390.ACL = EAccessControls.READ_WRITE;
            d7390.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7390.ConvertFunctionToFW = null;
            d7390.ConvertFunctionToPC = null;
            d7390.TextEnglish = "measurementMode";
            d7390.TextGerman = "measurementMode";
            d7390.GroupNameEnglish = "";
            d7390.GroupNameGerman = "";
            d7390.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
            d7390.HelpTextGerman = @"Hardware configuration for ADC2 Channel 4 (MON input = signal VDC).  Measurement mode selection for MON input signal";
            d7390.PCOrder = 190;
            d7390.InputControl = EInputControl.COMBOBOX;
            d7390.ComboboxElements = new List<Enum>() { EMeasurementMode.UPPER_LOWER_VOLT_LMT, EMeasurementMode.LOWER_VOLT_LIMIT, EMeasurementMode.UPPER_VOLT_LIMIT };
            d7390.EnableComboboxValueInput = false;
            d7390.Unit = "";
            d7390.NumericPrecision = 0;
            // Default 0 is a raw mode value within the bounds 0 to 2.
            d7390.DefaultValue = 0;

            // Key 190 makes the mode the tenth and last child of 7225.
            s7390.Add(sortOrder7390, d7390);

            // This attaches the ten children to 7225.
            d7380.ParameterList = s7381;

            d7380.SignedEn = ESigned.UNSIGNED;
            // The width must equal the 32 bits spanned by the children.
            d7380.Bitcount = 32;
            d7380.Bitoffset = 0;
            d7380.Min = 0;
            d7380.Max = 0;
            d7380.Scaling = 0;
            d7380.Multiplier = 0;
            d7380.ACL = EAccessControls.READ_WRITE;
            d7380.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7380.ConvertFunctionToFW = null;
            d7380.ConvertFunctionToPC = null;
            d7380.TextEnglish = "";
            d7380.TextGerman = "";
            d7380.GroupNameEnglish = "";
            d7380.GroupNameGerman = "";
            // PCOrder 180 equals sortOrder7380 and comes before the child orders 181 to 190.
            d7380.PCOrder = 180;
            d7380.InputControl = EInputControl.TEXTBOX;
            d7380.ComboboxElements = new List<Enum>() { };
            d7380.Unit = "";
            d7380.NumericPrecision = 0;
            d7380.DefaultValue = 0;

            // Key 180. In key order the running total is 108 bytes before this 32-bit word, a
            // multiple of 4, and 112 after it.
            s7380.Add(sortOrder7380, d7380);

            // -------------------------------------------------------------
            // This is the definition for parameter 7220 

            SParameterDefinition d7320 = new SParameterDefinition();
            // The upper supply limit is a 16-bit unsigned value in volts, bounded 0 to 100, with
            // the scale delegates attached.
            d7320.ParameterID = 7220;
            d7320.Description = "upperVsLimit";
            d7320.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7320.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7320.ParameterList = null;
            d7320.SignedEn = ESigned.UNSIGNED;
            d7320.Bitcount = 16;
            d7320.Bitoffset = 0;
            d7320.Min = 0;
            d7320.Max = 100;
            // Scaling -10 with Max 100 applies to this 16-bit unsigned value in volts.
            d7320.Scaling = -10;
            d7320.Multiplier = 0;
            d7320.ACL = EAccessControls.READ_WRITE;
            d7320.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7320.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7320.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7320.TextEnglish = "Upper VS Limit";
            d7320.TextGerman = "Upper VS Limit";
            d7320.GroupNameEnglish = "";
            d7320.GroupNameGerman = "";
            d7320.HelpTextEnglish = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
            d7320.HelpTextGerman = @"Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
            d7320.PCOrder = 200;
            d7320.InputControl = EInputControl.TEXTBOX;
            d7320.ComboboxElements = new List<Enum>() { };
            d7320.EnableComboboxValueInput = false;
            d7320.Unit = "V";
            d7320.NumericPrecision = 0;
            // The default upper limit of 29 V is above the lower limit of 14 V below. Nothing here
            // enforces that order.
            d7320.DefaultValue = 29;

            // Key 200. The running total goes from 112 to 114.
            work.Add(200, d7320);

            // -------------------------------------------------------------
            // This is the definition for parameter 7221 

            SParameterDefinition d7321 = new SParameterDefinition();
            d7321.ParameterID = 7221;
            d7321.Description = "lowerVsLimit";
            d7321.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7321.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7321.ParameterList = null;
            d7321.SignedEn = ESigned.UNSIGNED;
            d7321.Bitcount = 16;
            d7321.Bitoffset = 0;
            d7321.Min = 0;
            d7321.Max = 100;
            d7321.Scaling = -10;
            d7321.Multiplier = 0;
            d7321.ACL = EAccessControls.READ_WRITE;
            d7321.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7321.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7321.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7321.TextEnglish = "Lower VS Limit";
            d7321.TextGerman = "Lower VS Limit";
            d7321.GroupNameEnglish = "";
            d7321.GroupNameGerman = "";
            d7321.HelpTextEnglish = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
            d7321.HelpTextGerman = @"Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
            d7321.PCOrder = 201;
            d7321.InputControl = EInputControl.TEXTBOX;
            d7321.ComboboxElements = new List<Enum>() { };
            d7321.EnableComboboxValueInput = false;
            d7321.Unit = "V";
            d7321.NumericPrecision = 0;
            // The default 14 V lies inside the bounds 0 to 100.
            d7321.DefaultValue = 14;

            // Key 201. The running total goes from 114 to 116.
            work.Add(201, d7321);

            // -------------------------------------------------------------
            // This is the definition for parameter 7222 

            SParameterDefinition d7322 = new SParameterDefinition();
            d7322.ParameterID = 7222;
            d7322.Description = "bootErrorDetectionTimeout";
            d7322.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7322.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7322.ParameterList = null;
            d7322.SignedEn = ESigned.UNSIGNED;
            d7322.Bitcount = 16;
            d7322.Bitoffset = 0;
            d7322.Min = 0;
            // The limit of 10000 ms fits the 16-bit field.
            d7322.Max = 10000;
            d7322.Scaling = 0;
            d7322.Multiplier = 0;
            d7322.ACL = EAccessControls.READ_WRITE;
            d7322.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7322.ConvertFunctionToFW = null;
            d7322.ConvertFunctionToPC = null;
            d7322.TextEnglish = "Boot Error Detection Time";
            d7322.TextGerman = "Boot Error Detection Time";
            d7322.GroupNameEnglish = "";
            d7322.GroupNameGerman = "";
            d7322.HelpTextEnglish = @"Bootup blanking time for settings errors in measurements involving voltage.";
            d7322.HelpTextGerman = @"Bootup blanking time for settings errors in measurements involving voltage.";
            d7322.PCOrder = 202;
            d7322.InputControl = EInputControl.TEXTBOX;
            d7322.ComboboxElements = new List<Enum>() { };
            d7322.EnableComboboxValueInput = false;
            d7322.Unit = "ms";
            d7322.NumericPrecision = 0;
            // The default 5000 ms is half of the 10000 bound.
            d7322.DefaultValue = 5000;

            // Key 202. The running total goes from 116 to 118.
            work.Add(202, d7322);

            // -------------------------------------------------------------
            // This is the definition for parameter 7223 

            SParameterDefinition d7323 = new SParameterDefinition();
            d7323.ParameterID = 7223;
            d7323.Description = "lockInAmpMaxAmplitude";
            d7323.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7323.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7323.ParameterList = null;
            d7323.SignedEn = ESigned.UNSIGNED;
            d7323.Bitcount = 8;
            d7323.Bitoffset = 0;
            d7323.Min = 0;
            // The bound is 100, matching the "%" unit set below.
            d7323.Max = 100;
            d7323.Scaling = 0;
            d7323.Multiplier = 0;
            d7323.ACL = EAccessControls.READ_WRITE;
            d7323.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7323.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7323.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7323.TextEnglish = "lockInAmpMaxAmplitude";
            d7323.TextGerman = "lockInAmpMaxAmplitude";
            d7323.GroupNameEnglish = "";
            d7323.GroupNameGerman = "";
            d7323.HelpTextEnglish = @"Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.";
            d7323.HelpTextGerman = @"Percentage of maximum amplitude of lockin amplififer value as limit for strain gauge disconnected fault triggering.";
            d7323.PCOrder = 203;
            d7323.InputControl = EInputControl.TEXTBOX;
            d7323.ComboboxElements = new List<Enum>() { };
            d7323.EnableComboboxValueInput = false;
            d7323.Unit = "%";
            d7323.NumericPrecision = 0;
            // The default 14 % lies inside the bounds 0 to 100.
            d7323.DefaultValue = 14;

            // Key 203. The running total goes from 118 to 119.
            work.Add(203, d7323);

            // -------------------------------------------------------------
            // This is the definition for parameter 7224 

            SParameterDefinition d7324 = new SParameterDefinition();
            // This padding moves the running total from 119 to 120, so the three signed 16-bit
            // polynomial terms start on an even byte.
            d7324.ParameterID = 7224;
            d7324.Description = "Unused/Padding";
            d7324.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7324.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7324.ParameterList = null;
            d7324.SignedEn = ESigned.UNSIGNED;
            d7324.Bitcount = 8;
            d7324.Bitoffset = 0;
            d7324.Min = 0;
            d7324.Max = 0;
            d7324.Scaling = 0;
            d7324.Multiplier = 0;
            d7324.ACL = EAccessControls.READ_WRITE;
            d7324.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7324.ConvertFunctionToFW = null;
            d7324.ConvertFunctionToPC = null;
            d7324.TextEnglish = "Unused/Padding";
            d7324.TextGerman = "Unused/Padding";
            d7324.GroupNameEnglish = "";
            d7324.GroupNameGerman = "";
            d7324.PCOrder = 204;
            d7324.InputControl = EInputControl.TEXTBOX;
            d7324.ComboboxElements = new List<Enum>() { };
            d7324.Unit = "";
            d7324.NumericPrecision = 0;
            d7324.DefaultValue = 0;

            // Key 204. The running total reaches 120.
            work.Add(204, d7324);

            // -------------------------------------------------------------
            // This is the definition for parameter 7248 

            SParameterDefinition d7348 = new SParameterDefinition();
            // The quadratic term is the first of three signed 16-bit polynomial entries, keys 205
            // to 207.
            d7348.ParameterID = 7248;
            d7348.Description = "lockInAmpQuadraticCoefficient";
            d7348.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7348.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7348.ParameterList = null;
            d7348.SignedEn = ESigned.SIGNED;
            d7348.Bitcount = 16;
            d7348.Bitoffset = 0;
            // Signed, with symmetric limits of ±0.0015 and Scaling -15. The help text says 0 falls
            // back to a linear polynomial.
            d7348.Min = -0.0015M;
            d7348.Max = 0.0015M;
            d7348.Scaling = -15;
            d7348.Multiplier = 0;
            d7348.ACL = EAccessControls.READ_WRITE;
            d7348.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7348.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7348.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7348.TextEnglish = "lockInAmpQuadraticCoefficient";
            d7348.TextGerman = "lockInAmpQuadraticCoefficient";
            d7348.GroupNameEnglish = "";
            d7348.GroupNameGerman = "";
            d7348.HelpTextEnglish = @"Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
            d7348.HelpTextGerman = @"Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
            d7348.PCOrder = 205;
            d7348.InputControl = EInputControl.TEXTBOX;
            d7348.ComboboxElements = new List<Enum>() { };
            d7348.EnableComboboxValueInput = false;
            d7348.Unit = "";
            d7348.NumericPrecision = 4;
            // Default 0 picks the linear case that the help text describes.
            d7348.DefaultValue = 0;

            // Key 205. The running total goes from 120 to 122.
            work.Add(205, d7348);

            // -------------------------------------------------------------
            // This is the definition for parameter 7249 

            SParameterDefinition d7349 = new SParameterDefinition();
            d7349.ParameterID = 7249;
            d7349.Description = "lockInAmpLinearCoefficient";
            d7349.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7349.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7349.ParameterList = null;
            d7349.SignedEn = ESigned.SIGNED;
            d7349.Bitcount = 16;
            d7349.Bitoffset = 0;
            // Limits are ±7 with Scaling -12. The help text says 1.0 passes the raw values
            // through, which matches the default of 1.
            d7349.Min = -7;
            d7349.Max = 7;
            d7349.Scaling = -12;
            d7349.Multiplier = 0;
            d7349.ACL = EAccessControls.READ_WRITE;
            d7349.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7349.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7349.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7349.TextEnglish = "lockInAmpLinearCoefficient";
            d7349.TextGerman = "lockInAmpLinearCoefficient";
            d7349.GroupNameEnglish = "";
            d7349.GroupNameGerman = "";
            d7349.HelpTextEnglish = @"Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
            d7349.HelpTextGerman = @"Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
            d7349.PCOrder = 206;
            d7349.InputControl = EInputControl.TEXTBOX;
            d7349.ComboboxElements = new List<Enum>() { };
            d7349.EnableComboboxValueInput = false;
            d7349.Unit = "";
            d7349.NumericPrecision = 4;
            d7349.DefaultValue = 1;

            // Key 206. The running total goes from 122 to 124.
            work.Add(206, d7349);

            // -------------------------------------------------------------
            // This is the definition for parameter 7250 

            SParameterDefinition d7350 = new SParameterDefinition();
            // The local d7350 holds ID 7250, the last entry in the table of contents.
            d7350.ParameterID = 7250;
            d7350.Description = "lockInAmpConstant";
            d7350.ParamClassificationEn = EParameterClassification.PARAMETER;
            d7350.ParameterTypeEn = EFWParameterType.PARAMETER;
            d7350.ParameterList = null;
            d7350.SignedEn = ESigned.SIGNED;
            d7350.Bitcount = 16;
            d7350.Bitoffset = 0;
            // This is signed 16-bit with Min and Max both 0, so no explicit limit is set for the
            // constant term.
            d7350.Min = 0;
            d7350.Max = 0;
            d7350.Scaling = 0;
            d7350.Multiplier = 0;
            d7350.ACL = EAccessControls.READ_WRITE;
            d7350.CustomerVisibility = EAccessControls.NO_ACCESS;
            d7350.ConvertFunctionToFW = new dConvertToFWDelegate(ScaleToFWFunction);
            d7350.ConvertFunctionToPC = new dConvertToPCDelegate(ScaleToPCFunction);
            d7350.TextEnglish = "lockInAmpConstant";
            d7350.TextGerman = "lockInAmpConstant";
            d7350.GroupNameEnglish = "";
            d7350.GroupNameGerman = "";
            d7350.HelpTextEnglish = @"Constant term for quadratic polynomial calculation.";
            d7350.HelpTextGerman = @"Constant term for quadratic polynomial calculation.";
            d7350.PCOrder = 207;
            d7350.InputControl = EInputControl.TEXTBOX;
            d7350.ComboboxElements = new List<Enum>() { };
            d7350.EnableComboboxValueInput = false;
            d7350.Unit = "";
            d7350.NumericPrecision = 4;
            // Default 0 adds no constant. With the defaults 0, 1 and 0, the polynomial 0·x² + 1·x
            // + 0 returns the raw value x unchanged.
            d7350.DefaultValue = 0;

            // Key 207 is the largest key. With it the top-level table holds 68 entries, whose
            // widths add up to 126 bytes in key order.
            work.Add(207, d7350);

            // Only top-level entries are scanned. 7192 and 7194 are both top-level, so their empty
            // combobox lists created above get filled here.
            foreach (KeyValuePair<int, SParameterDefinition> pair in work)
            {
                // Both current selectors get the same full enum list. Running this loop twice on
                // the same table would add the values twice, but each build creates fresh lists.
                if (pair.Value.ParameterID == 7192 || pair.Value.ParameterID == 7194)
                {
                    // Enum.GetValues returns the values in ascending order of their numeric value,
                    // so the combobox follows that order.
                    pair.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrent)).Cast<Enum>().ToList());
                }
            }

            #region CALCULATION_BASES_100
            //7192 ==> bdrvChargeCurrent_bdrvIchargeTrimSelector
            lstBaseParameterFWCalc.AddRange(new int[] { 7192 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            //7194 ==> bdrvDischargeCurrent_bdrvIdischargeTrimSelector
            lstBaseParameterFWCalc.AddRange(new int[] { 7194 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            #endregion

            #region CONFORMANCE_CHECK_100

            //7158==>csaGain
            //7161==>shuntValueCalibration
            //7163==>factorIDc_denominator
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7163 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            //7158==>csaGain
            //7161==>shuntValueCalibration
            //7166==>factor_denominator
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7166 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            //7158==>csaGain
            //7161==>shuntValueCalibration
            //7169==>factor1_denominator
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7169 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            //7158==>csaGain
            //7161==>shuntValueCalibration
            //7172==>factor2_denominator
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7172 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            //7161==>shuntValueCalibration
            lstBaseParameterFWCalc.AddRange(new int[] { 7161 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            #endregion

            //removing duplicate table entries
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();

            // This runs after every entry, including the children, has been created, so the limit
            // pass sees the complete table. Both stored copies below are made from its result.
            work = SetMinMaxDataTypeLimits(work, true);

            // Removing an existing entry first makes a rebuild replace the table instead of
            // throwing in Add.
            if (oParameterSetDefinitionsDict.ContainsKey(cVersion))
            {
                // Removing the earlier flat structure for 1.3 lets the Add below succeed when the
                // build runs again.
                oParameterSetDefinitionsDict.Remove(cVersion);
            }

            // The flat form is derived from the same table that is stored next, so the two views
            // of this version stay consistent.
            oParameterSetDefinitionsDict.Add(cVersion, this.GetFlatParameterStructure(work, cVersion));

            // This is the same replace-on-rebuild guard, for the hierarchical table.
            if (oParameterSetDefinitions.ContainsKey(cVersion))
            {
                // Removing the earlier tree for 1.3 lets the Add below succeed when the build runs
                // again.
                oParameterSetDefinitions.Remove(cVersion);
            }

            // The stored table is the tree form, with complex entries holding their bit-element
            // children.
            oParameterSetDefinitions.Add(cVersion, work);

            #region PARAMETER_BASE_FOR_FW_CALCULATION
            // This replaces any earlier list, so the calculation bases always come from the latest
            // build. After the Distinct call the list order is 7192, 7194, 7158, 7161, 7163, 7166,
            // 7169, 7172.
            if (ParameterBaseFWCalculation.ContainsKey(cVersion)) ParameterBaseFWCalculation.Remove(cVersion);
            // This is stored by reference. Later changes to the list would be visible through this
            // dictionary.
            ParameterBaseFWCalculation.Add(cVersion, lstBaseParameterFWCalc);
            #endregion
        }
    }
}
