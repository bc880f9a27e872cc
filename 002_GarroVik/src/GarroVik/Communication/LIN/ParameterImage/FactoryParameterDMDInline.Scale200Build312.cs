/*
 * Converts DMD inline 200 parameter values between the PC form shown to the user and the raw FW
 * form, and registers the parameter structure for software version 3.12.0.
 * ScaleToFWFunction_DMDinline200 takes one PC value, plus the dictionary of all PC values for the
 * parameters derived from others, and returns a long. ScaleToPCFunction_DMDinline200 reverses this
 * from the dictionary of all FW values and hands the result to ScaleToPCFunction.
 * BuildParameterStructure312 fills the version-keyed dictionaries that the class shares, including
 * the list of parameter IDs that the derived values depend on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;

namespace GarroVik.Communication.LIN.ParameterImage
{
    #region Implementations

    /// <summary>
    /// Contains helper methods to read, scale, write and verify DMD inline 200 factory parameter.
    /// </summary>
    public partial class FactoryParameterDMDInline : FactoryParameterDMS
    {
        #region Implement abstract functions

        /// <summary>
        /// Function to scale pc value to fw for each parameter mentioned in <c>ParameterFWCalculation</c>.
        /// </summary>
        /// <param name="parameter">The parameter definition from DMS ParameterLib</param>
        /// <param name="dValue">Value which should be scaled to fw unit</param>
        /// <param name="dictPCValues">Contains all pc values</param>
        /// <returns>The parameter from pc converted to fw</returns>
        internal long ScaleToFWFunction_DMDinline200(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues)
        {
            #region Code

            // Starts from the incoming value, so parameters that match no special case below pass
            // straight to the generic Scaling and Multiplier steps.
            decimal dConvertedValue = dValue;

            Convert.ToInt64(Convert.ToInt64(dConvertedValue));

            if (parameter.ParamClassificationEn == EParameterClassification.FW_PARAMETER)
            {
                // FW parameters 7193 and 7195 are not entered directly: each takes Item2 of the
                // ChargeDischargeCurrentFullRangeLookup entry selected by the PC value of its base
                // parameter, converted to 0 or 1.
                if (parameter.ParameterID == 7193)
                {
                    dConvertedValue = Convert.ToDecimal(ChargeDischargeCurrentFullRangeLookup[(EChargeDischargeCurrentFullRange)(int)dictPCValues[DMDInline200FWParameter.BaseChargeDischargeCurrent.ID]].Item2);
                }
                else if (parameter.ParameterID == 7195)
                {
                    dConvertedValue = Convert.ToDecimal(ChargeDischargeCurrentFullRangeLookup[(EChargeDischargeCurrentFullRange)(int)dictPCValues[DMDInline200FWParameter.DeenergizationCurrent.ID]].Item2);
                }
                else if (parameter.ParameterID == DMDInline200FWParameter.BaseControllerResistanceBCR.ID)
                {
                    // The value is 10 when the shunt resistor PC value, converted to an int, is
                    // above 5, and 20 otherwise; for example, a shunt of 4 gives 20.
                    dConvertedValue = Convert.ToDecimal((Convert.ToInt32(dictPCValues[DMDInline200FWParameter.ShuntResistorValue.ID])) > 5 ? 10 : 20);
                }
                else if (parameter.ParameterID == 7265)
                {
                    // Takes the gain as 10 or 20 from the shunt value S, as above, with the
                    // exponent from PC value 7266, then rounds 5 / (1023 * gain * S / 1000) *
                    // 0.512 * 2^exponent * sqrt(3) to an integer; for example, S = 10 with
                    // exponent 5 gives 5/102.3 * 16.384 * 1.732 ≈ 1.39, which rounds to 1.
                    dConvertedValue = Math.Round(5.0m / ((decimal)(Math.Pow(2, 10) - 1) * ((dictPCValues[DMDInline200FWParameter.ShuntResistorValue.ID]) > 5 ? 10 : 20) * (dictPCValues[DMDInline200FWParameter.ShuntResistorValue.ID]) / 1000.0m) * (decimal)(1e-3 * Math.Pow(2, 9) * Math.Pow(2, (double)dictPCValues[7266])) * (decimal)Math.Sqrt(3));
                }
                else if (parameter.ParameterID == 7267)
                {
                    // Same denominator as the branch above, with the exponent taken from PC value
                    // 7268 and no sqrt(3): S = 10 with exponent 0 gives 5/102.3 * 512 * 10 ≈
                    // 250.2, which rounds to 250.
                    dConvertedValue = Math.Round(5.0m / ((decimal)(Math.Pow(2, 10) - 1) * ((dictPCValues[DMDInline200FWParameter.ShuntResistorValue.ID]) > 5 ? 10 : 20) * (dictPCValues[DMDInline200FWParameter.ShuntResistorValue.ID]) / 1000.0m) * (decimal)Math.Pow(2, 9) * (decimal)Math.Pow(2, (double)dictPCValues[7268]) * 10);
                }
            }
            else
            {
                if (parameter.ParameterID == DMDInline200FWParameter.BaseChargeDischargeCurrent.ID)
                {
                    // The user-facing base parameter stores Item1 of the same lookup entry, so the
                    // PC enum choice is split into two FW values: Item1 here and Item2 under ID
                    // 7193.
                    dConvertedValue = Convert.ToDecimal(ChargeDischargeCurrentFullRangeLookup[(EChargeDischargeCurrentFullRange)(int)dictPCValues[DMDInline200FWParameter.BaseChargeDischargeCurrent.ID]].Item1);
                }
                else if (parameter.ParameterID == DMDInline200FWParameter.DeenergizationCurrent.ID)
                {
                    dConvertedValue = Convert.ToDecimal(ChargeDischargeCurrentFullRangeLookup[(EChargeDischargeCurrentFullRange)(int)dictPCValues[DMDInline200FWParameter.DeenergizationCurrent.ID]].Item1);
                }
                else if (parameter.ParameterID == DMDInline200FWParameter.InputReferenceResistor.ID)
                {
                    // Simplifies to round(value * 1023 / 100); a value of 10 gives 102.3, which
                    // rounds to 102.
                    dConvertedValue = (decimal)Math.Round((double)(5 * dConvertedValue / 100) / (5.0d / (Math.Pow(2, 10) - 1)));
                }
            }

            // A positive Scaling divides by 2^Scaling, for example 40 with Scaling 3 gives 5, and
            // a negative one multiplies; this runs after the special cases, so it applies to them
            // too.
            if (parameter.Scaling != 0)
            {
                dConvertedValue = (decimal)((double)dConvertedValue / Math.Pow(2, parameter.Scaling));
            }

            // A zero Multiplier means no multiplier, so it is skipped rather than forcing the
            // result to 0.
            if (parameter.Multiplier != decimal.Zero)
            {
                dConvertedValue = dConvertedValue * parameter.Multiplier;
            }

            // The cast truncates toward zero, so 5.9 becomes 5.
            return (long)dConvertedValue;

            #endregion Code
        }

        /// <summary>
        /// Function to scale fw value to pc for each parameter mentioned in <c>ParameterFWCalculation</c>.
        /// </summary>
        /// <param name="parameter">The parameter definition from DMS ParameterLib</param>
        /// <param name="dictAllFWValues">Contains all FW values</param>
        /// <returns>The parameter from fw converted to pc</returns>
        internal decimal ScaleToPCFunction_DMDinline200(SParameterDefinition parameter, Dictionary<int, long> dictAllFWValues)
        {
            #region Code

            // A parameter with no FW value in the dictionary starts at 0 instead of throwing.
            decimal dConvertedValue = Convert.ToDecimal(Convert.ToDecimal(Convert.ToInt64(dictAllFWValues.ContainsKey(parameter.ParameterID) ? dictAllFWValues[Convert.ToInt32(parameter.ParameterID)] : 0)));

            if (parameter.ParameterID == DMDInline200FWParameter.BaseChargeDischargeCurrent.ID)
            {
                // Unlike the step above, these lookups index the dictionary directly, so both the
                // base ID and 7193 must be present or a KeyNotFoundException is thrown.
                var baseChargeDischargeCurrent_baseChargeDischargeCurrentFullRange = Convert.ToInt64(dictAllFWValues[DMDInline200FWParameter.BaseChargeDischargeCurrent.ID]);
                var baseChargeDischargeCurrent_baseChargeDischargeResRange = Convert.ToBoolean(dictAllFWValues[7193]);

                // Finds the first enum key whose Item1 and Item2 both match the two FW values,
                // reversing the split made when scaling to FW. If no entry matches, the raw FW
                // value is kept.
                foreach (var e in ChargeDischargeCurrentFullRangeLookup)
                {
                    if (e.Value.Item1 == baseChargeDischargeCurrent_baseChargeDischargeCurrentFullRange && e.Value.Item2 == baseChargeDischargeCurrent_baseChargeDischargeResRange)
                    {
                        dConvertedValue = Convert.ToDecimal(e.Key);

                        break;
                    }
                }
            }
            else if (parameter.ParameterID == DMDInline200FWParameter.DeenergizationCurrent.ID)
            {
                // Same reverse lookup, using the DeenergizationCurrent FW value paired with 7195.
                var BaseChargeDischargeCurrentFullRange = Convert.ToInt64(dictAllFWValues[DMDInline200FWParameter.DeenergizationCurrent.ID]);
                var BaseChargeDischargeCurrentRangeMax = Convert.ToBoolean(dictAllFWValues[7195]);

                foreach (var e in ChargeDischargeCurrentFullRangeLookup)
                {
                    if (e.Value.Item1 == BaseChargeDischargeCurrentFullRange && e.Value.Item2 == BaseChargeDischargeCurrentRangeMax)
                    {
                        dConvertedValue = Convert.ToDecimal(e.Key);

                        break;
                    }
                }
            }
            else if (parameter.ParameterID == DMDInline200FWParameter.InputReferenceResistor.ID)
            {
                // Inverse of the FW conversion: 102 * 5/1023 * 100 / 5 ≈ 9.97, rounded to the
                // parameter's NumericPrecision.
                dConvertedValue = Convert.ToDecimal(Math.Round((double)dConvertedValue * (5.0d / ((double)Math.Pow(2, 10) - 1)) * 100 / 5, parameter.NumericPrecision));
            }
            else if (parameter.ParameterID == 7157)
            {
                // Complete Angle in degree / Sample Length
                dConvertedValue = dConvertedValue * 360;
            }
            else if (parameter.ParameterID == 7198)
            {
                // Same factor of 360 as 7157.
                dConvertedValue = dConvertedValue * 360;
            }
            else if (parameter.ParameterID == 7204)
            {
                // Divides by 128; for example, 256 gives 2, rounded to NumericPrecision.
                dConvertedValue = Convert.ToDecimal(Math.Round((double)dConvertedValue / Math.Pow(2, 7), parameter.NumericPrecision));
            }

            else if (parameter.ParameterID == 7213)
            {
                // Reduces to 1000 * value - 1000 + 1; for example, 2 gives 1001.
                dConvertedValue = (decimal)(((double)dConvertedValue * Math.Pow(2, 6) * 1000 - Math.Pow(2, 6) * 1000 + 1 * Math.Pow(2, 6)) / Math.Pow(2, 6));

            }
            // The special cases above only prepare an intermediate value, and every branch ends in
            // this shared call.
            return ScaleToPCFunction(parameter, dConvertedValue);

            #endregion Code
        }

        #endregion ImplementAbstractFunctions

        #region Protected Methods

        /// <summary>
        /// Build the DMDInline200 parameter structure.
        /// </summary>
        /// <param name="lazyLoad">TRUE to only register the factory image size without building the parameter structure</param>
        [MethodImpl(MethodImplOptions.Synchronized)]
        private void BuildParameterStructure312(bool lazyLoad)
        {
            // Receives the dependency IDs that GetParameter_DMDinline312 reports, and is extended
            // below.
            List<int> lstBaseParameterFWCalc;
            var deviceTypeIDOffset = 7100;

            // Every dictionary filled here is keyed by this version, which ties the structure to
            // software version 3.12.0.
            var dmdInline200SWVersion = new Version(3, 12, 0);

            // Setting max image size for this swVersion
            if (!dictFactoryImageSizes.ContainsKey(dmdInline200SWVersion))
            {
                // Runs before the lazyLoad check, so the image size is registered even when the
                // structure is not built.
                dictFactoryImageSizes.Add(dmdInline200SWVersion, C_FACTORY_IMAGE_SIZE);
            }

            // Check if we should not map and local application parameter
            if (lazyLoad)
            {
                // Leaves parameter definitions, flat structure and FW calculation list unchanged
                // for this version.
                return;
            }

            // Get parameter and create data type boundaries

            var parameterSetDefinitions = GetParameter_DMDinline312(deviceTypeIDOffset, out lstBaseParameterFWCalc);

            // Both current parameters are offered as combo boxes listing every
            // EChargeDischargeCurrentFullRange value, matching the enum casts used when scaling.
            foreach (var item in parameterSetDefinitions)
            {
                if ((item.Value.ParameterID == DMDInline200FWParameter.BaseChargeDischargeCurrent.ID) || (item.Value.ParameterID == DMDInline200FWParameter.DeenergizationCurrent.ID))
                {
                    item.Value.ComboboxElements.AddRange(Enum.GetValues(typeof(EChargeDischargeCurrentFullRange)).Cast<Enum>().ToList());
                }
            }

            // These lines add the parameters that the FW scaling reads from other values: both
            // current parameters, the shunt resistor, BCR, and exponents 7266 and 7268.
            lstBaseParameterFWCalc.AddRange(new int[] { DMDInline200FWParameter.BaseChargeDischargeCurrent.ID }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { DMDInline200FWParameter.DeenergizationCurrent.ID }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { DMDInline200FWParameter.ShuntResistorValue.ID }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { DMDInline200FWParameter.BaseControllerResistanceBCR.ID, DMDInline200FWParameter.ShuntResistorValue.ID, 7266 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));
            lstBaseParameterFWCalc.AddRange(new int[] { DMDInline200FWParameter.BaseControllerResistanceBCR.ID, DMDInline200FWParameter.ShuntResistorValue.ID, 7268 }.Where(x => !lstBaseParameterFWCalc.Contains(x)));

            // Distinct keeps each ID only once, even where an array above repeats
            // ShuntResistorValue.
            lstBaseParameterFWCalc = lstBaseParameterFWCalc.Distinct().ToList();  // Make base calculation parameter collection distinct

            // Set the data type boundaries once for later smaller peek to speed up the creation of the dictonary and better update to factor image array.
            parameterSetDefinitions = SetMinMaxDataTypeLimits(parameterSetDefinitions, true);

            // Create flat parameter structure
            if (oParameterSetDefinitionsDict.ContainsKey(dmdInline200SWVersion))
            {
                // Removing before adding replaces any earlier build for this version instead of
                // throwing on a duplicate key; the same pattern follows for the other two
                // dictionaries.
                oParameterSetDefinitionsDict.Remove(dmdInline200SWVersion);
            }

            oParameterSetDefinitionsDict.Add(dmdInline200SWVersion, GetFlatParameterStructure(parameterSetDefinitions, dmdInline200SWVersion));

            // Add base parameter pool for application
            if (oParameterSetDefinitions.ContainsKey(dmdInline200SWVersion))
            {
                oParameterSetDefinitions.Remove(dmdInline200SWVersion);
            }

            oParameterSetDefinitions.Add(dmdInline200SWVersion, parameterSetDefinitions);

            if (ParameterBaseFWCalculation.ContainsKey(dmdInline200SWVersion))
            {
                ParameterBaseFWCalculation.Remove(dmdInline200SWVersion);
            }

            ParameterBaseFWCalculation.Add(dmdInline200SWVersion, lstBaseParameterFWCalc);
        }

        #endregion Protected Methods
    }

    #endregion Implementations
}
