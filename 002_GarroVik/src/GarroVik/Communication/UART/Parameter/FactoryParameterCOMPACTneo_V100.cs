/*
 * Pairs a COMPACTneo V1.00 firmware image with its PC parameter object and keeps the image in step
 * with the parameters. Each constructor fills whichever side is missing through the two
 * converters. It then subscribes UpdateValue, so each later property set on Parameter is written
 * into Image. Changes made directly to Image do not flow back to Parameter.
 */
using GarroVik.Communication.UART.DataTypes.Parameter;

namespace GarroVik.Communication.UART.Parameter
{
    public class FactoryParameterCOMPACTneo_V100
    {
        public COMAPCTneo_FactoryFWImage_V100 Image { get; set; }
        public COMAPCTneo_FactoryPCParameter_V100 Parameter { get; set; }
        public FactoryParameterCOMPACTneo_V100()
        {
            Image = new COMAPCTneo_FactoryFWImage_V100();
            Parameter = new COMAPCTneo_FactoryPCParameter_V100();
            Parameter.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(UpdateValue);

        }

        public FactoryParameterCOMPACTneo_V100(COMAPCTneo_FactoryFWImage_V100 img)
        {
            Image = img;
            // Subscribing after Convert means the setters that run inside the conversion do not
            // write back into the image being read.
            Parameter = Convert(img);
            Parameter.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(UpdateValue);
        }

        public FactoryParameterCOMPACTneo_V100(COMAPCTneo_FactoryPCParameter_V100 par)
        {
            Parameter = par;
            Image = Convert(par);
            Parameter.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(UpdateValue);
        }

        public void UpdateValue(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            var fieldName = e.PropertyName;
            // Only the changed field is written; the header and overall CRC are not rebuilt here.
            FactoryPCtoFWConverter<COMAPCTneo_FactoryPCParameter_V100>.UpdateFwImageField(Parameter, Image, fieldName);
        }

        public static COMAPCTneo_FactoryPCParameter_V100 Convert(COMAPCTneo_FactoryFWImage_V100 image)
        {
            return FactoryFWtoPCConverter<COMAPCTneo_FactoryFWImage_V100>.ToPcParameters(image) as COMAPCTneo_FactoryPCParameter_V100;
        }

        public static COMAPCTneo_FactoryFWImage_V100 Convert(COMAPCTneo_FactoryPCParameter_V100 parameter)
        {
            return FactoryPCtoFWConverter<COMAPCTneo_FactoryPCParameter_V100>.ToFwImage(parameter) as COMAPCTneo_FactoryFWImage_V100;
        }
    }
}
