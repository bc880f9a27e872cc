/*
 * Converts parameter values between PC and firmware form for this device's 4.0.0 factory image,
 * and builds that image's parameter set. On the way to firmware, two firmware-classified
 * parameters get a formula built from other stored PC values, then the parameter's own scaling and
 * multiplier. Every other parameter, and the whole firmware-to-PC direction, uses the build-200
 * conversion. The build method records the image size first. Unless lazy loading, it then creates
 * definitions, adds combobox options and stores definitions, a flat structure and base-calculation
 * IDs in shared dictionaries keyed by version.
 */
namespace GarroVik.Communication.LIN.ParameterImage
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.CompilerServices;

    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        private long ScaleToFWFunction_DMDinline312(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues)
        {
            var convertValue = dValue;

            Convert.ToInt64(Convert.ToInt64(convertValue));
            // Only firmware-classified parameters 7267 and 7265 reach the scaling steps below; all
            // others return the build-200 result.
            if (parameter.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
            {
                if (parameter.ParameterID == 7267)
                {
                    // The result uses only dictPCValues, not dValue, so dictPCValues must hold
                    // keys 7161 and 7268. Example: 7161 = 10 picks factor 10; with 7268 = 0,
                    // 1023·10·10/1000/5 = 20.46, then ·√2·4 ≈ 115.74, which rounds to 116.
                    convertValue = Math.Round((decimal)(Math.Pow(2, 10) - 1) * (dictPCValues[7161] > 5 ? 10m : 20m) * dictPCValues[7161] / 1000 / 5 * (decimal)Math.Sqrt(2) * (decimal)Math.Pow(2, 2) * (decimal)Math.Pow(2, (double)dictPCValues[7268]));
                }
                else if (parameter.ParameterID == 7265)
                {
                    // The factor 10 or 20 is chosen on 7161 the same way as for 7267, and the
                    // exponent comes from 7266 instead of 7268.
                    convertValue = Math.Round((5m / ((decimal)(Math.Pow(2, 10) - 1) * (dictPCValues[7161] > 5 ? 10 : 20) * dictPCValues[7161] / 1000)) / (1000 / (decimal)Math.Sqrt(3)) * (decimal)(Math.Pow(2, 9) * Math.Pow(2, (double)dictPCValues[7266])));
                }
                else
                {
                    return ScaleToFWFunction_DMDinline200(parameter, dValue, dictPCValues);
                }
            }
            else
            {
                return ScaleToFWFunction_DMDinline200(parameter, dValue, dictPCValues);
            }

            if (parameter.Scaling != 0)
            {
                // The division goes through double. Example: 116 with Scaling 2 becomes 116 / 4 =
                // 29.
                convertValue = (decimal)((double)convertValue / Math.Pow(2, parameter.Scaling));
            }

            if (parameter.Multiplier != 0)
            {
                // A zero multiplier is skipped rather than zeroing the value.
                convertValue *= parameter.Multiplier;
            }

            // The cast drops any fraction toward zero, so 29.75 becomes 29.
            return (Int64)convertValue;
        }

        private decimal ScaleToPCFunction_DMDinline312(SParameterDefinition parameter, Dictionary<int, Int64> dictAllFWValues)
        {
            return this.ScaleToPCFunction_DMDinline200(parameter, dictAllFWValues);
        }

        /// <summary>
        /// Synchronized locks the instance, so concurrent builds cannot interleave their updates to
        /// the shared dictionaries.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure400(bool lazyLoad)
        {
            var factoryVersion = new Version(4, 0, 0);
            // The image size is registered even for a lazy load, and only on the first call per
            // version.
            if (!dictFactoryImageSizes.ContainsKey(factoryVersion))
            {
                dictFactoryImageSizes.Add(factoryVersion, C_FACTORY_IMAGE_SIZE);
            }

            if (lazyLoad == true)
            {
                return;
            }

            var factoryParameterStartAddr = 7100;
            List<int> BaseParameterFWCalcParameterIDs;
            // The out list comes back holding the IDs that the definition builder already marked
            // for base firmware calculation.
            var factoryParameterDef = this.GetParameter_DMDinline400(factoryParameterStartAddr, out BaseParameterFWCalcParameterIDs);

            foreach (KeyValuePair<int, SParameterDefinition> parameter in factoryParameterDef)
            {
                if (parameter.Value.ParameterID == 7192 || parameter.Value.ParameterID == 7194)
                {
                    parameter.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrentFullRange)).Cast<Enum>().ToList());
                }
            }

            //Werte, welche im Valid-Bit angezogen werden müssen
            BaseParameterFWCalcParameterIDs.AddRange(new int[] { 7192 }.Where(x => !BaseParameterFWCalcParameterIDs.Contains(x)));
            BaseParameterFWCalcParameterIDs.AddRange(new int[] { 7194 }.Where(x => !BaseParameterFWCalcParameterIDs.Contains(x)));
            BaseParameterFWCalcParameterIDs.AddRange(new int[] { 7161 }.Where(x => !BaseParameterFWCalcParameterIDs.Contains(x)));
            BaseParameterFWCalcParameterIDs.AddRange(new int[] { 7158, 7161, 7266 }.Where(x => !BaseParameterFWCalcParameterIDs.Contains(x)));
            BaseParameterFWCalcParameterIDs.AddRange(new int[] { 7158, 7161, 7268 }.Where(x => !BaseParameterFWCalcParameterIDs.Contains(x)));
            // Distinct removes repeated IDs, such as 7161 and 7158, which are added in more than
            // one call above.
            BaseParameterFWCalcParameterIDs = BaseParameterFWCalcParameterIDs.Distinct().ToList();

            factoryParameterDef = this.SetMinMaxDataTypeLimits(factoryParameterDef, true);

            // Removing the entry before adding it lets a repeated build replace earlier results,
            // where Add alone would throw on a duplicate key.
            if (oParameterSetDefinitionsDict.ContainsKey(factoryVersion))
            {
                oParameterSetDefinitionsDict.Remove(factoryVersion);
            }

            oParameterSetDefinitionsDict.Add(factoryVersion, this.GetFlatParameterStructure(factoryParameterDef, factoryVersion));

            if (oParameterSetDefinitions.ContainsKey(factoryVersion))
            {
                oParameterSetDefinitions.Remove(factoryVersion);
            }

            oParameterSetDefinitions.Add(factoryVersion, factoryParameterDef);

            if (ParameterBaseFWCalculation.ContainsKey(factoryVersion))
            {
                ParameterBaseFWCalculation.Remove(factoryVersion);
            }

            ParameterBaseFWCalculation.Add(factoryVersion, BaseParameterFWCalcParameterIDs);
        }
    }
}
