/*
 * Voltage limit check: 0 checks both limits, 1 only the lower, 2 only the upper.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum EMeasurementMode
{
    UPPER_LOWER_VOLT_LMT = 0,
    LOWER_VOLT_LIMIT,
    UPPER_VOLT_LIMIT,
}
