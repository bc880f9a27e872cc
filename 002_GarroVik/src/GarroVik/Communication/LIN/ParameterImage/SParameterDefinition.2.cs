using System;
using System.Collections.Generic;

namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
/// This is a struct, so copies are shallow. ParameterList and ComboboxElements are shared
/// references, and changing their contents through a copy affects every copy.
/// </summary>
public struct SParameterDefinition
{
    public int ParameterID;
    public string Description;
    public EParameterClassification ParamClassificationEn;
    public EFWParameterType ParameterTypeEn;
    /// <summary>
    /// Holds child definitions for COMPLEX or BITELEMENT types, keyed by int. For a plain PARAMETER
    /// it can be null.
    /// </summary>
    public SortedList<int, SParameterDefinition> ParameterList;
    public ESigned SignedEn;
    /// <summary>
    /// Bitcount and Bitoffset locate the value within a firmware word. For example, Bitcount 4 with
    /// Bitoffset 8 covers bits 8 to 11.
    /// </summary>
    public int Bitcount;
    public int Bitoffset;
    public decimal Min;
    public decimal Max;
    public int Scaling;
    public decimal Multiplier;
    public EAccessControls ACL;
    /// <summary>
    /// Converts a PC value to a raw firmware value. The converter receives all PC values, so one
    /// parameter can depend on others.
    /// </summary>
    public dConvertToFWDelegate ConvertFunctionToFW;
    /// <summary>
    /// Converts back to a PC value from the dictionary of every raw firmware value, keyed by
    /// parameter id.
    /// </summary>
    public dConvertToPCDelegate ConvertFunctionToPC;
    /// <summary>
    ///     Default text in English.
    /// </summary>
    public string TextEnglish;
    /// <summary>
    ///     Default text in German.
    /// </summary>
    public string TextGerman;

    public string GroupNameEnglish;
    public string GroupNameGerman;
    /// <summary>
    ///     Default Help text in English.
    /// </summary>
    public string HelpTextEnglish;
    /// <summary>
    ///     Default Help text in German.
    /// </summary>
    public string HelpTextGerman;
    /// <summary>
    ///     Indicating the unit type of the parameter (without any SI prefix) for e.g. 20uA, unit = A and SI prefix = Micro.
    /// </summary>
    public string Unit;
    /// <summary>
    ///     The sort order of Handset parameters in PC application.
    /// </summary>
    public int PCOrder;

    /// <summary>
    ///     Input control type on PC application
    /// </summary>
    public EInputControl InputControl;

    /// <summary>
    ///     Optional list to store key-value pars of the ComboBox.
    ///     If given the PC App will display this values instead of the numeric parameter values.
    /// </summary>
    public List<Enum> ComboboxElements;

    /// <summary>
    /// These three flags change how the ComboBox shows and accepts values when ComboboxElements is
    /// given.
    /// </summary>
    public bool DisableComboboxShowValue;

    public bool EnableComboboxValueInput;

    public bool EnableComboboxValueEnter;

    /// <summary>
    /// Formats each ComboBox entry's text. A null delegate leaves the text unformatted.
    /// </summary>
    public Func<string, string> ComboboxTextFormat;

    public decimal DefaultValue;

    public int NumericPrecision;

    /// <summary>
    /// Access granted to customers, separate from ACL, which is the lower-layer access.
    /// </summary>
    public EAccessControls CustomerVisibility;

    /// <summary>
    ///     Responsibility is to restrict parameters that can be handled by CCP, FCU and PAM
    ///     P - For Passenger parameters
    ///     C - For Control unit parameters
    ///     else for "All Parameters will handled by all sides"
    /// </summary>
    public string Responsibility;
}
