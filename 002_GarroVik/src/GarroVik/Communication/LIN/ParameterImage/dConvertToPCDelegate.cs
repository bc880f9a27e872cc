/*
 * Signature that rebuilds a decimal PC value from long FW values.
 */
using System.Collections.Generic;

namespace GarroVik.Communication.LIN.ParameterImage
{
    public delegate decimal dConvertToPCDelegate(SParameterDefinition parameter, Dictionary<int, long> dictAllFWValues);
}
