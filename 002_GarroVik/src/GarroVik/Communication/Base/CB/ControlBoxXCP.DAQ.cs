/*
 * Sends the XCP data acquisition commands of a control box and collects the packets it sends back.
 * Each command method packs its parameters into a byte array, with 16-bit values low byte first,
 * and passes it to XCPCommand. Methods that read a reply decode it into one of the structs
 * declared here, or into an out value, and leave the default when the command fails or the reply
 * is short. ReadDataAll first empties the shared read queue, then reads raw packets, strips the
 * bus framing with UnframePacket and tags each packet with the number of the call.
 * XCPStartStopSynch clears or drains that queue around the start/stop command, and the two static
 * Check methods sort a packet into error or positive response by its PID byte.
 */
using System;
using System.Collections.Generic;
using GarroVik.Communication.Base.DataTypes;

namespace GarroVik.Communication.Base.CB
{
    /// <summary>
    /// XCP data acquisition part of ControlBoxXCP (used by DAQ.XCP.XCPDAQ): the DAQ list set-up commands
    /// and the raw DAQ packets read from the bus.
    /// </summary>
    public partial class ControlBoxXCP
    {
        #region "DAQ command codes"

        protected const byte CC_SET_DAQ_PTR = 0xE2;
        protected const byte CC_WRITE_DAQ = 0xE1;
        protected const byte CC_SET_DAQ_LIST_MODE = 0xE0;
        protected const byte CC_START_STOP_DAQ_LIST = 0xDE;
        protected const byte CC_START_STOP_SYNCH = 0xDD;
        protected const byte CC_GET_DAQ_CLOCK = 0xDC;
        protected const byte CC_GET_DAQ_PROCESSOR_INFO = 0xDA;
        protected const byte CC_GET_DAQ_RESOLUTION_INFO = 0xD9;
        protected const byte CC_FREE_DAQ = 0xD6;
        protected const byte CC_ALLOC_DAQ = 0xD5;
        protected const byte CC_ALLOC_ODT = 0xD4;
        protected const byte CC_ALLOC_ODT_ENTRY = 0xD3;

        public const int C_MAX_SUPPORTED_DAQLISTS = 16;

        #endregion

        #region "DAQ structures"

        /// <summary>One packet as read from the bus, with its place in the read order.</summary>
        public struct StructBlockData
        {
            /// <summary>
            /// Leaves BlockNr at 0; ReadDataAll numbers its calls from 1, so a BlockNr of 0 never
            /// comes from that count.
            /// </summary>
            public StructBlockData(byte[] aDataBlock, int iPacketCounter) : this(aDataBlock, iPacketCounter, 0)
            {
            }

            public StructBlockData(byte[] aDataBlock, int iPacketCounter, ulong u64BlockNr)
            {
                this.DataBlock = aDataBlock;
                this.PacketCounter = iPacketCounter;
                this.BlockNr = u64BlockNr;
            }

            public byte[] DataBlock { get; set; }

            /// <summary>Number of the ReadDataAll call the packet came with.</summary>
            public ulong BlockNr { get; set; }

            public int PacketCounter { get; private set; }

            /// <summary>
            /// PacketCounter has a private setter, so this is the only way to renumber a packet
            /// after construction; being a struct method, it changes only the value it is called
            /// on, so a copy taken out of an array leaves the array element as it was.
            /// </summary>
            public void SetPacketCounter(int iPacketCounter)
            {
                this.PacketCounter = iPacketCounter;
            }
        }

        public struct StructConnectInfo
        {
            public ERESOURCE Resource { get; set; }
            public byte CommModeBasic { get; set; }
            public int MaxCommandTransferObjectSize { get; set; }
            public int MaxDataTransferObjectSize { get; set; }
            public byte ProtocolLayerVersion { get; set; }
            public byte TransportLayerVersion { get; set; }
        }

        public struct StructGetStatusInfo
        {
            public byte SessionStatus { get; set; }
            public ERESOURCE ResourceProtectionStatus { get; set; }
            public ushort SessionConfigurationID { get; set; }
        }

        public struct StructGetCommModeInfo
        {
            public ECOMM_MODE_OPTIONALS CommModeOptional { get; set; }
            public byte MaxBS { get; set; }
            public byte MinSeparationTime { get; set; }
            public byte QueueSize { get; set; }
            public byte DriverVersion { get; set; }
        }

        public struct StructGetDAQProcessorInfo
        {
            public struct StructDAQProperties
            {
                public StructDAQProperties(StructDAQProperties oOther)
                {
                    this = oOther;
                }

                /// <summary>
                /// Decodes the properties byte bit by bit: bit 0 dynamic configuration, bit 1
                /// prescaler, bit 2 resume, bit 3 bit stim, bit 4 timestamp, bit 5 PID off; bits 6
                /// and 7 are ignored. Example: 0x11 sets only DAQ_CONFIG_TYPE_DYNAMIC and
                /// Timestamp_SUPPORTED.
                /// </summary>
                public StructDAQProperties(byte bValue)
                {
                    this.DAQ_CONFIG_TYPE_DYNAMIC = (bValue & 0x01) != 0;
                    this.PRESCALER_SUPPORTED = (bValue & 0x02) != 0;
                    this.RESUME_SUPPORTED = (bValue & 0x04) != 0;
                    this.BIT_STIM_SUPPORTED = (bValue & 0x08) != 0;
                    this.Timestamp_SUPPORTED = (bValue & 0x10) != 0;
                    this.PID_OFF_SUPPORTED = (bValue & 0x20) != 0;
                }

                public bool DAQ_CONFIG_TYPE_DYNAMIC { get; set; }
                public bool PRESCALER_SUPPORTED { get; set; }
                public bool RESUME_SUPPORTED { get; set; }
                public bool BIT_STIM_SUPPORTED { get; set; }
                public bool Timestamp_SUPPORTED { get; set; }
                public bool PID_OFF_SUPPORTED { get; set; }
            }

            public struct StructDAQKeyByte
            {
                /// <summary>
                /// Splits the key byte: bits 0-3 optimisation type, bits 4-5 address extension,
                /// bits 6-7 identification type. Example: 0x95 gives OptimisationType 5,
                /// AddressExtension 1 and identification type value 2.
                /// </summary>
                public StructDAQKeyByte(byte bValue)
                {
                    this.OptimisationType = (byte)(bValue & 0x0F);
                    this.AddressExtension = (byte)((bValue >> 4) & 0x03);
                    this.IdentificationType = (EIdentificationFieldType)((bValue >> 6) & 0x03);
                }

                public byte OptimisationType { get; set; }
                public byte AddressExtension { get; set; }
                public EIdentificationFieldType IdentificationType { get; set; }
            }

            public StructDAQProperties DAQProperties { get; set; }
            public int Max_DAQLists { get; set; }
            public int Max_EventChannels { get; set; }
            public int Min_DAQ { get; set; }
            public StructDAQKeyByte DAQKeyByte { get; set; }
        }

        public struct StructGetDAQResolutionInfo
        {
            public StructGetDAQResolutionInfo(StructGetDAQResolutionInfo oOther)
            {
                this = oOther;
            }

            public struct StructTimeStampMode
            {
                public StructTimeStampMode(StructTimeStampMode oOther)
                {
                    this = oOther;
                }

                /// <summary>
                /// Splits the mode byte: bits 0-2 size, bit 3 the fixed flag, bits 4-7 unit.
                /// Example: 0x3C gives size value 4, TimeStampFixed true and unit value 3.
                /// </summary>
                public StructTimeStampMode(byte bValue)
                {
                    this.Size = (ETimeStampSize)(bValue & 0x07);
                    this.TimeStampFixed = (bValue & 0x08) != 0;
                    this.Unit = (ETimeStampUnit)((bValue >> 4) & 0x0F);
                }

                public ETimeStampSize Size { get; set; }
                public bool TimeStampFixed { get; set; }
                public ETimeStampUnit Unit { get; set; }
            }

            public int GranularityODTEntrySize_DAQ { get; set; }
            public int MaxODTEntrySize_DAQ { get; set; }
            public int GranularityODTEntrySize_STIM { get; set; }
            public int MaxODTEntrySize_STIM { get; set; }
            public StructTimeStampMode TimeStampMode { get; set; }
            public int TimeStampTicks { get; set; }
        }

        public struct StructGetDAQClock
        {
            public uint ReceiveTimestamp { get; set; }
        }

        public struct StructReadWriteDAQODTEntry
        {
            public byte BitOffset { get; set; }
            public byte DAQElementSize { get; set; }
            public byte AddressExtension { get; set; }
            public long Address { get; set; }
        }

        public struct StructSetDAQListMode
        {
            public struct StructDAQListMode
            {
                public StructDAQListMode(StructDAQListMode oOther)
                {
                    this = oOther;
                }

                /// <summary>false: DAQ (box to host), true: STIM.</summary>
                public bool Direction { get; set; }
                public bool TimeStamp { get; set; }
                public bool PID_OFF { get; set; }

                /// <summary>
                /// Packs the flags into the mode byte: Direction is bit 1 (0x02), TimeStamp bit 4
                /// (0x10), PID_OFF bit 5 (0x20), and all other bits stay zero. Example: only
                /// TimeStamp set gives 0x10; all three set give 0x32.
                /// </summary>
                public byte ToByte()
                {
                    return (byte)((this.Direction ? 0x02 : 0) | (this.TimeStamp ? 0x10 : 0) | (this.PID_OFF ? 0x20 : 0));
                }
            }

            public StructDAQListMode DAQListMode { get; set; }
            public int DAQListNumber { get; set; }
            public int EventChannelNumber { get; set; }
            public int PrescalerTransmissionRate { get; set; }
            public int DAQListPriority { get; set; }
        }

        #endregion

        #region "DAQ state"

        /// <summary>
        /// Packets waiting to be handed out; ReadDataAll takes all of them ahead of newly read
        /// packets and ReadDataAllInit drops them, both under a lock on the queue itself.
        /// </summary>
        private readonly Queue<StructBlockData> oReadDataQueue = new Queue<StructBlockData>();
        /// <summary>
        /// Count of ReadDataAll calls; it is pre-incremented, so the first call tags its packets
        /// with 1.
        /// </summary>
        private ulong u64ReadBlockNr;

        #endregion

        #region "DAQ commands"

        /// <summary>
        /// Reads a 16-bit value low byte first from a[i] and a[i+1], e.g. 0x34, 0x12 gives 0x1234;
        /// callers check the reply length before using it.
        /// </summary>
        private static ushort U16(byte[] a, int i) => (ushort)(a[i] | (a[i + 1] << 8));

        /// <summary>
        /// Reply bytes: 1 session status, 2 resource protection, 4-5 session configuration ID; byte
        /// 3 is not read. On an error or a reply shorter than 6 bytes the out struct stays default,
        /// and the error is still returned.
        /// </summary>
        public SCommunicationError XCPGetStatus(out StructGetStatusInfo SGetStatusInfo)
        {
            SGetStatusInfo = new StructGetStatusInfo();
            SCommunicationError oError = XCPCommand(CC_GET_STATUS, null, out byte[] r, 6);
            if (!oError.IsError && r.Length >= 6)
            {
                SGetStatusInfo = new StructGetStatusInfo { SessionStatus = r[1], ResourceProtectionStatus = (ERESOURCE)r[2], SessionConfigurationID = U16(r, 4) };
            }
            return oError;
        }

        /// <summary>
        /// Takes the optional comm mode from byte 2 and MaxBS, separation time, queue size and
        /// driver version from bytes 4 to 7; bytes 1 and 3 are not read.
        /// </summary>
        public SCommunicationError XCPGetCommModeInfo(out StructGetCommModeInfo SGetCommModeInfo)
        {
            SGetCommModeInfo = new StructGetCommModeInfo();
            SCommunicationError oError = XCPCommand(CC_GET_COMM_MODE_INFO, null, out byte[] r, 8);
            if (!oError.IsError && r.Length >= 8)
            {
                SGetCommModeInfo = new StructGetCommModeInfo { CommModeOptional = (ECOMM_MODE_OPTIONALS)r[2], MaxBS = r[4], MinSeparationTime = r[5], QueueSize = r[6], DriverVersion = r[7] };
            }
            return oError;
        }

        /// <summary>
        /// Byte 1 holds the properties, bytes 2-3 and 4-5 the DAQ list and event channel maxima,
        /// byte 6 Min_DAQ and byte 7 the key byte; a failed or short reply leaves all fields zero.
        /// </summary>
        public SCommunicationError XCPGetDAQProcessorInfo(out StructGetDAQProcessorInfo SGetDAQProcessorInfo)
        {
            SGetDAQProcessorInfo = new StructGetDAQProcessorInfo();
            SCommunicationError oError = XCPCommand(CC_GET_DAQ_PROCESSOR_INFO, null, out byte[] r, 8);
            if (!oError.IsError && r.Length >= 8)
            {
                SGetDAQProcessorInfo = new StructGetDAQProcessorInfo
                {
                    DAQProperties = new StructGetDAQProcessorInfo.StructDAQProperties(r[1]),
                    Max_DAQLists = U16(r, 2),
                    Max_EventChannels = U16(r, 4),
                    Min_DAQ = r[6],
                    DAQKeyByte = new StructGetDAQProcessorInfo.StructDAQKeyByte(r[7]),
                };
            }
            return oError;
        }

        /// <summary>
        /// Bytes 1 to 4 are the DAQ and STIM entry granularities and maxima, byte 5 the timestamp
        /// mode and bytes 6-7 the tick count.
        /// </summary>
        public SCommunicationError XCPGetDAQResolutionInfo(out StructGetDAQResolutionInfo SGetDAQResolutionInfo)
        {
            SGetDAQResolutionInfo = new StructGetDAQResolutionInfo();
            SCommunicationError oError = XCPCommand(CC_GET_DAQ_RESOLUTION_INFO, null, out byte[] r, 8);
            if (!oError.IsError && r.Length >= 8)
            {
                SGetDAQResolutionInfo = new StructGetDAQResolutionInfo
                {
                    GranularityODTEntrySize_DAQ = r[1],
                    MaxODTEntrySize_DAQ = r[2],
                    GranularityODTEntrySize_STIM = r[3],
                    MaxODTEntrySize_STIM = r[4],
                    TimeStampMode = new StructGetDAQResolutionInfo.StructTimeStampMode(r[5]),
                    TimeStampTicks = U16(r, 6),
                };
            }
            return oError;
        }

        public SCommunicationError XCPGetDAQClock(out StructGetDAQClock SGetDAQClock)
        {
            SGetDAQClock = new StructGetDAQClock();
            SCommunicationError oError = XCPCommand(CC_GET_DAQ_CLOCK, null, out byte[] r, 8);
            if (!oError.IsError && r.Length >= 8)
            {
                // The timestamp is taken from bytes 4 to 7; BitConverter follows the host byte
                // order, while U16 always reads low byte first.
                SGetDAQClock = new StructGetDAQClock { ReceiveTimestamp = BitConverter.ToUInt32(r, 4) };
            }
            return oError;
        }

        public SCommunicationError XCPFreeDAQ()
        {
            return XCPCommand(CC_FREE_DAQ, null, out _, 1);
        }

        public SCommunicationError XCPAllocDAQ(int iDAQCount)
        {
            // The parameters are a zero byte, then the count low byte first; 300 lists go out as
            // 0, 0x2C, 0x01. Counts above 0xFFFF keep only their low 16 bits.
            return XCPCommand(CC_ALLOC_DAQ, new byte[] { 0, (byte)iDAQCount, (byte)(iDAQCount >> 8) }, out _, 1);
        }

        public SCommunicationError XCPAllocODT(int iDAQList, int iODTCount)
        {
            // The list number goes out as two bytes but the ODT count as one, so a count above 255
            // keeps only its low byte.
            return XCPCommand(CC_ALLOC_ODT, new byte[] { 0, (byte)iDAQList, (byte)(iDAQList >> 8), (byte)iODTCount }, out _, 1);
        }

        public SCommunicationError XCPAllocODTEntries(int iDAQList, int iODT, int iODTEntriesCount)
        {
            // Same layout as XCPAllocODT, with the ODT number in place of the count and one more
            // byte for the entry count.
            return XCPCommand(CC_ALLOC_ODT_ENTRY, new byte[] { 0, (byte)iDAQList, (byte)(iDAQList >> 8), (byte)iODT, (byte)iODTEntriesCount }, out _, 1);
        }

        public SCommunicationError XCPSetDAQPtr(int iDAQList, int iODT, int iODTEntry)
        {
            // After a leading zero, the list number takes two bytes and the ODT and entry numbers
            // one byte each.
            return XCPCommand(CC_SET_DAQ_PTR, new byte[] { 0, (byte)iDAQList, (byte)(iDAQList >> 8), (byte)iODT, (byte)iODTEntry }, out _, 1);
        }

        public SCommunicationError XCPWriteDAQ(StructReadWriteDAQODTEntry oEntry)
        {
            // Seven parameter bytes: bit offset, element size and address extension, then the
            // address written by WriteAddress from index 3 on.
            byte[] aParam = new byte[7];
            aParam[0] = oEntry.BitOffset;
            aParam[1] = oEntry.DAQElementSize;
            aParam[2] = oEntry.AddressExtension;
            WriteAddress(aParam, 3, oEntry.Address);
            return XCPCommand(CC_WRITE_DAQ, aParam, out _, 1);
        }

        public SCommunicationError XCPSetDAQListMode(StructSetDAQListMode oMode)
        {
            // Layout: the mode byte, then the list number and the event channel each low byte
            // first, then prescaler and priority one byte each; larger values are cut to their low
            // bytes.
            byte[] aParam = new byte[]
            {
                oMode.DAQListMode.ToByte(),
                (byte)oMode.DAQListNumber, (byte)(oMode.DAQListNumber >> 8),
                (byte)oMode.EventChannelNumber, (byte)(oMode.EventChannelNumber >> 8),
                (byte)oMode.PrescalerTransmissionRate,
                (byte)oMode.DAQListPriority,
            };
            return XCPCommand(CC_SET_DAQ_LIST_MODE, aParam, out _, 1);
        }

        /// <summary>START_STOP_DAQ_LIST; the box answers with the first PID of the list.</summary>
        public SCommunicationError XCPStartStopDAQList(EStartStopDAQList eMode, int iDAQList, out int iFirstPID)
        {
            // Stays 0 when the command fails or the reply has fewer than 2 bytes.
            iFirstPID = 0;
            SCommunicationError oError = XCPCommand(CC_START_STOP_DAQ_LIST, new byte[] { (byte)eMode, (byte)iDAQList, (byte)(iDAQList >> 8) }, out byte[] r, 2);
            if (!oError.IsError && r.Length >= 2)
            {
                // The first PID is taken from reply byte 1.
                iFirstPID = r[1];
            }
            return oError;
        }

        /// <summary>
        /// START_STOP_SYNCH. bClearReadQueue drops what was read before the start; bDrainAfterStop reads
        /// off what the box still sends after a stop.
        /// </summary>
        public SCommunicationError XCPStartStopSynch(EStartStopSynchDAQList eMode, bool bClearReadQueue, bool bDrainAfterStop)
        {
            // Clearing before the command keeps packets read earlier out of what follows the
            // start.
            if (bClearReadQueue)
            {
                ReadDataAllInit();
            }
            SCommunicationError oError = XCPCommand(CC_START_STOP_SYNCH, new byte[] { (byte)eMode }, out _, 1);
            // Runs for any mode when asked; the drained packets and the read result are dropped,
            // the queue is cleared again, and only the command's error is returned.
            if (bDrainAfterStop)
            {
                ReadDataAll(out _, out _);
                ReadDataAllInit();
            }
            return oError;
        }

        /// <summary>Forgets packets read before.</summary>
        public void ReadDataAllInit()
        {
            lock (this.oReadDataQueue)
            {
                this.oReadDataQueue.Clear();
            }
        }

        /// <summary>
        /// Reads the packets the box has sent (DAQ packets and late responses): waits for the first within the
        /// read timeout, then takes those already received, so a running DAQ list does not keep the call
        /// going. Nothing read ends as COMLIB_CB_TIMEOUT.
        /// </summary>
        public SCommunicationError ReadDataAll(out StructBlockData[] aBlockData, out int iReceivedPackets)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
            List<StructBlockData> lstRead = new List<StructBlockData>();
            // Only packets read in this call get this number; queued packets keep the BlockNr and
            // PacketCounter they were stored with.
            ulong u64BlockNr = ++this.u64ReadBlockNr;
            lock (this.oReadDataQueue)
            {
                // Queued packets go first, so they come before the ones read below.
                while (this.oReadDataQueue.Count > 0)
                {
                    lstRead.Add(this.oReadDataQueue.Dequeue());
                }
            }
            do
            {
                // The loop stops on a read error, a null or empty packet, 256 packets in all, or
                // when the serial port has no more bytes waiting, so it stops reading once the
                // port is idle.
                oError = ReadRawXCPPacket(out byte[] aPacket);
                if (oError.IsError || aPacket == null || aPacket.Length == 0)
                {
                    break;
                }
                // PacketCounter is the position in the result, counting the queued packets; with 2
                // queued, the first new packet gets 2.
                lstRead.Add(new StructBlockData(UnframePacket(aPacket), lstRead.Count, u64BlockNr));
            }
            while (lstRead.Count < C_MAX_PACKETS_PER_READ && Serial.BytesToRead > 0);
            aBlockData = lstRead.ToArray();
            iReceivedPackets = aBlockData.Length;
            // The result depends only on the count: any packet gives OK with the count even if the
            // last read failed, and no packet gives COMLIB_CB_TIMEOUT whatever error the read
            // reported.
            return (iReceivedPackets > 0) ? new SCommunicationError(ECommunicationError.OK, iReceivedPackets) : new SCommunicationError(ECommunicationError.COMLIB_CB_TIMEOUT);
        }

        private const int C_MAX_PACKETS_PER_READ = 256;

        /// <summary>
        /// A packet of a UART box comes framed as [length][packet][checksum], of a CAN box as
        /// [0x42][two address bytes][length][packet][checksum]; the DAQ layer reads the packet itself
        /// (PID first). Other buses hand their packets over as they are.
        /// </summary>
        protected byte[] UnframePacket(byte[] aPacket)
        {
            int iLengthAt = LengthByteAt;
            // Unframes only for the XCPDevices and XCPOnCANDevices classes, and only when both the
            // length byte and the checksum fit; otherwise the input comes back unchanged. Example
            // with the length at index 0: [3][a][b][c][s] has length 5, 5-0-2 = 3 matches, and if
            // s is the checksum of the first four bytes, [a][b][c] is returned.
            if ((this.DeviceClassType == EDeviceClasses.XCPDevices || this.DeviceClassType == EDeviceClasses.XCPOnCANDevices) && aPacket.Length >= iLengthAt + 2 && aPacket[iLengthAt] == aPacket.Length - iLengthAt - 2
                && aPacket[aPacket.Length - 1] == CalculateCheckSum(aPacket, aPacket.Length - 1))
            {
                byte[] aData = new byte[aPacket.Length - iLengthAt - 2];
                // Copies from just behind the length byte up to, but not including, the checksum.
                Array.Copy(aPacket, iLengthAt + 1, aData, 0, aData.Length);
                return aData;
            }
            return aPacket;
        }

        /// <summary>
        /// True when aPacket is an XCP error packet (0xFE); eErrorCode gets its code and aData the
        /// bytes behind it. For a LIN packet the first byte is the node address.
        /// </summary>
        public static bool CheckDataErrorMessage(byte[] aPacket, EXCPStyle eStyle, out EXCPErrorPacketCode eErrorCode, out byte[] aData)
        {
            // LIN packets carry the node address first, so the PID is looked for one byte later.
            int iStart = (eStyle == EXCPStyle.LIN) ? 1 : 0;
            eErrorCode = EXCPErrorPacketCode.NONE;
            aData = new byte[0];
            if (aPacket == null || aPacket.Length <= iStart || aPacket[iStart] != PID_ERR)
            {
                return false;
            }
            // A bare PID still counts as an error packet, with code NONE and no data.
            if (aPacket.Length > iStart + 1)
            {
                eErrorCode = (EXCPErrorPacketCode)aPacket[iStart + 1];
                // The data is everything behind the code byte; the LIN packet
                // [addr][0xFE][code][x][y] gives that code and [x, y].
                aData = new byte[aPacket.Length - iStart - 2];
                Array.Copy(aPacket, iStart + 2, aData, 0, aData.Length);
            }
            return true;
        }

        /// <summary>True when aPacket is a positive response (0xFF); aData gets the bytes behind it.</summary>
        public static bool CheckSuccessMessage(byte[] aPacket, EXCPStyle eStyle, out byte[] aData)
        {
            int iStart = (eStyle == EXCPStyle.LIN) ? 1 : 0;
            aData = new byte[0];
            if (aPacket == null || aPacket.Length <= iStart || aPacket[iStart] != PID_RES)
            {
                return false;
            }
            // Everything behind the PID byte; a packet holding only the PID gives an empty array.
            aData = new byte[aPacket.Length - iStart - 1];
            Array.Copy(aPacket, iStart + 1, aData, 0, aData.Length);
            return true;
        }

        #endregion
    }
}
