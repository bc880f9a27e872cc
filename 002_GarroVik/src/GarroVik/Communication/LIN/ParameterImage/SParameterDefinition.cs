using System.Collections.Generic;

namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// This is a struct, so it is copied on assignment and when passed to the conversion delegates.
    /// ParameterList, ComboboxElements and the delegates are references and stay shared between
    /// copies. A default instance has ParameterTypeEn 0, which names no EFWParameterType, and all
    /// reference fields are null.
    /// </summary>
    public struct SParameterDefinition
    {
        // ID of the parameter
        public int ParameterID;

        // For Doc Puprose only
        public string Description;

        public EParameterClassification ParamClassificationEn;
        public EFWParameterType ParameterTypeEn;
        /// <summary>
        /// Nested definitions kept sorted by their int key. Each entry is itself a copied struct,
        /// so changing a looked-up entry does not change the list.
        /// </summary>
        public SortedList<int, SParameterDefinition> ParameterList;

        // Necessary properties in case of Parameter Type
        public ESigned SignedEn;

        /// <summary>
        /// Bitcount and Bitoffset give width and position in bits. Min and Max are decimal, so
        /// limits with fractions are kept exactly.
        /// </summary>
        public int Bitcount;
        public int Bitoffset;
        public decimal Min;
        public decimal Max;
        public int Scaling;
        public decimal Multiplier;
        /// <summary>
        /// ACL and CustomerVisibility are separate flag sets of the same type; one does not imply
        /// the other.
        /// </summary>
        public EAccessControls ACL;

        /* dConvertToFW: Used to convert the PC value to the final FW Value for a parameter. This is useful when 
         * we have parameters like Charge_up_current, Charge_down_current, Voltage_Limit etc which have multiple values corresponding to 
         * a single PC value.
         * The first argument of this function pointer is the parameter itself - just in case when the conversion is generic.
         * The second arg is the current value of the PC i.e. dValue.
         * The third arg is the Dictionary which holds the PC Values of all the parameters associated with a PC parameter, if any.
         * else can be null.
        */
        public dConvertToFWDelegate ConvertFunctionToFW;

        /* dConvertToPC: Used to convert the FW Value to the PC value for a parameter. This is useful when 
        * we have parameters like Charge_up_current, Charge_down_current, Voltage_Limit etc which have multiple values corresponding to 
        * a single PC value.
        * The first argument of this function pointer is the parameter itself - just in case when the conversion is generic.
        * The second arg is the Dictionary which holds the FW Values of all the parameters associated with a PC parameter, if any.
        * else can be null.
       */
        public dConvertToPCDelegate ConvertFunctionToPC;

        // Used for text in UI
        public string TextEnglish;

        public string TextGerman;

        // only in PC
        public string GroupNameEnglish;

        public string GroupNameGerman;

        // Used in PC in addition with "Text" - in form of tool tip
        public string HelpTextEnglish;

        public string HelpTextGerman;

        // Unit (to be added to actual value)
        public string Unit;

        // In PC, defines the display order for parameter
        public int PCOrder;

        /* Representation of value Control in PC in form of Control
         * TextBox            - for Integer or Decimal value representation
         * Combobox           - Selection from a string list - names to be taken from EParameterDescription attribute, names please start with your language initials - like "En ..." or "De ..."
         * CheckedBox         - when EFWParameterType is BitElement.
         */
        public EInputControl InputControl;

        // names to be taken from EParameterDescription attribute, please start the names with your language initials - "En " or "De "
        public List<System.Enum> ComboboxElements;

        /* Enables hiding the resulting value from the parameter on the combobox.*/
        public bool DisableComboboxShowValue;
        /// <summary>
        /// The combobox switches only take effect with InputControl set to COMBOBOX. Their default
        /// is false.
        /// </summary>
        public bool EnableComboboxValueInput;
        public bool EnableComboboxValueEnter;
        /// <summary>
        /// Null unless assigned, so callers must check it before use.
        /// </summary>
        public System.Func<string, string> ComboboxTextFormat;

        // default to be proposed to OEM
        public decimal DefaultValue;

        // Number of decimal digits in PC, default will be 2
        public int NumericPrecision;

        // Customer Visibilty in PC. If set to READ_WRITE -> customer can read and write the parameter in PC. READ: Read only access
        public EAccessControls CustomerVisibility;

        // flags to which departments is responsible for this parameter
        public string Responsibility;
    }
}
