using System;

namespace GarroVik.Communication.DAQ.XCP
{
    /// <summary>
    /// Interface defining the different params for ODT-Position
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public interface IXCPDAQMeasurement
    {
        /// <summary>
        /// Reference to parameter
        /// </summary>
        IXCPDAQParameter IXCPDAQParameter { get; }

        /// <summary>
        /// Index of DAQ list where measurement is used
        /// </summary>
        int DAQListIndex { get; set; }

        /// <summary>
        /// Index of ODT list where measurement is used
        /// </summary>
        int ODTListNumber { get; set; }

        /// <summary>
        /// Index of ODT entry where measurement is used
        /// </summary>
        int ODTEntryNumber { get; set; }

        /// <summary>
        /// Index of byte where the measurement starts inside ODT entry
        /// </summary>
        int ODTEntryByteIndex { get; set; }

        /// <summary>
        /// Get number of bytes from ODT-Entry used based on GranularityODTEntrySize_DAQ
        /// </summary>
        /// <param name="iGranularityODTEntrySize_DAQ">GranularityODTEntrySize_DAQ from XCP-Init commands</param>
        /// <returns></returns>
        int GetODTEntryByteCount(int iGranularityODTEntrySize_DAQ);

        /// <summary>
        /// Text representation of the measurement
        /// </summary>
        /// <returns></returns>
        string ToString();
    } //IXCPDAQMeasurement
} //GarroVik.Communication.DAQ.XCP
