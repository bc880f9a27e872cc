/*
 * Converts parameter values between PC and firmware form for the 4.100.0 inline parameter set and
 * registers that set's definitions. ScaleToFWFunction_DMDinline4xx computes firmware parameters
 * 7267 and 7265 from other PC values and hands every other parameter to the 200-series converter;
 * the reverse direction is delegated entirely. BuildParameterStructure41000 records the image size
 * for version 4.100.0 and, unless loading lazily, fills combobox choices, extends the list of base
 * parameters that firmware calculations depend on, and replaces this version's entries in three
 * shared dictionaries.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        /// <summary>
        /// dictPCValues must hold 7161 and 7268 for parameter 7267, or 7161 and 7266 for 7265;
        /// otherwise the indexer throws KeyNotFoundException.
        /// </summary>
        private long ScaleToFWFunction_DMDinline4xx(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues)
        {
            decimal result = dValue;
            Convert.ToInt64(Convert.ToInt64(result));
            if (parameter.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
            {
                var i = parameter.ParameterID;
                if (i == 7267)
                {
                    // The factor is 10 when value 7161 exceeds 5, else 20. Example: 7161 = 10 and
                    // 7268 = 0 give 1023*10*10/1000/5 = 20.46, then times sqrt(2) ≈ 28.93, then
                    // times 4 ≈ 115.74, which rounds to 116. Decimal Math.Round rounds halves to
                    // even.
                    result = Math.Round(Convert.ToDecimal(Math.Pow(2, 10) - 1) * (dictPCValues[7161] > 5 ? 10 : 20) * dictPCValues[7161] / 1000 / 5 * Convert.ToDecimal(Math.Sqrt(2)) * Convert.ToDecimal(Math.Pow(2, 2)) * Convert.ToDecimal(Math.Pow(2, Convert.ToDouble(dictPCValues[7268]))));
                }
                else if (i == 7265)
                {
                    // Value 7266 is an extra power-of-two exponent on the 2^9 factor, so each step
                    // up doubles the result before rounding.
                    result = Math.Round(5.0M / (Convert.ToDecimal(Math.Pow(2, 10) - 1) * (dictPCValues[7161] > 5 ? 10 : 20) * dictPCValues[7161] / 1000) / (1000.0M / Convert.ToDecimal(Math.Sqrt(3))) * Convert.ToDecimal(Math.Pow(2, 9) * Math.Pow(2, Convert.ToDouble(dictPCValues[7266]))));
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
            // Only 7267 and 7265 reach this point. A nonzero Scaling divides through double by
            // 2^Scaling; for example, Scaling 2 turns 116 into 29.
            if (parameter.Scaling != 0)
            {
                result = Convert.ToDecimal(Convert.ToDouble(result) / Math.Pow(2, parameter.Scaling));
            }
            // A zero multiplier means no multiplier, so the step is skipped rather than zeroing
            // the value.
            if (parameter.Multiplier != Decimal.Zero)
            {
                result *= parameter.Multiplier;
            }
            // The cast truncates toward zero any fraction left by the scaling or the multiplier.
            return (long)result;
        }

        private decimal ScaleToPCFunction_DMDinline4xx(SParameterDefinition parameter, Dictionary<int, long> dictAllFWValues)
        {
            return ScaleToPCFunction_DMDinline200(parameter, dictAllFWValues);
        }


        /// <summary>
        /// The lock covers the whole build, so concurrent calls cannot interleave their updates to
        /// the shared dictionaries.
        /// </summary>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure41000(bool lazyLoad)
        {
            var nStartPara = 7100;
            Version version = new Version(4, 100, 0);
            // The image size is registered even in lazy mode, because it happens before the early
            // return.
            if (!dictFactoryImageSizes.ContainsKey(version))
            {
                base.dictFactoryImageSizes.Add(version, C_FACTORY_IMAGE_SIZE);
            }
            if (lazyLoad)
            {
                return;
            }
            List<int> lstBaseParameterFWCalc;
            SortedList<int, SParameterDefinition> sortedList = GetParameter_DMDinline41000(nStartPara, out lstBaseParameterFWCalc);
            foreach (KeyValuePair<int, SParameterDefinition> item in sortedList)
            {
                int iParameterID = item.Value.ParameterID;
                // Only 7192 and 7194 get the full-range charge/discharge enum values as combobox
                // choices.
                if (iParameterID == 7192 || iParameterID == 7194)
                {
                    item.Value.ComboboxElements.AddRange(from Enum x in Enum.GetValues(typeof(EChargeDischargeCurrentFullRange)).Cast<Enum>() select x);
                    continue;
                }
            }
            lstBaseParameterFWCalc.AddRange(from x in new int[1] { 7192 }
                                            where !lstBaseParameterFWCalc.Contains(x)
                                            select x);
            lstBaseParameterFWCalc.AddRange(from x in new int[1] { 7194 }
                                            where !lstBaseParameterFWCalc.Contains(x)
                                            select x);
            lstBaseParameterFWCalc.AddRange(from x in new int[1] { 7161 }
                                            where !lstBaseParameterFWCalc.Contains(x)
                                            select x);
            // IDs 7158, 7161, 7266 and 7268 include the inputs the 4xx formulas read, so they are
            // kept as calculation bases.
            lstBaseParameterFWCalc.AddRange(from x in new int[3] { 7158, 7161, 7266 }
                                            where !lstBaseParameterFWCalc.Contains(x)
                                            select x);
            lstBaseParameterFWCalc.AddRange(from x in new int[3] { 7158, 7161, 7268 }
                                            where !lstBaseParameterFWCalc.Contains(x)
                                            select x);
            // Distinct also removes duplicates that were already in the list returned by
            // GetParameter_DMDinline41000.
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();
            sortedList = SetMinMaxDataTypeLimits(sortedList, true);
            // Removing before adding lets a rebuild of the same version replace its entries
            // instead of throwing on a duplicate key.
            if (oParameterSetDefinitionsDict.ContainsKey(version))
            {
                oParameterSetDefinitionsDict.Remove(version);
            }
            oParameterSetDefinitionsDict.Add(version, GetFlatParameterStructure(sortedList, version));
            if (oParameterSetDefinitions.ContainsKey(version))
            {
                oParameterSetDefinitions.Remove(version);
            }
            oParameterSetDefinitions.Add(version, sortedList);
            if (base.ParameterBaseFWCalculation.ContainsKey(version))
            {
                base.ParameterBaseFWCalculation.Remove(version);
            }
            base.ParameterBaseFWCalculation.Add(version, lstBaseParameterFWCalc);
        }
        
    }
}
