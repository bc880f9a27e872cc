/*
 * Weight codes: code n selects weight 1/2^(n+1), so 2 gives 1/8.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum EFilterCoefficientsWeight
    {
        // HW Spec: 0 - 1/2, 1 - 1/4, 2 - 1/8, 3 - 1/16
        ONE_HALF         = 0,
        ONE_QUARTER      = 1,
        ONE_EIGHTH       = 2,
        ONE_SIXTEENTH    = 3
    }
}
