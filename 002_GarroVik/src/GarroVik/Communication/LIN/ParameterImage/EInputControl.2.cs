/*
 * Input control kind stored in a parameter definition's InputControl field.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum EInputControl
{
    TEXTBOX = 0,
    CHECKBOX = 1,
    COMBOBOX = 2,
    TEXTBOX_HEXVAL = 3,
}
