/*
 * Parameter kinds numbered from 1, so a default zero matches no member.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum EFWParameterType
    {
        PARAMETER = 1,
        COMPLEX = 2,
        BITELEMENT = 3
    }
}
