/*
 * Builds the parameter definitions for one firmware parameter image and returns them in a
 * SortedList keyed by display order. Each definition is created fresh, filled field by field and
 * added under a key equal to its PCOrder. Entries of type COMPLEX first collect BITELEMENT
 * children in their own SortedList; that list becomes the parent's ParameterList, and the
 * children's bit fields exactly fill the parent's width. ParameterID values are fixed offsets from
 * the caller's starting ID, so ID order and list order are unrelated.
 */
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.FlashTool.DataTypes;
using System;
using System.Collections.Generic;
using System.Linq;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        /// <summary>
        /// Create Parameter Definitions for 0x200 Firmware Parameter Image (DM Dynamic Motion)- Ticket OWNER_LIN_233
        /// </summary>
        /// <param name="iParameterID">Starting Parameter ID for index increase of sub parameter</param>
        /// <returns>List of Mapped Parameters for 0x200 firmware Image</returns>
        private SortedList<int, SParameterDefinition>
            GetParameter_DMDinline200(int iParameterID, out List<int> lstBaseParameterFWCalc)
        {
            // The out list is assigned first because C# requires every out parameter to be
            // definitely assigned before the method returns. The method then adds 48 top-level
            // definitions in source order. Because lstParameter is a SortedList, callers enumerate
            // them by ascending key (0, 10, 11, 12, 16, …, 211), not in the order the Add calls
            // appear.
            lstBaseParameterFWCalc = new List<int>();
            // Keys are display positions, and each key equals the PCOrder of the entry stored
            // under it. SortedList.Add throws ArgumentException on a duplicate key, so a new entry
            // needs an unused key. Top-level keys run from 0 to 211 with gaps. Keys 1 to 8 are
            // free at this level because the identity struct uses them only inside its own child
            // list.
            SortedList<int, SParameterDefinition> lstParameter = new SortedList<int, SParameterDefinition>();
            // iCnt is never changed, so it is always 0. It serves only as the key of the first
            // entry, which matches that entry's PCOrder of 0.
            int iCnt = 0;

            // 000 app_firmware_identity          Firmware Identification APP  (applicationHeader) COMPLEX
            SParameterDefinition tempParameter = new SParameterDefinition();
            // The root composite takes the starting ID itself. Its first four children take +1 to
            // +4, and every other definition takes a hand-chosen offset up to +189. Each offset is
            // used once in this method, so the IDs stay distinct within the image.
            tempParameter.ParameterID = iParameterID;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "app_firmware_identity";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            // A COMPLEX entry describes one stored word split into BITELEMENT children. Here the
            // word is 32 bits (Bitcount is set further down), and the children tile it exactly:
            // widths 4+12+8+4+1+1+1+1 = 32 at offsets 0, 4, 16, 24, 28, 29, 30 and 31.
            tempParameter.ParameterTypeEn = EFWParameterType.COMPLEX;

            //Structure: productVariant
            SortedList<int, SParameterDefinition> newStruct = new SortedList<int, SParameterDefinition>();
            // SubIndex starts at 1 so the children's display positions follow the parent's PCOrder
            // of 0. Every Add below uses SubIndex++, so the current value becomes the key and the
            // counter then moves on by one.
            int SubIndex = 1;
            // A new instance is created for every child, so reusing the structParameter variable
            // never changes a child that is already stored.
            SParameterDefinition structParameter = new SParameterDefinition();
            // Trace: SubIndex is 1, so this child's ID is iParameterID+1. The next three children
            // get +2, +3 and +4. The four flag children later break this pattern and use fixed IDs
            // +151 to +154.
            structParameter.ParameterID = iParameterID + SubIndex;
            structParameter.Responsibility = "IE";
            structParameter.Description = "productVariant";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            // A BITELEMENT occupies Bitcount bits starting at Bitoffset inside the parent word.
            // Here that is 4 bits at offset 0, which is bits 0 to 3 and holds values 0 to 15.
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 4;
            structParameter.Bitoffset = 0;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No conversion delegates are set, so the identity fields have no conversion step.
            // Entries further down that need one set ConvertFunctionToFW and ConvertFunctionToPC
            // together.
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Product Variant";
            structParameter.TextGerman = "Product Variant";
            structParameter.HelpTextEnglish = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            structParameter.HelpTextGerman = "Defines the variant of the actuator. This is used next to others to accept or decline a user parameter file later.";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            // PCOrder is taken from the same SubIndex value that becomes this child's key, so
            // display order and sorted position agree (both are 1 here).
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.COMBOBOX;
            // This combobox offers a single enum option. EnableComboboxValueInput is set true on
            // all four identity comboboxes, whereas the csaGain and filter comboboxes further down
            // set it false.
            structParameter.ComboboxElements = new List<System.Enum>() { EInternalProductVariant_DynamicMotionInline.STANDARD };
            structParameter.EnableComboboxValueInput = true;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Post-increment: this child is stored under key 1, and SubIndex becomes 2 for the
            // next child.
            newStruct.Add(SubIndex++, structParameter);

            //Structure: productType
            structParameter = new SParameterDefinition();
            // SubIndex is now 2, so this child's ID is iParameterID+2 and its key is 2.
            structParameter.ParameterID = iParameterID + SubIndex;
            structParameter.Responsibility = "IE";
            structParameter.Description = "productType";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            // 12 bits at offset 4 cover bits 4 to 15 and hold values 0 to 4095. The field starts
            // right after productVariant's four bits, so the two fields neither overlap nor leave
            // a gap.
            structParameter.Bitcount = 12;
            structParameter.Bitoffset = 4;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Product Type";
            structParameter.TextGerman = "Product Type";
            structParameter.HelpTextEnglish = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            structParameter.HelpTextGerman = "Defines the type of the actuator. This is used next to others to accept or decline a user parameter file later.";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.COMBOBOX;
            // Four product-type options are listed. EnableComboboxValueInput on the next line is
            // again true, as for the other identity fields.
            structParameter.ComboboxElements = new List<System.Enum>() { EInternalProductType.UNKNOWN, EInternalProductType.DM_INLINE_GENERIC, EInternalProductType.DM_INLINE_SINGLESTAGE, EInternalProductType.DM_INLINE_DUALSTAGE };
            structParameter.EnableComboboxValueInput = true;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            // The default of 17 lies inside the 12-bit range 0 to 4095 of this field.
            structParameter.DefaultValue = 17;
            // Stored under key 2, after which SubIndex becomes 3.
            newStruct.Add(SubIndex++, structParameter);

            // Third identity child. SubIndex is 3, so its ID is iParameterID+3 and its key is 3.
            structParameter = new SParameterDefinition();
            structParameter.ParameterID = iParameterID + SubIndex;
            structParameter.Responsibility = "IE";
            structParameter.Description = "firmwareType";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            // 8 bits at offset 16 cover bits 16 to 23, directly after productType's bits 4 to 15,
            // and hold values 0 to 255.
            structParameter.Bitcount = 8;
            structParameter.Bitoffset = 16;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Firmware Type";
            structParameter.TextGerman = "Firmware Type";
            structParameter.HelpTextEnglish = "Firmware Type";
            structParameter.HelpTextGerman = "Firmware Type";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.COMBOBOX;
            // Six platform options are offered. The default set further down must be one of the
            // values the 8-bit field can hold.
            structParameter.ComboboxElements = new List<System.Enum>() { EFWPlatformType.UNKNOWN, EFWPlatformType.OFFICE_PLATFORM, EFWPlatformType.OFFICE_MODULEKIT, EFWPlatformType.HOME_CARE_PLATFORM, EFWPlatformType.HOME_MODULEKIT, EFWPlatformType.HANDSET_PLATFORM };
            structParameter.EnableComboboxValueInput = true;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 2;
            // Stored under key 3, after which SubIndex becomes 4.
            newStruct.Add(SubIndex++, structParameter);

            // Fourth identity child, with ID iParameterID+4 and key 4.
            structParameter = new SParameterDefinition();
            structParameter.ParameterID = iParameterID + SubIndex;
            structParameter.Responsibility = "IE";
            structParameter.Description = "productLine";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            // 4 bits at offset 24 cover bits 24 to 27, values 0 to 15. Only bits 28 to 31 then
            // remain for the four single-bit flags.
            structParameter.Bitcount = 4;
            structParameter.Bitoffset = 24;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Product Line";
            structParameter.TextGerman = "Product Line";
            structParameter.HelpTextEnglish = "Product Line";
            structParameter.HelpTextGerman = "Product Line";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.COMBOBOX;
            // Four product-line options fit easily in the 4-bit field.
            structParameter.ComboboxElements = new List<System.Enum>() { EProductLine.UNKNOWN, EProductLine.OFFICE, EProductLine.HOME_CARE, EProductLine.HANDSET };
            structParameter.EnableComboboxValueInput = true;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 1;
            // Stored under key 4, after which SubIndex becomes 5.
            newStruct.Add(SubIndex++, structParameter);

            structParameter = new SParameterDefinition();
            // From here the ID no longer follows SubIndex: it is fixed at +151. The key and
            // PCOrder still use SubIndex, which is 5 here.
            structParameter.ParameterID = iParameterID + 151;
            structParameter.Responsibility = "IE";
            structParameter.Description = "productVariantApplicable";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            // Each applicable flag takes one bit. This flag sits at bit 28, and the following
            // three take bits 29, 30 and 31, completing the 32-bit word.
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 28;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;

            structParameter.TextEnglish = "productVariantApplicable";
            structParameter.TextGerman = "productVariantApplicable";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            structParameter.HelpTextGerman = "Field productVariant is applicable (may be evaluated / used in consistency checks)";
            // PCOrder 5 equals the key used in the Add call below, keeping the flags in display
            // order right after productLine.
            structParameter.PCOrder = SubIndex;
            // A single-bit field is shown as a checkbox, so its ComboboxElements list stays empty.
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Stored under key 5, after which SubIndex becomes 6.
            newStruct.Add(SubIndex++, structParameter);

            structParameter = new SParameterDefinition();
            // Second flag: fixed ID +152, bit 29, key and PCOrder 6.
            structParameter.ParameterID = iParameterID + 152;
            structParameter.Responsibility = "IE";
            structParameter.Description = "productTypeApplicable";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 29;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "productTypeApplicable";
            structParameter.TextGerman = "productTypeApplicable";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Field productType is applicable (may be evaluated / used in consistency checks).";
            structParameter.HelpTextGerman = "Field productType is applicable (may be evaluated / used in consistency checks).";
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Stored under key 6, after which SubIndex becomes 7.
            newStruct.Add(SubIndex++, structParameter);

            structParameter = new SParameterDefinition();
            // Third flag: fixed ID +153, bit 30, key and PCOrder 7.
            structParameter.ParameterID = iParameterID + 153;
            structParameter.Responsibility = "IE";
            structParameter.Description = "firmwareTypeApplicable";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 30;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "firmwareTypeApplicable";
            structParameter.TextGerman = "firmwareTypeApplicable";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            structParameter.HelpTextGerman = "Field firmwareType is applicable (may be evaluated / used in consistency checks).";
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Stored under key 7, after which SubIndex becomes 8.
            newStruct.Add(SubIndex++, structParameter);

            structParameter = new SParameterDefinition();
            // Last flag: fixed ID +154, key and PCOrder 8.
            structParameter.ParameterID = iParameterID + 154;
            structParameter.Responsibility = "IE";
            structParameter.Description = "productLineApplicable";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            // Offset 31 is the highest bit of the parent's 32-bit word, so this child fills the
            // word. Any further child would need the parent's Bitcount widened.
            structParameter.Bitoffset = 31;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "productLineApplicable";
            structParameter.TextGerman = "productLineApplicable";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            structParameter.HelpTextGerman = "Field productLine is applicable (may be evaluated / used in consistency checks).";
            structParameter.PCOrder = SubIndex;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Stored under key 8. The identity struct now holds eight children under keys 1 to 8.
            newStruct.Add(SubIndex++, structParameter);

            // The parent takes ownership of the filled child list. newStruct is later reassigned
            // to a fresh SortedList, not cleared, so this list is never shared with another
            // parent.
            tempParameter.ParameterList = newStruct;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // The width of 32 equals the sum of the children's widths, so every bit of the word
            // belongs to exactly one child.
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "";
            tempParameter.TextGerman = "";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            // PCOrder 0 matches key iCnt, which places the identity block first. Its children
            // follow at positions 1 to 8.
            tempParameter.PCOrder = 0;
            // The container uses a plain textbox control, while its children each set their own
            // combobox or checkbox.
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Every field is filled before Add, so the stored entry is complete whether the list
            // holds a reference or a copy of SParameterDefinition.
            lstParameter.Add(iCnt, tempParameter);


            // 004  serial                        Device-specific serial number(used as device MAC address in CAN or similar uses) PARAMETER
            tempParameter = new SParameterDefinition();
            // The ID offset (+6) and the key (10) are chosen separately; no ID is derived from its
            // list position.
            tempParameter.ParameterID = iParameterID + 6;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "serial";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // An unsigned 32-bit field holds 0 to 4294967295, which covers any serial number
            // stored in one word.
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Serial";
            tempParameter.TextGerman = "Serial";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            tempParameter.HelpTextGerman = @"Device-specific serial number. This is used in the sense of a MAC address or similar unique numbers. 
                                            It may be left unused (zero) in case the firmware supports another means of unique identification
                                            (such as falling back on a hardware-supplied device unique ID).";
            // PCOrder 10 leaves position 9 unused and comes after the identity children at 1 to 8.
            tempParameter.PCOrder = 10;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 10 must stay unique among the top-level keys, or SortedList.Add throws.
            lstParameter.Add(10, tempParameter);

            // 005  hardwareRevision              Semi-product revision (PCB) PARAMETER
            tempParameter = new SParameterDefinition();
            // The ID offset +73 is unrelated to the neighbouring offsets +6 and +7. Each offset is
            // simply hand-assigned.
            tempParameter.ParameterID = iParameterID + 73;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "hardwareRevision";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // An 8-bit unsigned revision holds 0 to 255. The default of 2 is set further down.
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Hardware Revision";
            tempParameter.TextGerman = "Hardware Revision";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextGerman = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            tempParameter.HelpTextEnglish = @"The actual PCB (semi-product) revision of the MCD2. This value may be interpreted by firmware version that support different hardware revisions that require different treatment.
                                            If the actual hardware revision is newer than the //newest known hardware revision// indicated by #CFG_HW_REV_MCD2 or the application-header, the default behavior of the firmware 
                                            is to treat it the same as the newest known hardware revision. (In other words: the firmware can protect against known incompatibilities older hardware versions,
                                            but it will not refuse to cooperate future hardware revisions that might be compatible.)";
            tempParameter.PCOrder = 11;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 2;
            // Key 11 directly follows the serial entry's key 10.
            lstParameter.Add(11, tempParameter);

            // 007 productionInfo_0-3             Production-information (MCD-2:Order Number MSB) PARAMETER     MCD-2: 7-11
            tempParameter = new SParameterDefinition();
            // The eight production-info words use ID offsets +7, +11, …, +35 and keys 12, 16, …,
            // 40. Both step by 4, so each key is its offset plus 5 (for example, 7+5 = 12 and 35+5
            // = 40).
            tempParameter.ParameterID = iParameterID + 7;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_0-3";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            // The production-info words are the only READ-only entries in this method. Every other
            // definition here, padding included, is READ_WRITE.
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_0-3";
            tempParameter.TextGerman = "ProductionInfo_0-3";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            // Display positions step by 4 between production-info words, which matches each word
            // being 32 bits, that is 4 bytes, wide.
            tempParameter.PCOrder = 12;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 12 is the first of the production-info block.
            lstParameter.Add(12, tempParameter);

            // 011 productionInfo_4-7             Production-information (MCD-2 : OrderNumber LSB) PARAMETER     MCD-2: MSB: 12-15
            tempParameter = new SParameterDefinition();
            // Second production-info word: offset +11, key 16.
            tempParameter.ParameterID = iParameterID + 11;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_4-7";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            // Read-only, like the other production-info words.
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_4-7";
            tempParameter.TextGerman = "ProductionInfo_4-7";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.PCOrder = 16;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 16 is offset 11 plus 5.
            lstParameter.Add(16, tempParameter);

            // 015 productionInfo_8-11            Production-information (MCD-2 : ProductNumber MSB)  PARAMETER     MCD-2: LSB=16-19
            tempParameter = new SParameterDefinition();
            // Third production-info word: offset +15, key 20.
            tempParameter.ParameterID = iParameterID + 15;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_8-11";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_8-11";
            tempParameter.TextGerman = "ProductionInfo_8-11";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.PCOrder = 20;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 20 is offset 15 plus 5.
            lstParameter.Add(20, tempParameter);

            // 019 productionInfo_12-15           Production-information (MCD-2:ProductNumber LSB)   PARAMETER
            tempParameter = new SParameterDefinition();
            // Fourth production-info word: offset +19, key 24.
            tempParameter.ParameterID = iParameterID + 19;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_12-15";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_12-15";
            tempParameter.TextGerman = "ProductionInfo_12-15";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.PCOrder = 24;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 24 is offset 19 plus 5.
            lstParameter.Add(24, tempParameter);

            // 023 productionInfo_16-19           Production-information   (MCD-2:ProductionCode |                 BytePos 1 -16 )
            tempParameter = new SParameterDefinition();
            // Fifth production-info word: offset +23, key 28.
            tempParameter.ParameterID = iParameterID + 23;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_16-19";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_16-19";
            tempParameter.TextGerman = "ProductionInfo_16-19";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 28;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 28 is offset 23 plus 5.
            lstParameter.Add(28, tempParameter);

            // 027 productionInfo_20-23           Production-information   (MCD-2:ProductionLocation|Factory| BytePos 17 - 19 )
            tempParameter = new SParameterDefinition();
            // Sixth production-info word: offset +27, key 32.
            tempParameter.ParameterID = iParameterID + 27;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_20-23";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_20-23";
            tempParameter.TextGerman = "ProductionInfo_20-23";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 32;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 32 is offset 27 plus 5.
            lstParameter.Add(32, tempParameter);

            // 031 productionInfo_24-27           Production-information (MCD-2:ProductionDate | BytePos 21 -25 |yy-wk
            tempParameter = new SParameterDefinition();
            // Seventh production-info word: offset +31, key 36.
            tempParameter.ParameterID = iParameterID + 31;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_24-27";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_24-27";
            tempParameter.TextGerman = "ProductionInfo_24-27";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 36;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 36 is offset 31 plus 5.
            lstParameter.Add(36, tempParameter);

            // 035 productionInfo_28-31           Production-information (MCD-2:ProductionQuant LSB 31 | ProductionType 28,29,30)
            tempParameter = new SParameterDefinition();
            // Last production-info word: offset +35, key 40.
            tempParameter.ParameterID = iParameterID + 35;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "productionInfo_28-31";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "ProductionInfo_28-31";
            tempParameter.TextGerman = "ProductionInfo_28-31";
            tempParameter.HelpTextEnglish = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.HelpTextGerman = "Production-information. This is an unstructured byte-stream to the firmware and may not be interpreted by the firmware except for the possible use of regarding it as one large, unique number.";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 40;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 40 closes the production-info block. The padding entry follows at 41.
            lstParameter.Add(40, tempParameter);

            // 038 42 43 0E* - 0F* unused Reserved For PDFlash compatibility (430 440)
            tempParameter = new SParameterDefinition();
            // Padding entries use IDs +183 to +189, the highest offsets in the method, well away
            // from the named parameters.
            tempParameter.ParameterID = iParameterID + 183;
            // An empty Responsibility string appears only on padding entries. Every named
            // parameter has a non-empty one.
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // This padding entry reserves 8 bits. The other padding entries are 8 bits too, except
            // the 16-bit one at key 175.
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 41;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 41 sits between the production-info block (12 to 40) and the bill-of-material
            // entry (44).
            lstParameter.Add(41, tempParameter);

            // billOfMaterialRevision	| Bill Of Material(BOM) Number of Product in the format Major/Minor
            tempParameter = new SParameterDefinition();
            // Bill-of-material revision, ID offset +77 and key 44.
            tempParameter.ParameterID = iParameterID + 77;
            tempParameter.Responsibility = "IE";
            tempParameter.Description = "billOfMaterialRevision";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // The unsigned 16-bit field holds 0 to 65535.
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Bill Of Material Rev";
            tempParameter.TextGerman = "Bill Of Material Rev";
            tempParameter.HelpTextEnglish = "Bill Of Material (BOM) Number of Product";
            tempParameter.HelpTextGerman = "Bill Of Material (BOM) Number of Product";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 44;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 44 leaves 42 and 43 free before the next block starts at 90.
            lstParameter.Add(44, tempParameter);


            // 090 csaGain                        Current Sense Amplifier Gain FW_PARAMETER
            tempParameter = new SParameterDefinition();
            // Current-sense gain uses offset +58 and is one of the entries given a
            // conversion-delegate pair.
            tempParameter.ParameterID = iParameterID + 58;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "csaGain";
            // FW_PARAMETER is used only for this entry, the two current-factor numerators, and the
            // full-range composite with its two children. All other definitions are PARAMETER.
            tempParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            // The limits allow 10 to 20, the two gains listed below.
            tempParameter.Min = 10;     //Min Value to use max Option
            tempParameter.Max = 20;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // The delegates are assigned here even though Scaling is 0. In this method, whenever
            // one delegate is set the other is set too.
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Csa Gain";
            tempParameter.TextGerman = "Csa Gain";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Gain for current sense amplifier";
            tempParameter.HelpTextGerman = "Gain for current sense amplifier";
            tempParameter.PCOrder = 90;
            tempParameter.InputControl = EInputControl.COMBOBOX;
            // Value input is disabled for this combobox, whereas the identity comboboxes enable
            // it.
            tempParameter.EnableComboboxValueInput = false;
            // Both options lie within the Min 10 to Max 20 limits above, and the default of 20
            // equals Max.
            tempParameter.ComboboxElements = new List<System.Enum>() { ECSAGainValue.Gain_10, ECSAGainValue.Gain_20 };
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 20;
            // Key 90 starts the electrical block, which runs contiguously from 90 to 99.
            lstParameter.Add(90, tempParameter);

            // 091 nanoSecUnit_                   unused
            tempParameter = new SParameterDefinition();
            // Padding with ID +186 fills key 91, between the gain and the offset.
            tempParameter.ParameterID = iParameterID + 186;
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 91;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 91 keeps positions 90 to 99 contiguous.
            lstParameter.Add(91, tempParameter);

            // 092 initialOffset                  Offset Correction of Csa PARAMETER
            tempParameter = new SParameterDefinition();
            // Initial offset uses ID offset +60 and is converted through the delegates.
            tempParameter.ParameterID = iParameterID + 60;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "initialOffset";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            // A signed 16-bit raw value spans -32768 to 32767, while Min 0 and Max 100 limit the
            // value entered in percent.
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;         //Min Value to use max Option
            tempParameter.Max = 100;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Initial Offset";
            tempParameter.TextGerman = "Initial Offset";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Initial offset value of current sense amplifier.";
            tempParameter.HelpTextGerman = "Initial offset value of current sense amplifier.";
            tempParameter.PCOrder = 92;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "%";
            tempParameter.NumericPrecision = 0;
            // The default of 40 lies inside the 0 to 100 limits.
            tempParameter.DefaultValue = 40;
            // Key 92.
            lstParameter.Add(92, tempParameter);

            // 093 shuntValueCalibration          Calibration of shunt resistor value in mOhms PARAMETER
            tempParameter = new SParameterDefinition();
            // Shunt calibration uses ID +61, a negative Scaling of -12, and the conversion
            // delegates.
            tempParameter.ParameterID = iParameterID + 61;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "shuntValueCalibration";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0; //Min Value to use max Option
            tempParameter.Max = 20;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = -12;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Shunt Value Calibration";
            tempParameter.TextGerman = "Shunt Value Calibration";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "SCA shunt resistor value";
            tempParameter.HelpTextGerman = "SCA shunt resistor value";
            tempParameter.PCOrder = 93;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "mΩ";
            // NumericPrecision 5 shows five decimal places in mΩ. The default of 5 lies below Max
            // 20.
            tempParameter.NumericPrecision = 5;
            tempParameter.DefaultValue = 5;
            // Key 93.
            lstParameter.Add(93, tempParameter);

            // 094 factorIDc_numerator                    Numerator of factor for DC link current (IDc) calculation  FW_PARAMETER
            tempParameter = new SParameterDefinition();
            // The DC-link current factor is split into a numerator at +165 and a denominator at
            // +166. They are stored as adjacent keys 94 and 95.
            tempParameter.ParameterID = iParameterID + 165;
            tempParameter.Responsibility = "FW";
            tempParameter.Description = "factorIDc_numerator";
            tempParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // The 16-bit unsigned numerator holds 0 to 65535. Its default is 355.
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "FactorIDc Numerator";
            tempParameter.TextGerman = "FactorIDc Numerator";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to DC link current.";
            tempParameter.HelpTextGerman = "Numerator of factor to transform internal current measurement values to DC link current.";
            tempParameter.PCOrder = 94;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 355;
            // Key 94.
            lstParameter.Add(94, tempParameter);

            // 095 factorIDc_denominator                  Denominator of factor for DC link current (IDc) calculation PARAMETER
            tempParameter = new SParameterDefinition();
            // Per its help text the denominator is an exponent of 2. Read that way, the default 13
            // gives 2^13 = 8192, and the default numerator 355 yields a factor of 355/8192 ≈
            // 0.0433.
            tempParameter.ParameterID = iParameterID + 166;
            tempParameter.Responsibility = "FW";
            tempParameter.Description = "factorIDc_denominator";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // Only 8 bits are needed because the field stores an exponent, not the divisor itself.
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // No conversion delegates: the exponent is stored as entered.
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "FactorIDc Denominator";
            tempParameter.TextGerman = "FactorIDc Denominator";
            tempParameter.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tempParameter.HelpTextGerman = "Denominator of factor to transform internal current measurement values to DC link current. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 95;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            // The default exponent of 13 fits easily in 8 bits.
            tempParameter.DefaultValue = 13;
            // Key 95.
            lstParameter.Add(95, tempParameter);

            // 096 unused                         Padding
            tempParameter = new SParameterDefinition();
            // Padding with ID +187 fills key 96, between the two numerator/denominator pairs.
            tempParameter.ParameterID = iParameterID + 187;
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 96;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 96.
            lstParameter.Add(96, tempParameter);

            // 097 phasecurrentToCountsFactor_numerator   Numerator of factor for phase current (Iph) calculation   FW_PARAMETER
            tempParameter = new SParameterDefinition();
            // The phase-current numerator uses ID +167 and default 2000, and is paired with the
            // denominator at +168.
            tempParameter.ParameterID = iParameterID + 167;
            tempParameter.Responsibility = "FW";
            tempParameter.Description = "phasecurrentToCountsFactor_numerator";
            tempParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "PhaseCurrentToCounts Factor Numerator";
            tempParameter.TextGerman = "PhaseCurrentToCounts Factor Numerator";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            tempParameter.HelpTextGerman = "Numerator of factor to transform internal current measurement values to phase current in Ampere.";
            tempParameter.PCOrder = 97;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            // The default of 2000 fits in the 16-bit field.
            tempParameter.DefaultValue = 2000;
            // Key 97.
            lstParameter.Add(97, tempParameter);

            // 098 phasecurrentToCountsFactor_denominator Denominator of factor for phase current (Iph) calculation PARAMETER
            tempParameter = new SParameterDefinition();
            // With the power-of-two reading from its help text, the default 3 gives 2^3 = 8, so
            // the default factor is 2000/8 = 250.
            tempParameter.ParameterID = iParameterID + 168;
            tempParameter.Responsibility = "FW";
            tempParameter.Description = "phasecurrentToCountsFactor_denominator";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "PhaseCurrentToCounts Factor Denominator";
            tempParameter.TextGerman = "PhaseCurrentToCounts Factor Denominator";
            tempParameter.HelpTextEnglish = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tempParameter.HelpTextGerman = "Denominator of factor to transform internal current measurement values to phase current in Ampere. The parameter value is used as the exponent of 2, so the resulting denominator is 2^parameterValue.";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 98;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            // The default exponent is 3.
            tempParameter.DefaultValue = 3;
            // Key 98.
            lstParameter.Add(98, tempParameter);

            // 099 unused                         Padding
            tempParameter = new SParameterDefinition();
            // Padding with ID +188 fills key 99, closing the contiguous run 90 to 99.
            tempParameter.ParameterID = iParameterID + 188;
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 99;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 99.
            lstParameter.Add(99, tempParameter);

            // 106 currentSampleShift                     PARAMETER
            tempParameter = new SParameterDefinition();
            // The sample shift is one of the signed 8-bit entries and has no conversion delegates.
            tempParameter.ParameterID = iParameterID + 159;
            tempParameter.Responsibility = "FW";
            tempParameter.Description = "currentSampleShift";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            // Min -128 and Max 127 are exactly the signed 8-bit range, so every raw byte value is
            // allowed.
            tempParameter.Min = -128;
            tempParameter.Max = 127;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "currentSampleShift";
            tempParameter.TextGerman = "currentSampleShift";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            // Per the help text, one unit is one 20 MHz tick of 50 ns, so Max 127 corresponds to
            // 6.35 µs.
            tempParameter.HelpTextEnglish = "Offset for current sampling point, in 20 MHz clock ticks";
            tempParameter.HelpTextGerman = "Offset for current sampling point, in 20 MHz clock ticks";
            tempParameter.PCOrder = 106;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 106 leaves 100 to 105 free.
            lstParameter.Add(106, tempParameter);

            // 107 unused                         Padding
            tempParameter = new SParameterDefinition();
            // Padding with ID +189, the highest offset in the method, fills key 107.
            tempParameter.ParameterID = iParameterID + 189;
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 107;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 107.
            lstParameter.Add(107, tempParameter);

            // 120 bdrvChargeCurrent_bdrvIchargeTrimSelector PARAMETER
            tempParameter = new SParameterDefinition();
            // The charge-current selector uses ID +92. The related IDs interleave: +93 is its
            // full-range bit, +94 the discharge selector, +95 the discharge full-range bit.
            tempParameter.ParameterID = iParameterID + 92;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "bdrvChargeCurrent_bdrvIchargeTrimSelector";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            // With Min 0 and Max 29 the selector has 30 positions, all well inside the 8-bit
            // field.
            tempParameter.Min = 0;
            tempParameter.Max = 29;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Bridge Driver Charge Current";
            tempParameter.TextGerman = "Bridge Driver Charge Current";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            tempParameter.HelpTextGerman = "Charge current of the bridge driver. The current is determined from bdrvIchargeTrimSelector and divided by have if half range is selected (bdrvIchargeFullRange == FALSE).";
            tempParameter.PCOrder = 120;
            // The combobox has no listed elements; EnableComboboxValueEnter is set true on the
            // lines below.
            tempParameter.InputControl = EInputControl.COMBOBOX;
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.EnableComboboxValueEnter = true;
            tempParameter.DisableComboboxShowValue = true;          //No double showing not needed, done via text parser, see next line
            // The formatter turns an option's text into its bare number, for example
            // "Current_12mA" becomes "12". The unit "mA" is shown separately from Unit. The final
            // ToString on a string returns the same text.
            tempParameter.ComboboxTextFormat = (value) => { return value.Replace("Current_", "").Replace("mA", "").ToString(); };
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "mA";
            tempParameter.NumericPrecision = 0;
            // The default selector 1 is within 0 to 29.
            tempParameter.DefaultValue = 1;
            // Key 120.
            lstParameter.Add(120, tempParameter);

            // 121 bdrvDischargeCurrent_bdrvIdischargeTrimSelector PARAMETER
            tempParameter = new SParameterDefinition();
            // The discharge selector mirrors the charge selector: same limits, formatter and
            // controls, with ID +94.
            tempParameter.ParameterID = iParameterID + 94;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "bdrvDischargeCurrent_bdrvIdischargeTrimSelector";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 29;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Bridge Driver Discharge Current";
            tempParameter.TextGerman = "Bridge Driver Discharge Current";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            tempParameter.HelpTextGerman = "Discharge current of the bridge driver. The current is determined from bdrvIdischargeTrimSelector and divided by have if half range is selected (bdrvIdischargeFullRange == FALSE).";
            tempParameter.PCOrder = 121;
            tempParameter.InputControl = EInputControl.COMBOBOX;
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.EnableComboboxValueEnter = true;
            tempParameter.DisableComboboxShowValue = true;
            // This is the same formatter as for the charge selector, so both comboboxes show plain
            // numbers.
            tempParameter.ComboboxTextFormat = (value) => { return value.Replace("Current_", "").Replace("mA", "").ToString(); };
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "mA";
            tempParameter.NumericPrecision = 0;
            // The default selector 18 is within 0 to 29.
            tempParameter.DefaultValue = 18;
            // Key 121.
            lstParameter.Add(121, tempParameter);

            // 124 bdrvIchargeDischargeFullRange   PARAMETER
            tempParameter = new SParameterDefinition();
            // The composite with ID +162 packs the charge and discharge full-range bits into one
            // byte.
            tempParameter.ParameterID = iParameterID + 162;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "bdrvIchargeDischargeFullRange";

            // Both the container and its two children are FW_PARAMETER.
            tempParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A fresh list is assigned. This leaves the identity struct's children untouched and
            // keeps keys 123 and 124 from clashing with keys 1 to 8.
            newStruct = new SortedList<int, SParameterDefinition>();

            structParameter = new SParameterDefinition();
            // The charge full-range bit takes ID +93, placed between the charge selector (+92) and
            // the discharge selector (+94).
            structParameter.ParameterID = iParameterID + 93;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvChargeCurrent_bdrvIchargeFullRange";
            structParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            // A single bit at offset 0. Max 1 below limits the value to 0 or 1.
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 0;
            structParameter.Min = 0;
            structParameter.Max = 1;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            // Even this 1-bit child gets the conversion-delegate pair.
            structParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            structParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            structParameter.TextEnglish = "bdrvIchargeFullRange";
            structParameter.TextGerman = "bdrvIchargeFullRange";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            // Per the help text, the value is inverted: the default 0 selects half range, so the
            // chosen charge current is divided by 2.
            structParameter.HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            structParameter.HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            // PCOrder 123 places this child between its parent (122) and the dead-time entry
            // (125).
            structParameter.PCOrder = 123;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // The child key 123 equals its PCOrder.
            newStruct.Add(123, structParameter);

            structParameter = new SParameterDefinition();
            // The discharge full-range bit uses ID +95, directly after the discharge selector's
            // +94.
            structParameter.ParameterID = iParameterID + 95;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvDischargeCurrent_bdrvIdischargeFullRange";
            structParameter.ParamClassificationEn = EParameterClassification.FW_PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            // Offset 1 is the bit next to the charge bit at 0, so the two flags do not overlap.
            structParameter.Bitoffset = 1;
            structParameter.Min = 0;
            structParameter.Max = 1;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            structParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            structParameter.TextEnglish = "bdrvIdischargeFullRange";
            structParameter.TextGerman = "bdrvIdischargeFullRange";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            structParameter.HelpTextGerman = "Defines if the selected charge trim current value should be divided by 2 (range select). Note that the value is inverted - TRUE: full range, do not divide - FALSE: half range, do divide";
            structParameter.PCOrder = 124;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 124.
            newStruct.Add(124, structParameter);

            // The two-child list becomes this container's ParameterList before the container is
            // stored.
            tempParameter.ParameterList = newStruct;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // The container is 8 bits wide, but its children use only bits 0 and 1.
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0; //Min Value to use max Option
            tempParameter.Max = 0;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "";
            tempParameter.TextGerman = "";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            // PCOrder 122 comes right after the two selectors (120, 121).
            tempParameter.PCOrder = 122;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 122.
            lstParameter.Add(122, tempParameter);

            // 125 bdrvDeadTime                   PARAMETER
            tempParameter = new SParameterDefinition();
            // Dead time uses ID +96 and the only non-zero Multiplier in the method.
            tempParameter.ParameterID = iParameterID + 96;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "bdrvDeadTime";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;         //Min Value to use max Option
            // Max 12.75 times Multiplier 20 gives 255, the top of the 8-bit unsigned range.
            tempParameter.Max = (decimal)12.75;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 20;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Dead Time";
            tempParameter.TextGerman = "Dead Time";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.";
            tempParameter.HelpTextGerman = "Dead time - the delay between switching from the passive state to the active state of the PWM signal.";
            tempParameter.PCOrder = 125;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "µs";
            // Two decimals match the 0.05 step that 1/20 implies for the entered value.
            tempParameter.NumericPrecision = 2;
            tempParameter.DefaultValue = 1;
            // Key 125; the default is 1 µs.
            lstParameter.Add(125, tempParameter);

            // 126 chargePumpStartupTimeMs        PARAMETER 
            tempParameter = new SParameterDefinition();
            // The charge-pump start-up time uses ID +137 and the conversion delegates with no
            // scaling.
            tempParameter.ParameterID = iParameterID + 137;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "chargePumpStartupTimeMs";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;         //Min Value to use max Option
            // Max 255 is the full 8-bit unsigned range, in milliseconds.
            tempParameter.Max = 255;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Charge Pump ON Time";
            tempParameter.TextGerman = "Charge Pump ON Time";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
            tempParameter.HelpTextGerman = "Charge Pump ON Time. The worst-case time (in Milliseconds) that passes between activating the Charge Pump until it is fully charged and the FET driver may be operated safely.  This value depends on electrical components stuffed on the PCB, tolerances and aging effects.";
            tempParameter.PCOrder = 126;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "ms";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 30;
            // Key 126, with a default of 30 ms.
            lstParameter.Add(126, tempParameter);

            // 127 unused                         Padding
            tempParameter = new SParameterDefinition();
            // Padding with ID +184 sits at key 130, leaving 127 to 129 free.
            tempParameter.ParameterID = iParameterID + 184;
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 130;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 130.
            lstParameter.Add(130, tempParameter);

            // 147 drain_source_mon_settings   
            tempParameter = new SParameterDefinition();
            // The drain-source monitor composite uses ID +138. Its nine children take the
            // consecutive IDs +139 to +147.
            tempParameter.ParameterID = iParameterID + 138;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "drain_source_mon_settings";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A fresh child list keeps these nine children separate from every other composite.
            newStruct = new SortedList<int, SParameterDefinition>();

            structParameter = new SParameterDefinition();
            // The override flag sits at bit 0, first of a 16-bit word filled exactly by
            // 1+2+2+2+3+1+1+2+2 bits.
            structParameter.ParameterID = iParameterID + 139;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvDsmonOverrideEnabled";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 0;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Bridge Drv Drain-Source Mon";
            structParameter.TextGerman = "Bridge Drv Drain-Source Mon";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Enable override values for bridge driver drain-source monitoring.";
            structParameter.HelpTextGerman = "Enable override values for bridge driver drain-source monitoring.";
            structParameter.PCOrder = 148;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 148, directly after the parent's PCOrder 147.
            newStruct.Add(148, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 1 cover bits 1 and 2, values 0 to 3.
            structParameter.ParameterID = iParameterID + 140;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvDsmonHSFilterTime";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 1;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Drain-Source Mon High Side Filter Time";
            structParameter.TextGerman = "Drain-Source Mon High Side Filter Time";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver drain-source monitoring high side filter time selection.";
            structParameter.HelpTextGerman = "Bridge driver drain-source monitoring high side filter time selection.";
            structParameter.PCOrder = 149;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 149.
            newStruct.Add(149, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 3 cover bits 3 and 4.
            structParameter.ParameterID = iParameterID + 141;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvDsmonLSFilterTime";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 3;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Drain-Source Mon Low Side Filter Time";
            structParameter.TextGerman = "Drain-Source Mon Low Side Filter Time";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver drain-source monitoring low side filter time selection.";
            structParameter.HelpTextGerman = "Bridge driver drain-source monitoring low side filter time selection.";
            structParameter.PCOrder = 150;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 150.
            newStruct.Add(150, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 5 cover bits 5 and 6. The default of 2 fits in 0 to 3.
            structParameter.ParameterID = iParameterID + 142;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvDsmonBlankingTime";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 5;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Drain-Source Mon Blanking Time";
            structParameter.TextGerman = "Drain-Source Mon Blanking Time";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver drain-source monitoring blanking time selection.";
            structParameter.HelpTextGerman = "Bridge driver drain-source monitoring blanking time selection.";
            structParameter.PCOrder = 151;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 2;
            // Child key 151.
            newStruct.Add(151, structParameter);

            structParameter = new SParameterDefinition();
            // 3 bits at offset 7 cover bits 7 to 9, values 0 to 7. The default is 3.
            structParameter.ParameterID = iParameterID + 143;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvDsmonVThresh";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 3;
            structParameter.Bitoffset = 7;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Drain-Source Mon Voltage Threshold";
            structParameter.TextGerman = "Drain-Source Mon Voltage Threshold";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver drain-source monitoring voltage threshold selection.";
            structParameter.HelpTextGerman = "Bridge driver drain-source monitoring voltage threshold selection.";
            structParameter.PCOrder = 152;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 3;
            // Child key 152.
            newStruct.Add(152, structParameter);

            structParameter = new SParameterDefinition();
            // The cross-current override flag is a single bit at 10.
            structParameter.ParameterID = iParameterID + 144;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvCcpOverrideEnabled";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 10;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Cross-Current Protection Override";
            structParameter.TextGerman = "Cross-Current Protection Override";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver cross-current protection override enable.";
            structParameter.HelpTextGerman = "Bridge driver cross-current protection override enable.";
            structParameter.PCOrder = 153;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 153.
            newStruct.Add(153, structParameter);

            structParameter = new SParameterDefinition();
            // The cross-current disable flag is a single bit at 11.
            structParameter.ParameterID = iParameterID + 145;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvCcpDisable";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 11;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Disable Cross-Current Protection";
            structParameter.TextGerman = "Disable Cross-Current Protection";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver cross-current protection disable.";
            structParameter.HelpTextGerman = "Bridge driver cross-current protection disable.";
            structParameter.PCOrder = 154;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 154.
            newStruct.Add(154, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 12 cover bits 12 and 13. The default is 1.
            structParameter.ParameterID = iParameterID + 146;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvCcpTimsel";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 12;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Cross-Current Prot Time";
            structParameter.TextGerman = "Cross-Current Prot Time";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver cross-current protection time selection.";
            structParameter.HelpTextGerman = "Bridge driver cross-current protection time selection.";
            structParameter.PCOrder = 155;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 1;
            // Child key 155.
            newStruct.Add(155, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 14 cover bits 14 and 15, ending exactly at the parent's 16-bit
            // width.
            structParameter.ParameterID = iParameterID + 147;
            structParameter.Responsibility = "EL";
            structParameter.Description = "bdrvCcpTimmul";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 14;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "Cross-Current Prot Time Multiplier";
            structParameter.TextGerman = "Cross-Current Prot Time Multiplier";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Bridge driver cross-current protection time multiplier selection.";
            structParameter.HelpTextGerman = "Bridge driver cross-current protection time multiplier selection.";
            structParameter.PCOrder = 156;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 156, the last position before the Vs calibration block at 170.
            newStruct.Add(156, structParameter);

            // The nine-child list is attached before the parent is stored.
            tempParameter.ParameterList = newStruct;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // 16 bits, the sum of the nine children's widths.
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;         //Min Value to use max Option
            tempParameter.Max = 0;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "";
            tempParameter.TextGerman = "";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            // PCOrder 147 puts the container directly before its children at 148 to 156.
            tempParameter.PCOrder = 147;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 147.
            lstParameter.Add(147, tempParameter);

            // 170 calibrationValuesVs.offset      
            tempParameter = new SParameterDefinition();
            // The Vs offset is signed 8 bits, so 127 is its largest value. Per the help text, 127
            // selects the built-in default calibration.
            tempParameter.ParameterID = iParameterID + 169;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "calibrationValuesVs.offset";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Vs Offset";
            tempParameter.TextGerman = "Vs Offset";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = @"Offset correction of Vs (supply voltage) measurement
                                            If set to 127, Infineon default calibration values from 100TP page are used.";
            tempParameter.HelpTextGerman = @"Offset correction of Vs (supply voltage) measurement
                                            If set to 127, Infineon default calibration values from 100TP page are used.";
            tempParameter.PCOrder = 170;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            // The default is 127, the maximum signed byte.
            tempParameter.DefaultValue = 127;
            // Key 170.
            lstParameter.Add(170, tempParameter);

            // 171 calibrationValuesVs.gain        
            tempParameter = new SParameterDefinition();
            // The Vs gain uses ID +170 and follows the same 127 convention as the offset.
            tempParameter.ParameterID = iParameterID + 170;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "calibrationValuesVs.gain";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Vs Gain";
            tempParameter.TextGerman = "Vs Gain";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = @"Gain correction of Vs (supply voltage) measurement
                        If set to 127, Infineon default calibration values from 100TP page are used.";
            tempParameter.HelpTextGerman = @"Gain correction of Vs (supply voltage) measurement
                        If set to 127, Infineon default calibration values from 100TP page are used.";
            tempParameter.PCOrder = 171;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            // The default is 127.
            tempParameter.DefaultValue = 127;
            // Key 171.
            lstParameter.Add(171, tempParameter);

            // 173 calibrationValuesVdh.offset     
            tempParameter = new SParameterDefinition();
            // The Vdh offset is signed 16 bits with Scaling -10 and conversion delegates, limited
            // to -32 to 31.9 and shown with one decimal.
            tempParameter.ParameterID = iParameterID + 171;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "calibrationValuesVdh.offset";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = -32;
            tempParameter.Max = 31.9m;
            tempParameter.Scaling = -10;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Vdh Offset";
            tempParameter.TextGerman = "Vdh Offset";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Offset correction of Vdh voltage measurement.";
            tempParameter.HelpTextGerman = "Offset correction of Vdh voltage measurement.";
            tempParameter.PCOrder = 173;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 1;
            tempParameter.DefaultValue = 0;
            // Key 173 leaves 172 free.
            lstParameter.Add(173, tempParameter);

            // 174 calibrationValuesVdh.gain       
            tempParameter = new SParameterDefinition();
            // The Vdh gain uses Scaling -14, limits -2 to 1.99, four decimals, and a default of 1.
            tempParameter.ParameterID = iParameterID + 172;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "calibrationValuesVdh.gain";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = -2;
            tempParameter.Max = 1.99m;
            tempParameter.Scaling = -14;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Vdh Gain";
            tempParameter.TextGerman = "Vdh Gain";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Gain correction of Vdh (monitoring voltage) measurement.";
            tempParameter.HelpTextGerman = "Gain correction of Vdh (monitoring voltage) measurement.";
            tempParameter.PCOrder = 174;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 4;
            tempParameter.DefaultValue = 1;
            // Key 174.
            lstParameter.Add(174, tempParameter);

            // 175 unused                   PARAMETER                           Padding
            tempParameter = new SParameterDefinition();
            // This padding entry is 16 bits wide with ID +185, unlike the 8-bit padding elsewhere.
            tempParameter.ParameterID = iParameterID + 185;
            tempParameter.Responsibility = "";
            tempParameter.Description = "Unused/Padding";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Unused/Padding";
            tempParameter.TextGerman = "Unused/Padding";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.PCOrder = 175;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 175.
            lstParameter.Add(175, tempParameter);

            // 180 mcalmeasurementcore_mon_settings      
            tempParameter = new SParameterDefinition();
            // The measurement-core composite uses ID +125. Its ten children take IDs +173 to +182
            // and tile 32 bits: 1+1+8+8+2+3+2+3+2+2.
            tempParameter.ParameterID = iParameterID + 125;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "mcalmeasurementcore_mon_settings";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.COMPLEX;
            // A fresh child list is created for this composite.
            newStruct = new SortedList<int, SParameterDefinition>();

            structParameter = new SParameterDefinition();
            // The calibration-enable flag sits at bit 0 and defaults to 1 (on).
            structParameter.ParameterID = iParameterID + 173;
            structParameter.Responsibility = "EL";
            structParameter.Description = "calibEnable";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 0;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "calibEnable";
            structParameter.TextGerman = "calibEnable";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel.";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable use of calibration values for this ADC channel.";
            structParameter.PCOrder = 181;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 1;
            // Child key 181.
            newStruct.Add(181, structParameter);

            structParameter = new SParameterDefinition();
            // The output-filter flag sits at bit 1 and also defaults to 1.
            structParameter.ParameterID = iParameterID + 174;
            structParameter.Responsibility = "EL";
            structParameter.Description = "outputFilterSelect";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 1;
            structParameter.Bitoffset = 1;
            structParameter.Min = 0;
            structParameter.Max = 0;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "outputFilterSelect";
            structParameter.TextGerman = "outputFilterSelect";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel.";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Enable hardware filtering for this ADC channel.";
            structParameter.PCOrder = 182;
            structParameter.InputControl = EInputControl.CHECKBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 1;
            // Child key 182.
            newStruct.Add(182, structParameter);

            structParameter = new SParameterDefinition();
            // 8 bits at offset 2 cover bits 2 to 9. Min 24 and Max 226 narrow the 0 to 255 range,
            // and the default is 71.
            structParameter.ParameterID = iParameterID + 175;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "lowerTriggerLevel";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 8;
            structParameter.Bitoffset = 2;
            structParameter.Min = 24;
            structParameter.Max = 226;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "lowerTriggerLevel";
            structParameter.TextGerman = "lowerTriggerLevel";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.";
            structParameter.HelpTextGerman = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Undervoltage detection in internal 8-Bit ADC2 register representation. 
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.";
            structParameter.PCOrder = 183;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 71;
            // Child key 183.
            newStruct.Add(183, structParameter);

            structParameter = new SParameterDefinition();
            // 8 bits at offset 10 cover bits 10 to 17, with the same limits. The default of 101 is
            // above the lower level's default of 71.
            structParameter.ParameterID = iParameterID + 176;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "upperTriggerLevel";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 8;
            structParameter.Bitoffset = 10;
            structParameter.Min = 24;
            structParameter.Max = 226;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "upperTriggerLevel";
            structParameter.TextGerman = "upperTriggerLevel";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.";
            structParameter.HelpTextGerman = @"Hardware configuration for ADC2 Channel 1 (Vs). Trigger level for Vs Overvoltage detection in internal 8-Bit ADC2 register representation.  This 'overvoltage' really is the lower 'voltage is good' threshold above which driving might be possible. (Overvoltage is simply the name of the hardware signal on the TLE987x MCU.)
Note: While the reference-voltage (1.211 V), attenuator setting (0.039) and ADC resolution (8 Bits) are known, the config-wizard generated values still don't always add up with the simple linear formula.
That's why the option of directly parameterizing the register value is provided.";
            structParameter.PCOrder = 184;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 101;
            // Child key 184.
            newStruct.Add(184, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 18 cover bits 18 and 19. Max 3 matches the four combobox options,
            // and the default is 2.
            structParameter.ParameterID = iParameterID + 177;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "filterCoefficients";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 18;
            structParameter.Min = 0;
            structParameter.Max = 3;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "filterCoefficients";
            structParameter.TextGerman = "filterCoefficients";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal.";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). IIR filter coefficients for hardware-filtering Vs input signal.";
            structParameter.PCOrder = 185;
            structParameter.InputControl = EInputControl.COMBOBOX;
            structParameter.ComboboxElements = new List<System.Enum>() { EFilterCoefficientsWeight.ONE_HALF, EFilterCoefficientsWeight.ONE_QUARTER, EFilterCoefficientsWeight.ONE_EIGHTH, EFilterCoefficientsWeight.ONE_SIXTEENTH };
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 2;
            // Child key 185.
            newStruct.Add(185, structParameter);

            structParameter = new SParameterDefinition();
            // 3 bits at offset 20 cover bits 20 to 22, values 0 to 7. Per the help text, a sample
            // count of 1 << value gives 1 sample for 0 and 128 for 7.
            structParameter.ParameterID = iParameterID + 178;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "lowerTriggerTime";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 3;
            structParameter.Bitoffset = 20;
            structParameter.Min = 0;
            structParameter.Max = 7;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "lowerTriggerTime";
            structParameter.TextGerman = "lowerTriggerTime";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << lowerTriggerTime) samples are below threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            structParameter.PCOrder = 186;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 186.
            newStruct.Add(186, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 23 cover bits 23 and 24, with four options and a default of 1.
            structParameter.ParameterID = iParameterID + 179;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "lowerHysteresis";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 23;
            structParameter.Min = 0;
            structParameter.Max = 3;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "lowerHysteresis";
            structParameter.TextGerman = "lowerHysteresis";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, lower threshold";
            structParameter.PCOrder = 187;
            structParameter.InputControl = EInputControl.COMBOBOX;
            structParameter.ComboboxElements = new List<System.Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 1;
            // Child key 187.
            newStruct.Add(187, structParameter);

            structParameter = new SParameterDefinition();
            // 3 bits at offset 25 cover bits 25 to 27 and mirror the lower trigger time.
            structParameter.ParameterID = iParameterID + 180;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "upperTriggerTime";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 3;
            structParameter.Bitoffset = 25;
            structParameter.Min = 0;
            structParameter.Max = 7;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "upperTriggerTime";
            structParameter.TextGerman = "upperTriggerTime";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Time-based hardware-filtering for Vs input signal. Filter output becomes active if (1 << upperTriggerTime) samples are above threshold. (Time 0 -> 1 sample. Time 7 -> 128 samples.)";
            structParameter.PCOrder = 188;
            structParameter.InputControl = EInputControl.TEXTBOX;
            structParameter.ComboboxElements = new List<System.Enum>();
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 188.
            newStruct.Add(188, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 28 cover bits 28 and 29, with the same four options as the lower
            // hysteresis.
            structParameter.ParameterID = iParameterID + 181;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "upperHysteresis";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 28;
            structParameter.Min = 0;
            structParameter.Max = 3;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "upperHysteresis";
            structParameter.TextGerman = "upperHysteresis";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Hysteresis for hardware-filtering of Vs input signal, upper threshold";
            structParameter.PCOrder = 189;
            structParameter.InputControl = EInputControl.COMBOBOX;
            structParameter.ComboboxElements = new List<System.Enum>() { EHysteresis.OFF, EHysteresis.FOUR, EHysteresis.EIGHT, EHysteresis.SIXTEEN };
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 1;
            // Child key 189.
            newStruct.Add(189, structParameter);

            structParameter = new SParameterDefinition();
            // 2 bits at offset 30 cover bits 30 and 31 and end the word. Max 2 and three options
            // leave raw value 3 unselectable.
            structParameter.ParameterID = iParameterID + 182;
            structParameter.Responsibility = "EL;FW";
            structParameter.Description = "measurementMode";
            structParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            structParameter.ParameterTypeEn = EFWParameterType.BITELEMENT;
            structParameter.ParameterList = null;
            structParameter.SignedEn = ESigned.UNSIGNED;
            structParameter.Bitcount = 2;
            structParameter.Bitoffset = 30;
            structParameter.Min = 0;
            structParameter.Max = 2;
            structParameter.Scaling = 0;
            structParameter.Multiplier = 0;
            structParameter.ACL = EAccessControls.READ_WRITE;
            structParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            structParameter.ConvertFunctionToFW = null;
            structParameter.ConvertFunctionToPC = null;
            structParameter.TextEnglish = "measurementMode";
            structParameter.TextGerman = "measurementMode";
            structParameter.GroupNameEnglish = "";
            structParameter.GroupNameGerman = "";
            structParameter.HelpTextEnglish = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal";
            structParameter.HelpTextGerman = "Hardware configuration for ADC2 Channel 1 (Vs). Measurement mode selection for Vs input signal";
            structParameter.PCOrder = 190;
            structParameter.InputControl = EInputControl.COMBOBOX;
            structParameter.ComboboxElements = new List<System.Enum>() { EMeasurementMode.UPPER_LOWER_VOLT_LMT, EMeasurementMode.LOWER_VOLT_LIMIT, EMeasurementMode.UPPER_VOLT_LIMIT };
            structParameter.EnableComboboxValueInput = false;
            structParameter.Unit = "";
            structParameter.NumericPrecision = 0;
            structParameter.DefaultValue = 0;
            // Child key 190.
            newStruct.Add(190, structParameter);

            // The ten-child list is attached before the container is stored.
            tempParameter.ParameterList = newStruct;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            // 32 bits, the sum of the ten children's widths.
            tempParameter.Bitcount = 32;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;         //Min Value to use max Option
            tempParameter.Max = 0;     //Max Value to force Correct option, decimal Value
            tempParameter.Scaling = 0;  //Scaling Factor
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "";
            tempParameter.TextGerman = "";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            // PCOrder 180 places the container directly before its children at 181 to 190.
            tempParameter.PCOrder = 180;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 180.
            lstParameter.Add(180, tempParameter);

            // 200 upperVsLimit                   PARAMETER
            tempParameter = new SParameterDefinition();
            // The upper Vs limit uses a 16-bit unsigned field with Scaling -10 and conversion
            // delegates. The value is entered in volts to one decimal, up to 100.
            tempParameter.ParameterID = iParameterID + 120;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "upperVsLimit";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 100;
            tempParameter.Scaling = -10;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Upper VS Limit";
            tempParameter.TextGerman = "Upper VS Limit";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
            tempParameter.HelpTextGerman = "Upper Vs voltage limit for motor operation (used to prevent damage on electronics). Vs is approx. 5 V lower than supply voltage Vcc.";
            tempParameter.PCOrder = 200;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "V";
            tempParameter.NumericPrecision = 1;
            tempParameter.DefaultValue = 29;
            // Key 200, with a default of 29 V.
            lstParameter.Add(200, tempParameter);

            // 201 lowerVsLimit                   PARAMETER
            tempParameter = new SParameterDefinition();
            // The lower Vs limit is configured like the upper limit, with ID +121.
            tempParameter.ParameterID = iParameterID + 121;
            tempParameter.Responsibility = "EL";
            tempParameter.Description = "lowerVsLimit";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 100;
            tempParameter.Scaling = -10;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "Lower VS Limit";
            tempParameter.TextGerman = "Lower VS Limit";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
            tempParameter.HelpTextGerman = "Lower Vs voltage limit for motor operation (used to not start movement, if supply voltage is too low). Vs is approx. 5 V lower than supply voltage Vcc.";
            tempParameter.PCOrder = 201;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "V";
            tempParameter.NumericPrecision = 1;
            // The cast makes the default an exact decimal 11.5, which displays cleanly at one
            // decimal place.
            tempParameter.DefaultValue = (decimal)11.5;
            // Key 201.
            lstParameter.Add(201, tempParameter);

            // 202 bootErrorDetectionTime         PARAMETER                           Bootup Error Detection Blanking Time for Vs Measurement
            tempParameter = new SParameterDefinition();
            // The boot blanking time uses ID +122 and has no conversion. It is stored directly in
            // milliseconds.
            tempParameter.ParameterID = iParameterID + 122;
            tempParameter.Responsibility = "FW";
            tempParameter.Description = "bootErrorDetectionTimeout";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            // Max 10000 ms fits in the 16-bit unsigned field. The default is 5000.
            tempParameter.Max = 10000;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "Boot Error Detection Time";
            tempParameter.TextGerman = "Boot Error Detection Time";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Bootup blanking time for settings errors in measurements involving voltage.";
            tempParameter.HelpTextGerman = "Bootup blanking time for settings errors in measurements involving voltage.";
            tempParameter.PCOrder = 202;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "ms";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 5000;
            // Key 202.
            lstParameter.Add(202, tempParameter);

            // 205 lockInAmpQuadraticCoefficient  PARAMETER
            tempParameter = new SParameterDefinition();
            // The quadratic coefficient is a signed 16-bit field with Scaling -15, limits ±0.0015
            // and four displayed decimals. Per the help text, 0.0 reduces the polynomial to
            // linear.
            tempParameter.ParameterID = iParameterID + 148;
            tempParameter.Responsibility = "FAE;ME";
            tempParameter.Description = "lockInAmpQuadraticCoefficient";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            // The casts turn the double literals into decimal, the type Min and Max are assigned
            // here.
            tempParameter.Min = (decimal)-0.0015;
            tempParameter.Max = (decimal)0.0015;
            tempParameter.Scaling = -15;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "lockInAmpQuadraticCoefficient";
            tempParameter.TextGerman = "lockInAmpQuadraticCoefficient";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
            tempParameter.HelpTextGerman = "Quadratic coefficient for quadratic polynomial calculation. This is done to approximate the lock-in amplifier raw value to the lock-in amplifier signal of a different endplate revision, in order to support different strain gauge sensors in one compound. If parameter value is 0.0, a linear polynomial will be calculated.";
            tempParameter.PCOrder = 205;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 4;
            tempParameter.DefaultValue = 0;
            // Key 205.
            lstParameter.Add(205, tempParameter);

            // 206 lockInAmpLinearCoefficient     PARAMETER
            tempParameter = new SParameterDefinition();
            // The linear coefficient uses Scaling -12 and limits ±7. Per the help text, the
            // default of 1 means raw values pass unchanged.
            tempParameter.ParameterID = iParameterID + 149;
            tempParameter.Responsibility = "FAE;ME";
            tempParameter.Description = "lockInAmpLinearCoefficient";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = -7;
            tempParameter.Max = 7;
            tempParameter.Scaling = -12;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = ScaleToFWFunction_DMDinline200;
            tempParameter.ConvertFunctionToPC = ScaleToPCFunction_DMDinline200;
            tempParameter.TextEnglish = "lockInAmpLinearCoefficient";
            tempParameter.TextGerman = "lockInAmpLinearCoefficient";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
            tempParameter.HelpTextGerman = "Linear coefficient for quadratic polynomial calculation. If no polynomial will be calculated and lock-in amplifier raw values have to be used, parameter value must be set to 1.0.";
            tempParameter.PCOrder = 206;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 4;
            tempParameter.DefaultValue = 1;
            // Key 206.
            lstParameter.Add(206, tempParameter);

            // 207 lockInAmpConstant              PARAMETER
            tempParameter = new SParameterDefinition();
            // The constant term is signed 16 bits with no scaling or conversion delegates. Its
            // default is 0.
            tempParameter.ParameterID = iParameterID + 150;
            tempParameter.Responsibility = "FAE;ME";
            tempParameter.Description = "lockInAmpConstant";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.SIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 0;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "lockInAmpConstant";
            tempParameter.TextGerman = "lockInAmpConstant";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Constant term for quadratic polynomial calculation.";
            tempParameter.HelpTextGerman = "Constant term for quadratic polynomial calculation.";
            tempParameter.PCOrder = 207;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 0;
            // Key 207.
            lstParameter.Add(207, tempParameter);

            // 208 brokenSensorAbsLimit         2296		PARAMETER
            tempParameter = new SParameterDefinition();
            // The broken-sensor limits use IDs +155 to +158 and keys 208 to 211. Their Max of
            // 32767 is below the 16-bit unsigned top of 65535.
            tempParameter.ParameterID = iParameterID + 155;
            tempParameter.Responsibility = "ME;FW";
            tempParameter.Description = "brokenSensorAbsLimit";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 32767;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "brokenSensorAbsLimit";
            tempParameter.TextGerman = "brokenSensorAbsLimit";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.";
            tempParameter.HelpTextGerman = "Absolute value limit on lock-in amplifier raw value on which a broken sensor is detected.";
            tempParameter.PCOrder = 208;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 29490;
            // Key 208, with a default of 29490.
            lstParameter.Add(208, tempParameter);

            // 209 brokenSensorDeltaLimit          819		PARAMETER 
            tempParameter = new SParameterDefinition();
            // The delta limit uses the same field layout and limits as the absolute limit.
            tempParameter.ParameterID = iParameterID + 156;
            tempParameter.Responsibility = "ME;FW";
            tempParameter.Description = "brokenSensorDeltaLimit";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 32767;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "brokenSensorDeltaLimit";
            tempParameter.TextGerman = "brokenSensorDeltaLimit";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.";
            tempParameter.HelpTextGerman = "Delta value limit (delta between minimal and maximal measured) on lock-in amplifier raw value on which a broken sensor is detected.";
            tempParameter.PCOrder = 209;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 9830;
            // Key 209, with a default of 9830.
            lstParameter.Add(209, tempParameter);

            // 210 brokenSensorHighpassFilterLimit     1500	PARAMETER
            tempParameter = new SParameterDefinition();
            // The high-pass limit defaults to 1500 within 0 to 32767.
            tempParameter.ParameterID = iParameterID + 157;
            tempParameter.Responsibility = "ME;FW";
            tempParameter.Description = "brokenSensorHighpassFilterLimit";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 16;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 0;
            tempParameter.Max = 32767;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "brokenSensorHighpassFilterLimit";
            tempParameter.TextGerman = "brokenSensorHighpassFilterLimit";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.";
            tempParameter.HelpTextGerman = "Limit for the filtered (high-pass) lock-in amplifier raw value on which a broken sensor is detected.";
            tempParameter.PCOrder = 210;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 1500;
            // Key 210.
            lstParameter.Add(210, tempParameter);

            // 211 brokenSensorHighpassFilterFactor  0.064   PARAMETER
            tempParameter = new SParameterDefinition();
            // The filter factor is an 8-bit field limited to 1 to 16, so it can never be zero.
            tempParameter.ParameterID = iParameterID + 158;
            tempParameter.Responsibility = "ME;FW";
            tempParameter.Description = "brokenSensorHighpassFilterFactor";
            tempParameter.ParamClassificationEn = EParameterClassification.PARAMETER;
            tempParameter.ParameterTypeEn = EFWParameterType.PARAMETER;
            tempParameter.ParameterList = null;
            tempParameter.SignedEn = ESigned.UNSIGNED;
            tempParameter.Bitcount = 8;
            tempParameter.Bitoffset = 0;
            tempParameter.Min = 1;
            tempParameter.Max = 16;
            tempParameter.Scaling = 0;
            tempParameter.Multiplier = 0;
            tempParameter.ACL = EAccessControls.READ_WRITE;
            tempParameter.CustomerVisibility = EAccessControls.NO_ACCESS;
            tempParameter.ConvertFunctionToFW = null;
            tempParameter.ConvertFunctionToPC = null;
            tempParameter.TextEnglish = "brokenSensorHighpassFilterFactor ";
            tempParameter.TextGerman = "brokenSensorHighpassFilterFactor ";
            tempParameter.GroupNameEnglish = "";
            tempParameter.GroupNameGerman = "";
            tempParameter.HelpTextEnglish = "Filter factor of the 1. order high-pass filter for the broken sensor detection.";
            tempParameter.HelpTextGerman = "Filter factor of the 1. order high-pass filter for the broken sensor detection.";
            tempParameter.PCOrder = 211;
            tempParameter.InputControl = EInputControl.TEXTBOX;
            tempParameter.ComboboxElements = new List<System.Enum>();
            tempParameter.EnableComboboxValueInput = false;
            tempParameter.Unit = "";
            tempParameter.NumericPrecision = 0;
            tempParameter.DefaultValue = 1;
            // Key 211 is the highest key in the method, so this entry is enumerated last.
            lstParameter.Add(211, tempParameter);

            // Callers get the list sorted by key, with the composite children reachable through
            // each container's ParameterList.
            return lstParameter;
        }
    }
}
