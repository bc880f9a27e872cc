/*
 * Voltage limit modes, implicitly numbered 0 (both), 1 (lower), 2 (upper).
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    public enum EMeasurementMode
    {
        UPPER_LOWER_VOLT_LMT,
        LOWER_VOLT_LIMIT,
        UPPER_VOLT_LIMIT
    }
}
