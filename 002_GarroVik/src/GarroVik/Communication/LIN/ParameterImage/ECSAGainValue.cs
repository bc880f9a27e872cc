namespace GarroVik.Communication.LIN.ParameterImage
{
    // HW Spec: GAIN_CTRL (Register Address 7 - Bits 1:0)
    public enum ECSAGainValue
    {
        /// <summary>
        /// The values are the gain factors themselves, not the two-bit register codes 0 to 3, so
        /// they need mapping before they are written to the register.
        /// </summary>
        Gain_10 = 10,
        Gain_20 = 20,
        Gain_40 = 40,
        Gain_60 = 60
    }
}
