/*
 * Hysteresis choice: 0 is off, and 1, 2 and 3 select four, eight and sixteen.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum EHysteresis
{
    OFF = 0x0000,
    FOUR,
    EIGHT,
    SIXTEEN,
}
