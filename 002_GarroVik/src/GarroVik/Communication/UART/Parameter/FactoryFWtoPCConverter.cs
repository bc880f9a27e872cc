/*
 * Builds PC parameters from a firmware image; only a COMPACTneo V1.00 image is recognised, and
 * anything else yields null.
 */
using GarroVik.Communication.UART.DataTypes.Parameter;

namespace GarroVik.Communication.UART.Parameter
{
    public static class FactoryFWtoPCConverter<T> where T : FactoryFwImage
    {
        public static FactoryPCParameterDefinition ToPcParameters(T fwImage)
        {
            // Voltage comes from bits 4 to 6 of ControlRegister in 0.1 V steps, so a field value
            // of 5 gives 0.5 V. The other properties keep their defaults.
            if (fwImage is COMAPCTneo_FactoryFWImage_V100 image)
            {
                // Update PC Parameters based on fwImage values
                COMAPCTneo_FactoryPCParameter_V100 pc = new COMAPCTneo_FactoryPCParameter_V100
                {
                    Mode = (EDeviceMode)image.ModeBits,
                    Voltage = fwImage.GetBitField("ControlRegister", 4, 3) * 0.1
                };
                return pc;
            }
            return null;
        }
    }
}
