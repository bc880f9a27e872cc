using System;

namespace GarroVik.Communication.DAQ.XCP
{
    /// <summary>
    /// Interface defining the different params for DAQ parameters
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IXCPDAQParameter
    {
        /// <summary>
        /// Is the parameter internal?
        /// </summary>
        bool IsInternal { get; set; }

        /// <summary>
        /// Parameter name
        /// </summary>
        string ParameterName { get; set; }

        /// <summary>
        /// Short name
        /// </summary>
        string ShortName { get; set; }

        /// <summary>
        /// Name of axis used for DAQ
        /// </summary>
        string AxisName { get; set; }

        /// <summary>
        /// Unit
        /// </summary>
        string UnitString { get; }

        /// <summary>
        /// Type of Time-Interval used for parameter (siehe CheckTimeIntervalAllowed_DAQ)
        /// </summary>
        EDAQTimeInterval DAQTimeInterval { get; set; }

        /// <summary>
        /// BaseAddress from A2L-File
        /// </summary>
        int BaseAddress { get; }

        /// <summary>
        /// AddressOffset from A2L-File
        /// </summary>
        int AddressOffset { get; }

        /// <summary>
        /// Calculated address
        /// </summary>
        int Address { get; }

        /// <summary>
        /// Signed parameter
        /// </summary>
        bool Signed { get; }

        /// <summary>
        /// Bit-Count
        /// </summary>
        int BitCount { get; set; }

        /// <summary>
        /// Used bytes
        /// </summary>
        int UsedBytes { get; }

        /// <summary>
        /// Bit-Mask for parameter
        /// </summary>
        string BitMask { get; set; }

        /// <summary>
        /// Bit-Offset derived from bit mask
        /// </summary>
        int BitOffset { get; }

        /// <summary>
        /// Function for parameter calculation based on unsigned 64-Bit start value
        /// </summary>
        /// <param name="u64Value">Start value</param>
        /// <returns>Calculated physical decimal value</returns>
        decimal Calculate(UInt64 u64Value);

        /// <summary>
        /// Function for parameter calculation based on signed 64-Bit start value
        /// </summary>
        /// <param name="lngValue">Start value</param>
        /// <returns>Calculated physical decimal value</returns>
        decimal Calculate(Int64 lngValue);

        /// <summary>
        /// Is it an ID data?
        /// </summary>
        bool IsIDData { get; }

        /// <summary>
        /// ID of ID data if used (used to distinguish if parameter needs to be read seperately or part of a ID data)
        /// </summary>
        int IDDataID { get; set; }
    }
}
