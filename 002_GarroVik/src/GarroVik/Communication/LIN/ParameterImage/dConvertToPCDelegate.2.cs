/*
 * Reverse callback: returns a decimal PC value from a parameter definition and all firmware
 * values.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public delegate decimal dConvertToPCDelegate(SParameterDefinition parameter,
                                             System.Collections.Generic.Dictionary<int, long> dictAllFWValues);
