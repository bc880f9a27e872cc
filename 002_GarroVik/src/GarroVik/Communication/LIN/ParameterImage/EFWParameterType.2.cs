/*
 * Firmware parameter kinds, numbered from 1, so zero matches no member.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum EFWParameterType
{
    PARAMETER = 1,
    COMPLEX,
    BITELEMENT,
}
