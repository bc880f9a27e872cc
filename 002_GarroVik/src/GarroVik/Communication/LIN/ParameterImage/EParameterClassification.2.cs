/*
 * PC_PARAMETER aliases PARAMETER (both 0), so they compare equal.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum EParameterClassification
{
    PARAMETER,
    FW_PARAMETER,
    PC_PARAMETER = PARAMETER,
}
