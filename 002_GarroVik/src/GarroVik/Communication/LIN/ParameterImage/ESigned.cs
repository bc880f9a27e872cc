/*
 * Value signedness, where 0 means not specified rather than signed.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum ESigned
    {
        NOT_SPECIFIED = 0,
        SIGNED = 1,
        UNSIGNED = 2
    }
}
