/*
 * Signature that turns a decimal PC value into a long FW value.
 */
using System.Collections.Generic;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public delegate long dConvertToFWDelegate(SParameterDefinition parameter, decimal dValue, Dictionary<int, decimal> dictPCValues);
}
