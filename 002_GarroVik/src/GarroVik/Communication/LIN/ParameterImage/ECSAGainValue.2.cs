/*
 * Gain choices whose numeric value equals the gain factor itself.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public enum ECSAGainValue
{
    Gain_10 = 10,
    Gain_20 = 20,
    Gain_40 = 40,
    Gain_60 = 60,
}
