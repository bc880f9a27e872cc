/*
 * Turns PC-side parameters into a firmware image. ToFwImage creates an empty COMPACTneo image and
 * fills it through UpdateFwImageFields, which calls UpdateFwImageField once for each tagged
 * property name. It then builds the MFT header if that is missing and refreshes the overall CRC.
 * UpdateFwImageField is also called on its own when a single value changes.
 */
using System;
using System.Linq;
using System.Reflection;
using GarroVik.Communication.UART.DataTypes.Parameter;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.UART.Parameter
{
    public static class FactoryPCtoFWConverter<T> where T : FactoryPCParameterDefinition
    {
        public static FactoryFwImage ToFwImage(T pcParams)
        {
            FactoryFwImage img = null;
            // Any other parameter type returns null without building an image.
            if (pcParams is COMAPCTneo_FactoryPCParameter_V100)
            {
                img = new COMAPCTneo_FactoryFWImage_V100();
                UpdateFwImageFields(pcParams, img);
                // Build MFT Header and Image Footer
                if (!img.ValidMFTHeader)
                {
                    img.BuildMFTHeader(EDevice.COMPACTneo, new Version(1, 0, 0));
                }
                // Called last, so the CRC is computed after all field and header writes.
                img.UpdateOverallCRC();
            }
            return img;
        }

        public static void UpdateFwImageFields(T pcParams, FactoryFwImage fwImage)
        {
            // Comment has no PcParameterAttribute, so it is skipped. Mode and Voltage touch
            // different bits of ControlRegister, so the order in which reflection returns the
            // properties does not matter for those bits.
            var properties = pcParams.GetType().GetProperties()
                                      .Where(p => p.GetCustomAttribute<PcParameterAttribute>() != null);

            foreach (var prop in properties)
            {
                // Update FW Image based on PC Parameters
                UpdateFwImageField(pcParams, fwImage, prop.Name);
            }
        }

        public static void UpdateFwImageField(T pcParams, FactoryFwImage fwImage, string pcPropertyName)
        {
            // Both objects must be the COMPACTneo V1.00 types, and the name must be Mode or
            // Voltage; anything else is a silent no-op.
            if (pcParams is COMAPCTneo_FactoryPCParameter_V100 pc)
            {
                if (fwImage is COMAPCTneo_FactoryFWImage_V100 img)
                {
                    switch (pcPropertyName)
                    {
                        case nameof(COMAPCTneo_FactoryPCParameter_V100.Mode):
                            // Mode is written to bits 0 to 3 by position and again through the
                            // ModeBits field name, the same range the image's ModeBits getter
                            // reads.
                            img.SetBitField("ControlRegister", 0, 4, (byte)pc.Mode);
                            img.SetBitField("ControlRegister", "ModeBits", (byte)pc.Mode);
                            break;
                        case nameof(COMAPCTneo_FactoryPCParameter_V100.Voltage):
                            // Voltage is stored as 0.1 V steps, so 0.5 V gives 5 (rounded, as
                            // 0.7 / 0.1 is just below 7); only 3 bits fit the field.
                            byte gain = (byte)Math.Round(pc.Voltage / 0.1);
                            // The cast truncates, so 2.75 V stores 2 here, while the gain value
                            // above keeps tenths.
                            img.Voltage = (uint)pc.Voltage; // Update the Voltage field in the Factory FW Image
                            img.UpdateField(nameof(img.Voltage));
                            img.SetField(nameof(img.Voltage), pc.Voltage);

                            img.SetBitField("ControlRegister", nameof(img.Gain), gain); // Update the ControlRegister field in the Factory FW Image
                            img.SetBitField("ControlRegister", 4, 3, gain);
                            break;
                    }
                }
            }
        }
    }
}
