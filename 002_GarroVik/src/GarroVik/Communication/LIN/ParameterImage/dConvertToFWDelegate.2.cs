/*
 * Callback type that turns a PC decimal value into a long firmware value, given a dictionary of PC
 * values.
 */
namespace GarroVik.Communication.LIN.ParameterImage;

public delegate long dConvertToFWDelegate(SParameterDefinition parameter, decimal dValue,
                                          System.Collections.Generic.Dictionary<int, decimal> dictPCValues);
