/*
 * Converts PC-side decimal values into firmware integers for the 5xx inline variant. Two firmware
 * parameters, 7267 and 7265, get their own formulas built from other PC values. Every other
 * parameter, and the whole firmware-to-PC direction, is handed to the 200 variant's functions.
 */
using System;
using System.Collections.Generic;

using de.lorrezo.LIN.Devices;


namespace GarroVik.Communication.LIN.ParameterImage {
    public partial class FactoryParameterDMDInline : FactoryParameterDMS {

        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
        public enum EInternalProductVariant_DynamicMotionInline : int {
            STANDARD = 0,
            REGULAR = 1,
            HIGH_SPEED = 2
        }

        private Int64 ScaleToFWFunction_DMDinline5xx(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues) {

            decimal dResultValue = dValue;
            Int64 iResulttValue = Convert.ToInt64(Convert.ToInt64(dResultValue));

            if (parameter.ParamClassificationEn == EParameterClassification.FW_PARAMETER) {
                // For 7267 and 7265 the result ignores dValue and comes only from dictPCValues.
                // Keys 7161, and 7268 or 7266, must be present or the indexer throws. The factor
                // is 10 when 7161 exceeds 5, otherwise 20; for example, 7161 = 3 selects 20.
                if (parameter.ParameterID == 7267) {
                    // IOutMax
                    dResultValue = (decimal)Math.Round(((decimal)(Math.Pow(2, 10) - 1)) * (dictPCValues[7161] > 5 ? (decimal)10 : (decimal)20) * dictPCValues[7161] / 1000 / (decimal)5 * (decimal)Math.Sqrt(2) * (decimal)Math.Pow(2, 2) * (decimal)Math.Pow(2, (double)dictPCValues[7268]));
                } else if (parameter.ParameterID == 7265) {
                    // ItCMDyn
                    dResultValue = (decimal)Math.Round((decimal)5 / ((decimal)(Math.Pow(2, 10) - 1) * (decimal)(dictPCValues[7161] > 5 ? 10 : 20) * dictPCValues[7161] / 1000) / (1000 / (decimal)Math.Sqrt(3)) * (decimal)(Math.Pow(2, 9) * Math.Pow(2, (double)dictPCValues[7266])));
                } else {
                    // Standard
                    return ScaleToFWFunction_DMDinline200(parameter, dValue, dictPCValues);
                }
            } else {
                // Standard
                return ScaleToFWFunction_DMDinline200(parameter, dValue, dictPCValues);
            }

            // Divides by 2 to the power Scaling, so Scaling 2 turns 400 into 100; a Scaling of
            // zero skips this step.
            if (parameter.Scaling != 0) {
                dResultValue = (decimal)((double)dResultValue / Math.Pow(2, (double)(parameter.Scaling)));
            }
            if (parameter.Multiplier != 0) {				// Multiply value with multiplier
                dResultValue = dResultValue * parameter.Multiplier;
            }

            // The decimal-to-Int64 cast truncates toward zero and throws OverflowException when
            // the value is out of range.
            iResulttValue = (Int64)dResultValue;

            return iResulttValue;
        }

        private decimal ScaleToPCFunction_DMDinline5xx(SParameterDefinition parameter, Dictionary<int, Int64> dictAllFWValues) {
            // Same as standard
            return ScaleToPCFunction_DMDinline200(parameter, dictAllFWValues);
        }
    }
}
