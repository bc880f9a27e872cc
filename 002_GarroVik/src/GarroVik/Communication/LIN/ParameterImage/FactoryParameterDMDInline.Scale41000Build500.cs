using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.LIN.ParameterImage
{
    /// <summary>
    /// Factory parameter class for DMD-inline logic kit
    /// It contains the factory parameters on DMD-inline logic kit
    /// </summary>
    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        /// <summary>
        /// Converts PC user values to FW values for the DMD-inline logic kit.
        /// </summary>
        /// <param name="parameter">The current parameter.</param>
        /// <param name="dValue">The current PC user value.</param>
        /// <param name="dictPCValues">The dictionary containing all PC user values by ParameterID.</param>
        /// <returns>The FW value of the given parameter.</returns>
        private long ScaleToFWFunction_DMDinline41000(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues)
        {
            var decimalValue = dValue;
            var valueAsLong = Convert.ToInt64(Convert.ToInt64(decimalValue));

            if (parameter.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
            {
                if (parameter.ParameterID == 7267)
                {
                    // The current limit for parameter 7267 is 1023 * (10 if 7161 > 5, else 20) *
                    // 7161 / 1000 / 5 * sqrt(2) * 4 * 2^(7268), rounded. With 7161 = 4 and 7268 =
                    // 0 that is 1023 * 20 * 4 / 1000 / 5 * 1.414 * 4, about 92.6, rounded to 93.
                    // Both 7161 and 7268 must be present in dictPCValues, or the lookup throws.
                    decimalValue = Math.Round((Convert.ToDecimal(Math.Pow(2, 10)) - 1) * ((dictPCValues[7161] > 5) ? 10 : 20) * dictPCValues[7161] / 1000 / Convert.ToDecimal(5) * Convert.ToDecimal(Math.Sqrt(2)) * Convert.ToDecimal(Math.Pow(2, 2)) * Convert.ToDecimal(Math.Pow(2, Convert.ToDouble(dictPCValues[7268]))));
                }
                else
                {
                    // Only parameter 7267 has its own formula here. All other FW parameters use
                    // the 2.0.0 conversion unchanged.
                    return ScaleToFWFunction_DMDinline200(parameter, dValue, dictPCValues);
                }
            }
            else
            {
                // Non-FW parameters skip the current limit formula and the scaling below.
                return ScaleToFWFunction_DMDinline200(parameter, dValue, dictPCValues);
            }

            // Scaling
            if (parameter.Scaling != 0)
            {
                // Scaling divides by 2^Scaling and passes through double, so precision beyond
                // double is lost. A Scaling of 3 divides 800 down to 100.
                decimalValue = Convert.ToDecimal(Convert.ToDouble(decimalValue) / Math.Pow(2, Convert.ToDouble(parameter.Scaling)));
            }

            // Multiplikator
            if (parameter.Multiplier != decimal.Zero)
            {
                // A zero multiplier means no multiplier, so the value is left unchanged instead of
                // becoming zero.
                decimalValue = decimalValue * parameter.Multiplier;
            }

            // The cast truncates toward zero, so 92.9 becomes 92. The rounding is applied only to
            // the formula result, before scaling.
            valueAsLong = (long)decimalValue;
            return Convert.ToInt64(valueAsLong);
        }

        /// <summary>
        /// Converts FW values to PC user values for the DMD-inline logic kit.
        /// </summary>
        /// <param name="parameter">The parameter definition of the parameter.</param>
        /// <param name="dictAllFWValues">The dictionary containing all FW values by ParameterID.</param>
        /// <returns>The PC value of the given parameter.</returns>
        private decimal ScaleToPCFunction_DMDinline41000(SParameterDefinition parameter, Dictionary<int, long> dictAllFWValues)
        {
            // The same as in DMD-inline 2.0.0
            return ScaleToPCFunction_DMDinline200(parameter, dictAllFWValues);
        }

        /// <summary>
        /// Builds the nested parameter structure for the DMD-inline logic kit.
        /// </summary>
        /// <param name="lazyLoad">If true, only the factory image size is registered. If false, the parameter structure is built as well.</param>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure500(bool lazyLoad)
        {
            List<int> lstBaseParameterFWCalc;
            var iDescParamID = 7100;

            var oVersion = new Version(5, 0, 0);

            // Add image size
            if (!dictFactoryImageSizes.ContainsKey(oVersion))
            {
                // The image size is registered even under lazy loading, so the size is known
                // before the tables are built.
                dictFactoryImageSizes.Add(oVersion, C_FACTORY_IMAGE_SIZE);
            }

            // With lazy loading only the image size is registered
            if (lazyLoad)
            {
                return;
            }

            // Fill the sorted parameter definition list with the parameters
            var oParameterDictionary = GetParameter_DMDinline500(iDescParamID, out lstBaseParameterFWCalc);

            foreach (var item in oParameterDictionary)
            {
                // Only the logic test parameters EP1 and EP2 get the full range of charge and
                // discharge current choices.
                if ((item.Value.ParameterID == 7192) || (item.Value.ParameterID == 7194)) // Logik test Parameters EP1 and EP2
                {
                    item.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrentFullRange)).Cast<Enum>().ToList());
                }
            }

            // These parameters are the inputs of FW calculations, including 7161 and 7268 for the
            // current limit. Each one is added only if it is missing.
            lstBaseParameterFWCalc.AddRange(new int[] { 7192 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { 7194 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { 7161 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7266 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { 7158, 7161, 7268 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            // Distinct also removes duplicates that were already in the list returned by
            // GetParameter_DMDinline500.
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();

            oParameterDictionary = SetMinMaxDataTypeLimits(oParameterDictionary, true);

            // Each version entry is removed before it is added, so a rebuild replaces the old
            // tables instead of throwing on a duplicate key.
            if (oParameterSetDefinitionsDict.ContainsKey(oVersion))
            {
                oParameterSetDefinitionsDict.Remove(oVersion);
            }
            oParameterSetDefinitionsDict.Add(oVersion, GetFlatParameterStructure(oParameterDictionary, oVersion));

            // Add the nested parameter structure to the dict with its version
            if (oParameterSetDefinitions.ContainsKey(oVersion))
            {
                oParameterSetDefinitions.Remove(oVersion);
            }

            oParameterSetDefinitions.Add(oVersion, oParameterDictionary);

            // Add the base parameters for the FW calculation to the dict with its version
            if (ParameterBaseFWCalculation.ContainsKey(oVersion))
            {
                ParameterBaseFWCalculation.Remove(oVersion);
            }

            ParameterBaseFWCalculation.Add(oVersion, lstBaseParameterFWCalc);
        }
    }
}
