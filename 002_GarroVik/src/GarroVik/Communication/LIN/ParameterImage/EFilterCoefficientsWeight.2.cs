/*
 * Filter weight selector: index n gives a weight of 1/2^(n+1), so 2 gives 1/8.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

/// <summary>
/// 0 - 1/2 (50%)
/// 1 - 1/4 (25%)
/// 2 - 1/8 (12.5%)
/// 3 - 1/16 (6.25%)
/// </summary>
public enum EFilterCoefficientsWeight
{
    ONE_HALF = 0x0000,
    ONE_QUARTER,
    ONE_EIGHTH,
    ONE_SIXTEENTH,
}
