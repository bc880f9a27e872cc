/*
 * Sensor count choice: 0 none, 1 single, 2 dual.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum ESensorType
{
    NONE = 0,
    SINGLE,
    DUAL,
}
