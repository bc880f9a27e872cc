using System;

#pragma warning disable 1591
namespace GarroVik.Communication.DAQ.XCP
{
    /// <summary>
    /// defines how the timestamp shall be handled
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public struct StructTimeStamp
    {
        /// <summary>
        /// TimeStamp and BlockNumber mirror the same-named fields of StructXCPDAQData.
        /// </summary>
        public UInt32 TimeStamp;
        public UInt64 BlockNumber;
        public int PacketNumber;
    }

    /// <summary>
    /// Struct for DAQData received from XCP_Client
    /// <param name="DAQList">DAQ List, where message is received</param>
    /// <param name="ODTList">ODT List, where message is received</param>
    /// <param name="BlockNumber">BlockNumber of XCP EVENT DATA FROM DAQ/ODT</param>
    /// <param name="PacketCounter">PacketCounter of XCP EVENT DATA FROM DAQ/ODT</param>
    /// <param name="TimeStamp">TimeStamp of XCP EVENT DATA FROM DAQ/ODT</param>
    /// <param name="DAQData">Raw DAQ DATA</param>
    /// </summary>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Always)]
    public struct StructXCPDAQData
    {
        /// <summary>
        /// A struct holding a byte array: copies share the same DAQData buffer, and the default
        /// value has DAQData null.
        /// </summary>
        public int DAQList;
        public int ODTList;
        public UInt64 BlockNumber;
        public int PacketCounter;
        public UInt32 TimeStamp;
        public byte[] DAQData;
    } //StructXCPDAQData
#pragma warning restore 1591
} //GarroVik.Communication.DAQ.XCP
