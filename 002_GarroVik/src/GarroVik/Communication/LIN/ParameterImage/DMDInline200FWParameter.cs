namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// Parameters of the DMDinline 2.00 factory image whose conversion depends on other values
    /// (ScaleToFWFunction_DMDinline200 / ScaleToPCFunction_DMDinline200). IDs are the image base 7100
    /// plus the offsets of GetParameter_DMDinline200.
    /// </summary>
    public static class DMDInline200FWParameter
    {
        public struct SFWParameter
        {
            public SFWParameter(int iID, string sDescription)
            {
                this.ID = iID;
                this.Description = sDescription;
            }

            public int ID { get; }

            public string Description { get; }
        }

        /// <summary>Offset 58, csaGain: gain 10 or 20 from the shunt value.</summary>
        public static readonly SFWParameter BaseControllerResistanceBCR = new SFWParameter(7158, "csaGain");

        /// <summary>Offset 60, initialOffset (percent of the 5 V reference).</summary>
        public static readonly SFWParameter InputReferenceResistor = new SFWParameter(7160, "initialOffset");

        /// <summary>Offset 61, shuntValueCalibration (mOhm).</summary>
        public static readonly SFWParameter ShuntResistorValue = new SFWParameter(7161, "shuntValueCalibration");

        /// <summary>Offset 92, bdrvChargeCurrent_bdrvIchargeTrimSelector; its range flag is 7193.</summary>
        public static readonly SFWParameter BaseChargeDischargeCurrent = new SFWParameter(7192, "bdrvChargeCurrent_bdrvIchargeTrimSelector");

        /// <summary>Offset 94, bdrvDischargeCurrent_bdrvIdischargeTrimSelector; its range flag is 7195.</summary>
        public static readonly SFWParameter DeenergizationCurrent = new SFWParameter(7194, "bdrvDischargeCurrent_bdrvIdischargeTrimSelector");
    }
}
