/*
 * Editing control kinds, implicitly numbered 0 to 3 in declared order.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum EInputControl
    {
        TEXTBOX,
        CHECKBOX,
        COMBOBOX,
        TEXTBOX_HEXVAL
    }
}
