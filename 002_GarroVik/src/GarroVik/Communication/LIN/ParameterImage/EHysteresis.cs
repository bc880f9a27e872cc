/*
 * Hysteresis codes: 0 switches it off; codes 1 to 3 select 4, 8, 16.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum EHysteresis
    {
        OFF = 0,
        FOUR = 1,
        EIGHT = 2,
        SIXTEEN = 3
    }
}
