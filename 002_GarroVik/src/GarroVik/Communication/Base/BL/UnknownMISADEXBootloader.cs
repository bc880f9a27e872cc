/*
 * Talks to one family of serial bootloaders. It opens a session with a node, decodes its
 * capability replies into BootloaderVersionInfo, and streams images as numbered XModem-style
 * packets with a CRC, sent in bursts with retries and optional baud steps. GetBootloaderInfo must
 * run first: the download methods and TransferData read page sizes, protocol version and retry
 * settings from BootloaderVersionInfo, and ParseBootloaderInfos reads the static BigEndian flag
 * that it sets. Each download sends one command, checks the reply with CheckResponse, then calls
 * TransferFlashData, which swaps port speed and timeouts around TransferData. All bytes pass
 * through the abstract TransferRawData and the virtual per-protocol package senders.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.LIN.BL;
using static GarroVik.Communication.LIN.BL.FastLINBootROMBootloader;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.DataTypes;
using static GarroVik.Communication.Base.DataTypes.SCommunicationError;

namespace GarroVik.Communication.Base.BL
{
    #region UnknownBootloader Base Class

    /// <summary>
    /// Base Class for ALL MISADEX Bootloaders (Even the new Multicast Type)
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class UnknownMISADEXBootloader : UnknownBootloader
    {
        /// <summary>
        /// Source tag handed to the shared logger on every debug message from this class, through
        /// the static overload below.
        /// </summary>
        private static string C_DEBUG_NAME = "UNKNOWN_MISADEX_BL";

        internal const int C_NUMBER_OF_SUPPORTED_DEVICES = 8;
        internal const bool C_USE_BIN_CMD_COMMUNICATION = true;
        internal const byte MISADEX_SUBCMD_REENUMERATE_UNASS = 255;
        internal const byte MISADEX_SUBCMD_REENUMERATE_RANGE = 254;
        /// <summary>
        /// XModem control bytes as they appear on the wire: SOH opens each data packet, EOT ends
        /// the transfer, and ACK and NAK answer a packet. 67 is the ASCII 'C', which CheckResponse
        /// also accepts as readiness.
        /// </summary>
        internal const byte C_XMODEM_SOH = 1;
        internal const byte C_XMODEM_EOT = 4;
        internal const byte C_XMODEM_ACK = 6;
        internal const byte C_XMODEM_NAK = 21;
        internal const byte C_XMODEM_NCG = 67;
        /// <summary>
        /// The acknowledge byte equals MISADEX_RESPONSE_CONNECT, so both are checked against 66.
        /// The NAK value 189 is 255 minus 66, the bitwise complement of the acknowledge byte.
        /// </summary>
        internal const byte MISADEX_ACK = 66;
        internal const byte MISADEX_NAK = 189;
        /// <summary>
        /// Number of equal steps between minimum and maximum baud rate in TransferData. The
        /// fail-rate table gets one more entry than this, eleven in all, so that both ends are
        /// included.
        /// </summary>
        internal const int C_MISADEX_VARIABLE_BAUDRATE_STEPS = 10;
        internal const byte MISADEX_RESPONSE_CONNECT = 66;

        protected DateTime dtSetComTimeout = DateTime.MinValue;

        #region Abstract Members

        /// <summary>
        /// Retry limit used by TransferData. It caps retries within a burst, the failures allowed
        /// at the lowest baud step, and the EOT attempts.
        /// </summary>
        protected abstract int FlashDataRetries { get; }

        /// <summary>
        /// Single request/response exchange that every command in this class goes through. The out
        /// array carries the reply, and callers read it by index up to the requested length.
        /// </summary>
        internal abstract SCommunicationError TransferRawData(byte[] aDataToWrite, int iBytesToWrite, out byte[] aDataToRead, int iBytesToRead);

        /// <summary>
        /// Called by TransferData before the first packet, on the packet after a reply point and on
        /// each retry. The bool tells whether the previous packet waited for a reply. The int is
        /// the answer or retry minimum time from the parsed info.
        /// </summary>
        protected abstract void RecalcTimeoutForTranferData(int iFlashBlockSize, bool bLastRunWasRead, int iMinTime);

        /// <summary>
        /// Applies the current Serial.BaudRate to the port. Every baud change in this class is
        /// followed by a call, and only the down-step after a failed packet passes true to drop
        /// stale bytes.
        /// </summary>
        protected abstract void ResetPortWrapperBaudRate(bool bClearBuffers);

        /// <summary>
        /// Invoked only after a successful application download on a multicast-capable bootloader.
        /// </summary>
        protected abstract void StartAppInternal();

        #endregion

        #region Debug Messages

        /// <summary>
        /// Instance logging helper that forwards to the static path with this object's Serial port.
        /// The caller attributes are passed on, so the log shows the real call site rather than
        /// this wrapper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the finished string in a Lazy so that both string overloads share one path
            // into the logger.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Passes the source tag and thread id as Lazy values too, so they are computed only if
            // the logger reads them.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Hex-dumps the data as dash-separated pairs, for example {0x01, 0xAB} gives 01-AB,
            // and writes null|empty for a null or zero-length array. The concatenation runs inside
            // the Lazy, so it is skipped when the message is never read.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + (((data != null) && (data.Length != 0)) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion

        #region Constructor & Properties

        /// <summary>
        /// Baud rate that TransferFlashData switches the port to for one transfer and then
        /// restores. TransferData may move away from it while running when the bootloader reports
        /// variable baud.
        /// </summary>
        internal virtual int FlashBaudRate { get; set; } = 20000;

        /// <summary>
        /// Read and write timeouts that TransferFlashData applies to both the port and the base
        /// timeout fields for one transfer. The previous values are restored afterwards.
        /// </summary>
        internal virtual int FlashReadTimeout { get; set; } = 50;

        internal virtual int FlashWriteTimeout { get; set; } = 50;

        /// <summary>
        /// Create the bootloader handler object with serial port interface. The default node address (used also to destinguish the bootloader version) is 0x00.
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port interface object</param>
        public UnknownMISADEXBootloader(IPortWrapper oSerialInterfaceInstance, byte bNodeAddress) : base(oSerialInterfaceInstance)
        {
            // The node address feeds GetConnectionCommand and is returned as AddressOffset. All
            // three constructors turn on the base setting FlashEmptyPages.
            NodeAddress = bNodeAddress;
            FlashEmptyPages = true;
        }

        /// <summary>
        /// Create the bootloader handler object with serial port interface. The default node address (used also to destinguish the bootloader version) is 0x00.
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port interface object</param>
        /// <param name="dPercentageUpdate">Set the progress update callback delegate.</param>
        public UnknownMISADEXBootloader(IPortWrapper oSerialInterfaceInstance, byte bNodeAddress, Action<string> dInfoUpdate, Action<int> dPercentageUpdate) : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            NodeAddress = bNodeAddress;
            FlashEmptyPages = true;
        }

        /// <summary>
        /// Create the bootloader handler object with serial port interface.
        /// </summary>
        /// <param name="oSerialInterfaceInstance">Serial port interface object</param>
        /// <param name="dPercentageUpdate">Set the progress update callback delegate.</param>
        public UnknownMISADEXBootloader(IPortWrapper oSerialInterfaceInstance, Action<string> dInfoUpdate, Action<int> dPercentageUpdate) : base(oSerialInterfaceInstance, dInfoUpdate, dPercentageUpdate)
        {
            // This overload leaves NodeAddress at its default of 0.
            FlashEmptyPages = true;
        }

        /// <summary>
        /// Deconstructor
        /// </summary>
        ~UnknownMISADEXBootloader()
        {
            // The finalizer calls Disconnect and drops any exception, because an exception
            // escaping a .NET finalizer would end the process.
            try
            {
                this.Disconnect();
            }
            catch (Exception)
            {
                // do nothing
            }
        }

        /// <summary>
        /// Node that the commands address. SetAddress changes it only for the exact types it lists.
        /// </summary>
        internal byte NodeAddress { get; set; }

        /// <summary>
        /// LIN PID Addressoffset for the selected device.
        /// </summary>
        public override byte AddressOffset
        {
            get
            {
                // The offset reported to LIN callers is the same byte as the node address.
                return NodeAddress;
            }
        }

        /// <summary>
        /// Static, so one value is shared by every instance. GetBootloaderInfo sets it from bit 7
        /// of the connect reply, and ParseBootloaderInfos reads it for multi-byte fields. Reading
        /// and parsing the info for two nodes therefore has to happen one after the other.
        /// </summary>
        public static bool BigEndian { get; set; }

        #endregion

        #region Connecting...are here the socket examples... (=> should also work with LIN)

        /// <summary>
        /// Disconnect from an ethernet/serial bootloader connection
        /// </summary>
        public override SCommunicationError Disconnect()
        {
            // Only logs and reports success; no bytes are sent to the device here.
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        #endregion

        #region Bootloader Info's

        /// <summary>
        /// Try if an Bootloader is addessing a specific LIN Adress and running on the MCU
        /// </summary>
        /// <returns></returns>
        public override bool IsAlive()
        {
            return base.IsAlive();
        }

        protected override bool IsOnline()
        {
            return base.IsOnline();
        }

        /// <summary>
        /// Get General information from the Bootloader with the on-board information (this is very expensive for the offline versions!)
        /// </summary>
        /// <param name="oBootloaderInfo">Structure with all available information of the bootloader (for HW and only offline FW</param>
        /// <param name="iTimeout">Define the timeout for the read operation</param>
        /// <returns></returns>
        public override SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout)
        {
            // The public entry reads the basic info only. The extended status block is requested
            // only through the internal overload with the flag set.
            return GetBootloaderInfo(out oBootloaderInfo, false, iTimeout);
        }

        /// <summary>
        /// Get General information from the Bootloader with the on-board information (this is very expensive for the offline versions!)
        /// </summary>
        /// <param name="oBootloaderInfo">Structure with all available information of the bootloader (for HW and only offline FW</param>
        /// <returns></returns>
        internal SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, bool bReadExtendedBootloaderInfo, int iTimeout)
        {
            // Uses the node address held by this instance.
            return GetBootloaderInfo(out oBootloaderInfo, this.NodeAddress, bReadExtendedBootloaderInfo, iTimeout);
        }

        /// <summary>
        /// Get General information from the Bootloader with the on-board information (this is very expensive for the offline versions!)
        /// </summary>
        /// <param name="oBootloaderInfo">Structure with all available information of the bootloader (for HW and only offline FW</param>
        /// <returns></returns>
        internal SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, byte bNodeAddress, bool bReadExtendedBootloaderInfo, int iTimeout)
        {
            // Runs three 3-byte exchanges with 8-byte replies: the connect command (sub-command 0
            // by default), sub-command 1 for the image characteristics and sub-command 4 for the
            // status block. All three are sent before any reply is checked, so a device that
            // answers wrongly still receives them. The first reply gives endianness, MCU model and
            // version. The other two go to ParseBootloaderInfos, and the result is stored in
            // BootloaderVersionInfo.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aBootloaderInfoBLCmd_Connect = new byte[3];    // Definition
            byte[] aBootloaderInfoData = new byte[8];             // Bootloader Specific Information
            byte[] aBootloaderInfoData2 = new byte[8];            // Bootloader Offline Information
            byte[] aBootloaderInfoData3 = new byte[8];            // STLE - MCU Status Information or STM - PSSID

            oBootloaderInfo = new StructBootloaderInfo(true); // Structure with all Bootloader Informations

            //Nachricht, die in der Statusleiste erscheint, wenn der Bootloader nach Informationen gefragt wird
            this.DoInvokeInfoUpdate(string.Format("Reading bootloader info {0}...", this.HasDeviceNumber ? "(Node: " + bNodeAddress + ")" : ""));

            //Bildung des Open Bootloader Befehls
            aBootloaderInfoBLCmd_Connect = this.GetConnectionCommand(bNodeAddress);

            //Senden des Open-Befehls & Verifizieren der Antwort, dass auch geöffnet wurde
            oError = this.TransferRawData(aBootloaderInfoBLCmd_Connect, 3, out aBootloaderInfoData, 8);

            // Any transport error at any of the three steps returns at once. oBootloaderInfo then
            // stays at the empty value created above and BootloaderVersionInfo is left untouched.
            if (oError.IsError)
            {
                return oError;
            }

            //Zur Open-Antwort wird zwei Read-Befehle gesendet für Bootloader-Beschreibung und Status-Informationen

            //GET_BOOT_IMAGE_CHARACTERISTICS (immer online)
            aBootloaderInfoBLCmd_Connect[0] = (byte)EBIN_CMD.BL_CMD_CONNECT;
            // The array returned by GetConnectionCommand is reused and overwritten in place, so an
            // override must return at least three bytes. Only byte 2, the sub-command, differs
            // between the second and third request.
            aBootloaderInfoBLCmd_Connect[1] = bNodeAddress;
            aBootloaderInfoBLCmd_Connect[2] = 1;

            oError = this.TransferRawData(aBootloaderInfoBLCmd_Connect, 3, out aBootloaderInfoData2, 8);
            if (oError.IsError)
            {
                return oError;
            }

            //GET_MCU_STATUS_INFORMATION (from STL Approach, 0x02 from STM Approach)
            aBootloaderInfoBLCmd_Connect[0] = (byte)EBIN_CMD.BL_CMD_CONNECT;
            aBootloaderInfoBLCmd_Connect[1] = bNodeAddress;
            aBootloaderInfoBLCmd_Connect[2] = 4; //GET_MCU_STATUS_INFORMATION_EXTENDED(64 long packet)

            oError = this.TransferRawData(aBootloaderInfoBLCmd_Connect, 3, out aBootloaderInfoData3, 8);
            if (oError.IsError)
            {
                return oError;
            }

            //Prüfen von Antwort "Initial Response (OPEN)", dass Bootloader geantwortet hat
            if ((aBootloaderInfoData[0] & 0x7F) != MISADEX_RESPONSE_CONNECT)
            {
                // Reached when the low seven bits of the first byte are not 66. Bit 7 carries the
                // endianness flag and is masked off, so both 0x42 and 0xC2 (194) count as a
                // connect reply.
                return new SCommunicationError(ECommunicationError.FLASH_OPEN_BOOTLOADER_WRONG_MAIN_CMD_RESPONSE_RECEIVED);
            }
            if (aBootloaderInfoData.Length < 8)
            {
                return new SCommunicationError(ECommunicationError.FLASH_OPEN_BOOTLOADER_WRONG_SHORT_CMD_RESPONSE_RECEIVED);
            }

            //Prüfen vom zweiten Datenblock....
            if ((aBootloaderInfoData2[0] == MISADEX_NAK) || (aBootloaderInfoData2[0] < MISADEX_RESPONSE_CONNECT))
            {
                // The second reply must start with a type byte of 66 or more that is not the NAK
                // value 189. ParseBootloaderInfos subtracts 66 from this byte to choose the
                // layout.
                return new SCommunicationError(ECommunicationError.BOOTLOADER_GET_BOOTLOADER_INFO_INVALID_MAIN_CMD);
            }
            if (aBootloaderInfoData2.Length < 6)
            {
                return new SCommunicationError(ECommunicationError.BOOTLOADER_GET_BOOTLOADER_INFO_COMMAND_RECEIVED_BUT_NO_BOOTLOADER);
            }

            //MCU Informationen auslesen
            try
            {
                // Exceptions while decoding this block are swallowed. oBootloaderInfo then stays
                // as created at the start, and parsing continues below.
                byte chipObjectCount = aBootloaderInfoData[1];
                int flashBaseAddress = Tools.ConvertByteArray2Int(aBootloaderInfoData, 2, 2, false);

                //Test on which endianess we have!
                BigEndian = (aBootloaderInfoData[0] & 0x80) != 0;

                // Example: a first byte of 0xC2 sets BigEndian, and MCU bytes {0x12, 0x34} at
                // offsets 4 and 5 are reversed, giving 0x1234 on a little-endian host. With the
                // flag clear, BitConverter reads the two bytes in host order.
                if (BigEndian)
                {
                    //Converting from BIG ENDIAN to SYSTEM ENDIAN
                    byte[] endian = new byte[2];
                    Array.Copy(aBootloaderInfoData, 4, endian, 0, 2);
                    Array.Reverse(endian);
                    oBootloaderInfo.MCUModel = (EMCUModel)BitConverter.ToUInt16(endian, 0);
                }
                else
                {
                    oBootloaderInfo.MCUModel = (EMCUModel)BitConverter.ToUInt16(aBootloaderInfoData, 4);
                }

                // Bytes 6 and 7 become the major and minor version, so 1 and 4 give 1.4.0. This
                // version later decides whether the algorithms byte of the status block is read,
                // and feeds the 1.5.0 check in ParseBootloaderInfos.
                Version bootloaderSoftwareVersion = new Version(aBootloaderInfoData[6], aBootloaderInfoData[7], 0);

                // A fresh info value replaces the one created at the start and keeps only the MCU
                // model decoded above.
                StructBootloaderInfo oReadBootloaderInfo = new StructBootloaderInfo(true);
                oReadBootloaderInfo.BootloaderType = EBootloader.MISADEX;
                oReadBootloaderInfo.MCUModel = oBootloaderInfo.MCUModel;
                oReadBootloaderInfo.SWVersion = bootloaderSoftwareVersion;
                oReadBootloaderInfo.MultiDeviceSupport = true;

                oBootloaderInfo = oReadBootloaderInfo;

            }
            catch (Exception)
            {

            }

            // Runs after BigEndian, MCUModel and SWVersion are set, because the parser reads all
            // three. It replaces oBootloaderInfo with a copy that holds the SXModemBootloaderInfo.
            SCommunicationError oParseError = ParseBootloaderInfos(aBootloaderInfoData2, aBootloaderInfoData3, ref oBootloaderInfo);
            if (oParseError.IsError)
            {
                return oParseError;
            }

            //Extended Bootloader Information
            try
            {
                if (bReadExtendedBootloaderInfo)
                {
                    object oExtendedBootloaderInfo;
                    // The extended read uses the version parsed above to choose field layouts. Any
                    // failure ends the call without storing BootloaderVersionInfo.
                    oError = GetExtendedBootloaderInfo(out oExtendedBootloaderInfo, oBootloaderInfo.SWVersion);
                    if (oError.IsError)
                    {
                        return oError;
                    }

                    // The extended info is stored on a copy of the struct, which is then written
                    // back to SpecificBootloaderInfo so it reaches BootloaderVersionInfo.
                    SXModemBootloaderInfo selInfo = (SXModemBootloaderInfo)oBootloaderInfo.SpecificBootloaderInfo;
                    selInfo.ExtendedBootloaderInfo = oExtendedBootloaderInfo;
                    oBootloaderInfo.SpecificBootloaderInfo = selInfo;
                }
                // Stored only after every earlier step succeeded, and TransferData and the
                // download methods read page counts, page size and protocol from here. If the cast
                // above meets specific info of another type, the resulting InvalidCastException
                // becomes REQUESTED_INFORMATION_INVALID.
                BootloaderVersionInfo = oBootloaderInfo;
            }
            catch (Exception eError)
            {
                return new SCommunicationError(ECommunicationError.REQUESTED_INFORMATION_INVALID, eError);
            }

            return oError;
        }

        public SCommunicationError GetExtendedBootloaderInfo(out object oExtendedBootloaderInfo, Version oSWVersion)
        {
            // Reads the status block page by page with BL_CMD_STATUS_INFO. The requested 8 bytes
            // are only a starting size, because TransferRawDataPageIndexing resizes the array to
            // the length the device announces. The structure version in the header picks the
            // parser: 0 goes to GetTLEBootloaderStatusInfo, 1 to GetSTMBootloaderStatusInfo, and
            // anything else gives EXTENDED_INFOS_NOT_AVAILABLE.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            // Early returns hand back this zeroed struct with empty arrays.
            oExtendedBootloaderInfo = new STLEExtendedBootloaderInfo(true);
            byte[] aReadData = new byte[8];
            int iStructVersion;
            oError = TransferRawDataPageIndexing((byte)EBIN_CMD.BL_CMD_STATUS_INFO, out aReadData, 8, out iStructVersion);
            
            if (oError.IsError)
            {
                return oError;
            }

            // A negative AffectedDataBytesOrElements on the result is treated as a second failure
            // signal after IsError.
            if (oError.AffectedDataBytesOrElements < 0)
            {
                return new SCommunicationError(ECommunicationError.SENDING_DATA_FAILED);
            }

            switch (iStructVersion)
            {
                case 0:
                    //STL Solution
                    oError = GetTLEBootloaderStatusInfo(aReadData, oSWVersion, out oExtendedBootloaderInfo);
                    break;
                case 1:
                    //STM Solution
                    oError = GetSTMBootloaderStatusInfo(aReadData, oSWVersion, out oExtendedBootloaderInfo);
                    break;
                default:
                    {
                        //Unknown structure!
                        oError = new SCommunicationError(ECommunicationError.EXTENDED_INFOS_NOT_AVAILABLE);
                    }
                    break;
            }
            return oError;
        }

        private SCommunicationError GetTLEBootloaderStatusInfo(byte[] aReadData, Version oSWVersion, out object oExtendedBootloaderInfo)
        {
            // Decodes the status block in one of two layouts chosen by its length: 24 to 64 bytes
            // use the short layout, and longer blocks use the diagnostic layout with counters and
            // assert records. Blocks under 24 bytes return a length error with an empty struct.
            // Some flags count only bit 0, others any non-zero byte, as each field below shows.
            int index = 0;
            STLEExtendedBootloaderInfo extInfo = new STLEExtendedBootloaderInfo();
            extInfo.StructVersion = 0;
            extInfo.InfoSize = aReadData.Length;
            extInfo.RawData = aReadData;
            if (aReadData.Length >= 24)
            {
                // Offsets 0 to 3 hold update success and connected (bit 0 only), the PPP flag (any
                // non-zero byte) and the LIN node index.
                extInfo.IsUpdateSuccess = Convert.ToBoolean(aReadData[index] & 0x01);
                index++;
                extInfo.IsConnected = Convert.ToBoolean(aReadData[index] & 0x01);
                index++;
                extInfo.IsPPPActive = aReadData[index] != 0;
                index++;
                extInfo.LINNodeIndex = aReadData[index];
                index++;
                // Byte 4 is read as the algorithms mask only from version 1.4.0 on. The index
                // advances in either case, so the later offsets stay the same for all versions.
                if (oSWVersion >= new Version("1.4.0"))
                {
                    extInfo.AlgorithmsSupported = aReadData[index];
                    index++;
                }
                else
                {
                    index++;
                }
                
                //NRU Bootloader has only 24 bytes!
                if (aReadData.Length >= 24 && aReadData.Length <= 64)
                {
                    // Short layout: offsets 5 to 10 are six state and failure flags, offset 11 is
                    // skipped, and offsets 12 to 23 hold three 4-byte key hashes, so exactly 24
                    // bytes are consumed.
                    extInfo.ConfigDataValid = aReadData[index] != 0;
                    index++;
                    extInfo.CodeFlashLockedOnStartup = aReadData[index] != 0;
                    index++;
                    extInfo.LockingRoutineFailure = aReadData[index] != 0;
                    index++;
                    extInfo.PageWriteFailure = aReadData[index] != 0;
                    index++;
                    extInfo.PageEraseFailure = aReadData[index] != 0;
                    index++;
                    extInfo.SectorEraseFailure = aReadData[index] != 0;
                    index++;
                    index++;

                    byte[] hash1 = new byte[4];
                    Array.Copy(aReadData, index, hash1, 0, 4);
                    index += 4;
                    // Each hash is byte-reversed after copying: bytes {0x01, 0x02, 0x03, 0x04} at
                    // offsets 12 to 15 are stored as {0x04, 0x03, 0x02, 0x01}. KeyHash1Value later
                    // reads this reversed array.
                    Array.Reverse(hash1);
                    extInfo.KeyHash1 = hash1;

                    byte[] hash2 = new byte[4];
                    Array.Copy(aReadData, index, hash2, 0, 4);
                    index += 4;
                    Array.Reverse(hash2);
                    extInfo.KeyHash2 = hash2;

                    byte[] hash3 = new byte[4];
                    Array.Copy(aReadData, index, hash3, 0, 4);
                    index += 4;
                    Array.Reverse(hash3);
                    extInfo.KeyHash3 = hash3;
                }
                else
                {
                    // Diagnostic layout for blocks over 64 bytes. Padding is skipped with bare
                    // index increments, which keeps the offsets as follows: loop iterations at 5
                    // to 8, command count at 9 and 10, assert file pointer at 13 to 16, assert
                    // line at 17, assert string pointer at 21 to 24, and assert count at 25.
                    extInfo.CommandLoopIterations = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.CommandsProcessed = Tools.ConvertByteArray2Int(aReadData, index, 2, false, true);
                    index += 2;
                    index += 2;
                    extInfo.LastAssert_PointerToFile = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.LastAssert_Line = Tools.ConvertByteArray2Int(aReadData, index, 1, false, true);
                    index++;
                    index += 3;
                    extInfo.LastAssert_Pointer_Str = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.NumberOfAsserts = Tools.ConvertByteArray2Int(aReadData, index, 1, false, true);
                    index++;
                    index += 3;
                    // The warning pointer and value sit at 29 to 32 and 33 to 36, and the warning
                    // count at 37. After three skipped bytes, the flags at 41 to 43 are read from
                    // bit 0 and byte 44 is skipped.
                    extInfo.AssertLastWarning_PointerToMsg = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.AssertLastWarning_Value = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.NumberOfWarnings = Tools.ConvertByteArray2Int(aReadData, index, 1, false, true);
                    index++;
                    index += 3;
                    extInfo.ConfigDataValid = Convert.ToBoolean(aReadData[index] & 0x01);
                    index++;
                    extInfo.CodeFlashLockedOnStartup = Convert.ToBoolean(aReadData[index] & 0x01);
                    index++;
                    extInfo.LockingRoutineFailure = Convert.ToBoolean(aReadData[index] & 0x01);
                    index++;
                    index++;

                    // Four 16-bit flash counters fill offsets 45 to 52. Three 32-bit enumeration
                    // times follow at 53, 57 and 61, leaving the index at 65.
                    extInfo.FlashOp_NumberOfPageWrites = Tools.ConvertByteArray2Int(aReadData, index, 2, false, true);
                    index += 2;
                    extInfo.FlashOp_NumberOfPageWriteFailures = Tools.ConvertByteArray2Int(aReadData, index, 2, false, true);
                    index += 2;
                    extInfo.FlashOp_NumberOfPageErases = Tools.ConvertByteArray2Int(aReadData, index, 2, false, true);
                    index += 2;
                    extInfo.FlashOp_NumberOfPageEraseFailures = Tools.ConvertByteArray2Int(aReadData, index, 2, false, true);
                    index += 2;

                    extInfo.EnumerateTimeoutMicroseconds = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.EnumerateMinPulseLengthMicroseconds = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;
                    extInfo.EnumerateMaxPulseLengthMicroseconds = Tools.ConvertByteArray2Int(aReadData, index, 4, false, true);
                    index += 4;

                    // Key hashes are read only from blocks of at least 76 bytes, and they are
                    // reversed as in the short layout.
                    if (aReadData.Length >= 76)
                    {
                        byte[] hash1 = new byte[4];
                        Array.Copy(aReadData, index, hash1, 0, 4);
                        index += 4;
                        Array.Reverse(hash1);
                        extInfo.KeyHash1 = hash1;

                        byte[] hash2 = new byte[4];
                        Array.Copy(aReadData, index, hash2, 0, 4);
                        index += 4;
                        Array.Reverse(hash2);
                        extInfo.KeyHash2 = hash2;

                        byte[] hash3 = new byte[4];
                        Array.Copy(aReadData, index, hash3, 0, 4);
                        index += 4;
                        Array.Reverse(hash3);
                        extInfo.KeyHash3 = hash3;
                    }
                }
                // Only this path hands out the parsed struct. RawData and InfoSize keep the whole
                // block for ToString.
                oExtendedBootloaderInfo = extInfo;
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                oExtendedBootloaderInfo = new STLEExtendedBootloaderInfo();
                return new SCommunicationError(ECommunicationError.LINXCH_ERROR_RECEIVE_DATA_LENGTH_OUT_OF_RANGE);
            }
        }

        private SCommunicationError GetSTMBootloaderStatusInfo(byte[] aReadData, Version oSWVersion, out object oExtendedBootloaderInfo)
        {
            // Decodes structure version 1, which must be exactly 32 bytes; any other length gives
            // a length error and an empty struct. Offsets: loop iterations at 0 to 3
            // (BitConverter, host order), command count at 4 and 5, flags at 6 (bit 0 update
            // success, bit 1 connected), algorithms at 8, read-protection status at 9, key hashes
            // at 12 to 15 and 16 to 19, and a 12-byte UID at 20 to 31.
            int index = 0;
            SSTMExtendedBootloaderInfo extInfo = new SSTMExtendedBootloaderInfo();
            extInfo.StructVersion = 1;
            extInfo.InfoSize = aReadData.Length;
            extInfo.RawData = aReadData;
            if (aReadData.Length == SSTMExtendedBootloaderInfo.SIZE)
            {
                extInfo.CommandLoopIterations = BitConverter.ToUInt32(aReadData, index);
                index += 4;
                extInfo.CommandsProcessed = Tools.ConvertByteArray2Int(aReadData, index, 2, false);
                index += 2;
                extInfo.IsUpdateSuccess = Convert.ToBoolean(aReadData[index] & 0x01);
                extInfo.IsConnected = Convert.ToBoolean(aReadData[index] & 0x02);
                // Advances by 2 because byte 7 is padding; bytes 10 and 11 are skipped the same
                // way below.
                index += 2;
                extInfo.AlgorithmsSupported = aReadData[index];
                index++;
                extInfo.FlashReadProtectionStatus = (int)aReadData[index];
                index++;
                index += 2;
                byte[] hash1 = new byte[4];
                Array.Copy(aReadData, index, hash1, 0, 4);
                index += 4;
                Array.Reverse(hash1);
                extInfo.KeyHash1 = hash1;
                byte[] hash2 = new byte[4];
                Array.Copy(aReadData, index, hash2, 0, 4);
                index += 4;
                Array.Reverse(hash2);
                extInfo.KeyHash2 = hash2;
                byte[] uid = new byte[12];
                Array.Copy(aReadData, index, uid, 0, 12);
                index += 12;
                // The UID is reversed as a whole, so the byte at offset 31 becomes UID[0].
                Array.Reverse(uid);
                extInfo.UID = uid;
                oExtendedBootloaderInfo = extInfo;
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                oExtendedBootloaderInfo = new SSTMExtendedBootloaderInfo();
                return new SCommunicationError(ECommunicationError.LINXCH_ERROR_RECEIVE_DATA_LENGTH_OUT_OF_RANGE);
            }
        }

        /// <summary>
        /// Sendet BIN Request und erhält SXModem-Packete (auch mehr als sonst) -> Return-Wert wie im Write-Block = Anzahl Pagenummer der zuletzt empfangenen Page.
        /// </summary>
        /// <param name="iStructVersion">ausgelesene CTM-Struktur (die ist evtl von der Bootloaderversion abhängig!)</param>
        /// <returns></returns>
        internal SCommunicationError TransferRawDataPageIndexing(byte aMISADEXInfoCMD, out byte[] aDataToRead, int iBytesToRead, out int iStructVersion)
        {
            // Reads a variable-length block in 8-byte pages. Page 0, requested as {cmd, 0}, is a
            // header that must start with MISADEX_ACK; its bytes 2 and 3 give the real length and
            // bytes 4 and 5 the structure version. The out array is resized to that length, so
            // iBytesToRead matters only when the header is refused. Example: a length of 20 needs
            // ceil(20 / 8) = 3 pages, copying 8, 8 and 4 bytes. On success the result carries the
            // number of bytes copied.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            aDataToRead = new byte[iBytesToRead];
            iStructVersion = 0;

            //Request
            byte[] aData = new byte[8];
            int iBytesRead = 0;
            oError = TransferRawData(new byte[] { aMISADEXInfoCMD, 0x00 }, 2, out aData, 8);
            // Only an MISADEX_ACK header starts the page reads. Otherwise the data stays an array of
            // iBytesToRead zero bytes.
            if ((oError.IsError == false) && (aData[0] == MISADEX_ACK))
            {
                int iBytesToRead_real = Tools.ConvertByteArray2Int(aData, 2, 2, false);
                iStructVersion = Tools.ConvertByteArray2Int(aData, 4, 2, false);

                // A length of 0 yields an empty array and no page requests, and is still reported
                // as success with 0 bytes.
                aDataToRead = new byte[iBytesToRead_real];
                // Math.Max and Math.Round around the ceiling leave the page count unchanged for
                // non-negative lengths. Pages are requested from 1 upwards because 0 is the
                // header.
                for (int i = 0; i < Math.Max(0, Math.Round(Math.Ceiling(iBytesToRead_real / 8d), 0, MidpointRounding.AwayFromZero)); i++)
                {
                    oError = TransferRawData(new byte[] { aMISADEXInfoCMD, Convert.ToByte(i + 1) }, 2, out aData, 8);
                    if (oError.IsError == false)
                    {
                        if (aDataToRead.Length >= (i * 8) + 8)
                        {
                            Array.Copy(aData, 0, aDataToRead, (i * 8), 8);
                            iBytesRead += 8;
                        }
                        else
                        {
                            // On the last page only the missing bytes are copied, for example 20 -
                            // 16 = 4; the rest of that 8-byte reply is dropped.
                            int iBytesResidual = aDataToRead.Length - (i * 8);
                            Array.Copy(aData, 0, aDataToRead, (i * 8), iBytesResidual);
                            iBytesRead += iBytesResidual;
                        }
                    }
                    else
                    {
                        // A failed page aborts the whole read. The bytes copied so far stay in the
                        // array, but the result is an error.
                        oError = new SCommunicationError(ECommunicationError.RECEIVING_DATA_FAILED);
                        break;
                    }
                }
            }
            else
            {
                oError = new SCommunicationError(ECommunicationError.RECEIVING_DATA_FAILED);
            }
            if (oError.IsError)
            {
                return oError;
            }
            return new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
        }

        #endregion

        #region Internal Functions

        /// <summary>
        /// Transfers flash data and checks the sent response.
        /// </summary>
        /// <param name="aFlashImage">Flash data as byte array</param>
        /// <param name="iResponseTimeout">Timeout of response to wait</param>
        /// <param name="bEncrypted">Is encrypted => exclusive or with timestamp</param>
        /// <returns>SCommunicationError with following error codes: NO_ERROR, RESPONSE_CMD_NOT_OK, RESPONSE_CMD_UNKNOWN_OPERATION_REQUESTED,BOOTLOADER_OPERATION_MODE_NOT_SUPPORTED,TP100_INCOMPLETE,
        /// TP100_INVALID_CUSTOMER_CHECKSUM,TP100_INVALID_ROM_CHECKSUM,TP100_VALIDATION_REPETITIONCONDITION_FAILED,TP100_VALIDATION_REFERENCECONDITION_FAILED,TP100_VALIDATION_TEST_FAILED,VALIDATION_TEST_FAILED,
        /// BLDR_INCOMPLETE,BLDR_INVALID_CUSTOMER_CHECKSUM,BLDR_INVALID_CUSTOMER_ID,BLDR_INVALID_CHIP_ID,BLDR_INVALID_MCU_TYPE,BLDR_INVALID_HW_VERSION,BLDR_INVALID_ROM_CHECKSUM,BLDR_VALIDATION_REPETITIONCONDITION_FAILED,
        /// BLDR_VALIDATION_REFERENCECONDITION_FAILED,BLDR_VALIDATION_TEST_FAILED,BOOTLOADER_ROM_START_ADDRESS_INVALID,PARAMETERS_ENCRYPTED_NOT_UPLOADABLE,PARAMETERS_NOT_COMPATIBLE_WITH_SW_VERSION,PARAMETERS_WRONG_SECURITY_LEVEL,
        /// PARAMETERS_WRONG_LIFECYCLE_STATE,PARAMETERS_INCOMPLETE</returns>
        internal SCommunicationError TransferFlashData(byte[] aFlashImage, int iResponseTimeout, bool bEncrypted)
        {
            // Switches the port and the base timeout fields to the flash settings and runs
            // TransferData. It then restores all five saved values, whether TransferData returned
            // success or an error, and reports 100 % only on success. ResetPortWrapperBaudRate
            // must follow every change of Serial.BaudRate, so it is called after both the switch
            // and the restore.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            //Transfer Flash Data with increased Baudrate
            int iOldBaudrate = Serial.BaudRate;
            int iOldReadTimeout = Serial.ReadTimeout;
            int iOldWriteTimeout = Serial.WriteTimeout;

            // iTimeoutWrite and iTimeoutRead are base-class fields. They are saved separately from
            // the port's own timeouts because both pairs are overwritten.
            int iOldTimeoutWrite = this.iTimeoutWrite;
            int iOldTimeoutRead = this.iTimeoutRead;

            this.iTimeoutWrite = this.FlashWriteTimeout;
            this.iTimeoutRead = this.FlashReadTimeout;

            Serial.BaudRate = this.FlashBaudRate;
            Serial.ReadTimeout = this.FlashReadTimeout;
            Serial.WriteTimeout = this.FlashWriteTimeout;

            this.ResetPortWrapperBaudRate(false); // not need to clear buffers, because transfer is idle here

            oError = TransferData(aFlashImage, iResponseTimeout, bEncrypted);

            this.iTimeoutWrite = iOldTimeoutWrite;
            this.iTimeoutRead = iOldTimeoutRead;

            // Restoring here also undoes any baud steps TransferData took during the transfer.
            Serial.BaudRate = iOldBaudrate;
            Serial.ReadTimeout = iOldReadTimeout;
            Serial.WriteTimeout = iOldWriteTimeout;

            this.ResetPortWrapperBaudRate(false); // not need to clear buffers, because transfer is idle here

            if (oError.IsError == false)
            {
                this.DoInvokePercentageUpdate(100);
            }

            return oError;
        }

        private SCommunicationError TransferData(byte[] aFlashImage, int iResponseTimeout, bool bEncrypted)
        {
            // Sends the image as numbered packets of the page size, in bursts that wait for a
            // 2-byte reply only at the burst end and at the last packet. A NAK rewinds to the
            // packet the device names, and retries are counted per burst. With variable baud the
            // rate steps down after a failure and up after long error-free runs. After the last
            // packet it sends EOT and waits for the final reply.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aDataToRead = new byte[1]; //Die in den SXModem-Paketen zurückgelesenen Daten

            //Stuff for the new SWDL protocol we are using with MultiReceive-Package-CRC-Checks
            ushort iCurrentPkgCRC = 0;             //Die CRC des aktuell gesendeten Pakets
            // Recomputed below as the index of the last block, not as a count.
            int iFlashblockNums = 0;               //Flashblockanzahl
            int iFlashblockSize = 128;             //Änert sich abhängig vom Bootloader im Laufe des Flashvorganges hier mit einmalig in der Struktur angegeben

            //RetryHandlingVariables
            bool bRetryEnabled = false;              //Wird im Bootloaderinformationsblock gesetzt.
            bool bRetryRequest = false;              //Dieser Flag sagt, da aktuell ein Fehler passierte es nochmal versucht werden muss
            bool bVariableBaudRateSupported = false; //Wird im Bootloaderinformationsblock gesetzt.
            // Burst length, the number of packets sent before a reply is awaited; 0 or 1 makes
            // every packet wait for a reply.
            int iMaxBlocksOnXMODEM = 0;
            int iResponseMinTime = 0;
            int iRetryRequestMinTime = 0;

            //Variabler Baudratenbereich
            int iMaxBaudRate = this.FlashBaudRate;
            int iMinBaudRate = this.FlashBaudRate;
            int iBaudRateStep = 0;
            bool bVariableBaudRateSet = false;
            int iBaudratePerformance_Max_Counter = 0;
            // Failure count per baud step, keyed by the exact rates the steps produce. The up-step
            // check reads the count of the next step before moving there.
            Dictionary<int, int> dicBaudRateFailRates = new Dictionary<int, int>();

            try
            {
                // Without SXModemBootloaderInfo, or when anything in this block throws, 128-byte
                // blocks are used. Values already read before an exception stay in effect.
                if (BootloaderVersionInfo.SpecificBootloaderInfo != null)
                {
                    if (BootloaderVersionInfo.SpecificBootloaderInfo.GetType() == typeof(SXModemBootloaderInfo))
                    {
                        iFlashblockSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;
                        bRetryEnabled = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).RetryEnabled;
                        bVariableBaudRateSupported = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).VariableBaudRate;
                        iMaxBlocksOnXMODEM = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).MaxBlockCount;
                        iResponseMinTime = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).AnswerMinTime;
                        iRetryRequestMinTime = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).RetryMinTime;

                        if (bVariableBaudRateSupported)
                        {
                            // CheckBaurateOfPortWrappper may narrow the range to what the port
                            // supports; the version in this class leaves it unchanged.
                            iMaxBaudRate = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).MaxBaudRate;
                            iMinBaudRate = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).MinBaudRate;
                            this.CheckBaurateOfPortWrappper(ref iMaxBaudRate, ref iMinBaudRate);
                            // Example: min 40000 and max 115200 give a step of round(75200 / 10) =
                            // 7520, so the table holds 40000, 47520 and so on up to 115200, eleven
                            // keys in all.
                            iBaudRateStep = Convert.ToInt32(Math.Round((iMaxBaudRate - iMinBaudRate) / Convert.ToDouble(C_MISADEX_VARIABLE_BAUDRATE_STEPS)));


                            for (int i = 0; i <= C_MISADEX_VARIABLE_BAUDRATE_STEPS; i++)
                            {
                                dicBaudRateFailRates.Add(iMinBaudRate + (iBaudRateStep * i), 0);
                                if (!bVariableBaudRateSet)
                                {
                                    // The port is raised only to the first step above its current
                                    // rate, for example from 20000 to 40000 with the steps above.
                                    // A port already at or above the top step keeps its rate.
                                    if (Serial.BaudRate < iMinBaudRate + iBaudRateStep * i)
                                    {
                                        Serial.BaudRate = (iMinBaudRate + (iBaudRateStep * i));
                                        bVariableBaudRateSet = true;
                                        this.ResetPortWrapperBaudRate(false);
                                    }
                                }
                            }
                        }

                        //Delay after initial response (enumeration)
                        if (!BootloaderVersionInfo.MultiCastSupport)
                        {
                            // Single-node bootloaders get a pause of FirmwareAreaEraseTime
                            // milliseconds before the first packet; multicast ones start sending
                            // at once.
                            System.Threading.Thread.Sleep(((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).FirmwareAreaEraseTime);
                        }
                    }
                    else
                    {
                        iFlashblockSize = 128;
                        // Without XModem info, a fixed 500 ms pause and 128-byte blocks are used.
                        System.Threading.Thread.Sleep(500);
                    }
                }
                else
                {
                    iFlashblockSize = 128;
                    System.Threading.Thread.Sleep(500);
                }
            }
            catch (Exception)
            {
                iFlashblockSize = 128;
            }


            if (iFlashblockNums != (int)(Math.Max(aFlashImage.Length, 0) / (double)iFlashblockSize)) ShowAndLogDebugMessage("MISADEX bootloader: FlashblockNums are different: " + iFlashblockNums + " != " + ((Math.Max(aFlashImage.Length, 0) / iFlashblockSize) - 1), EDebugLevel.WARNING);
            // Index of the last block, so the loop below runs iFlashblockNums + 1 times. Example:
            // 300 bytes at 128 per block give ceil(2.34) - 1 = 2, so blocks 0 to 2 are sent and
            // the last one holds 44 bytes plus zero padding.
            iFlashblockNums = (int)(Math.Ceiling(Math.Max(aFlashImage.Length, 0) / (double)iFlashblockSize) - 1); // no CRC block is needed as last block!

            int iPercentage = 0;
            int iPercentage_Last = 0;
            int iFlashRetries_bl = 0;    // Counter der Schreibversuche des Pakets
            bool bFirstXModemDataBlock = true;   // For AdjustedXL (Calculate performance with first two blocks).
            bool bSendReturn = false;            // This flag is set if a whole burst of packages of blocksize is sended. For example if a burst of 20 packages are sended, this flag is set and processed for timeout calculation
            bool bCancelFlashDownload = false;
            // iFlashBlockPos is moved back inside the body on a NAK and on a retry. The loop
            // increment then lands on the packet to resend.
            for (int iFlashBlockPos = 0; iFlashBlockPos <= iFlashblockNums; iFlashBlockPos++)
            {
                //Vorbereitung des XModem Pakets
                byte[] aWriteBuffer = new byte[iFlashblockSize + 4 + 1]; // Paket ohne 1 Byte Pagenummer
                // Each buffer is the block size plus 5 bytes: SOH, package number, its complement,
                // the data and a 2-byte CRC, so 128-byte blocks give 133 bytes. The number is
                // position + 1 modulo 256, so position 255 gives 0 with complement 255.
                byte bPackageNumber = Convert.ToByte((iFlashBlockPos + 1) & 0xFF);

                //Kontrollparameter im XModem-Paket
                aWriteBuffer[0] = C_XMODEM_SOH;
                aWriteBuffer[1] = bPackageNumber;
                aWriteBuffer[2] = Convert.ToByte(0xFF - bPackageNumber);

                //Auffüllen das XModem-Packets mit dem verbleibenden Rest....oder Teilstück des Flash-Abbildes
                if (aFlashImage.Length < ((iFlashBlockPos * iFlashblockSize) + iFlashblockSize))
                {
                    //Nicht das gesamte XModem Paket verwenden
                    Array.Copy(aFlashImage, (iFlashBlockPos * iFlashblockSize), aWriteBuffer, 3, aFlashImage.Length - (iFlashBlockPos * iFlashblockSize));
                }
                else
                {
                    //Gesamtes XModem Paket ohne den Anfangsbytes verwenden....
                    Array.Copy(aFlashImage, (iFlashBlockPos * iFlashblockSize), aWriteBuffer, 3, iFlashblockSize);
                }

                //Berechnung der CRC vom aktuellen XModem-Paket (Alle Flashdaten).
                byte[] aCRCBuffer = new byte[iFlashblockSize];
                // The CRC covers the whole data area, including the zero padding of a short last
                // block, and starts from 0xFFFF.
                Array.Copy(aWriteBuffer, 3, aCRCBuffer, 0, iFlashblockSize);
                iCurrentPkgCRC = CalculateCRC16XMODE1021(aCRCBuffer, iFlashblockSize, 0xFFFF);

                //Packagechecksum am Ende...
                aWriteBuffer[iFlashblockSize + 3 + 0] = (byte)(iCurrentPkgCRC >> 8); // achtung nachts ist mit big endian alles andersrum!
                // The CRC goes high byte first, at offset size + 3, then the low byte at size + 4.
                aWriteBuffer[iFlashblockSize + 4 + 0] = (byte)(iCurrentPkgCRC & 0xFF);

                ShowAndLogDebugMessage("CRC: " + aWriteBuffer[iFlashblockSize + 3 + 0].ToString("X2") + " " + aWriteBuffer[iFlashblockSize + 4 + 0].ToString("X2"), EDebugLevel.INFORMATION);

                //Check ob weitere Pakete vorhanden sind....
                if (iFlashblockNums != 0)
                {
                    // Example: position 1 with last index 4 gives round(25.0) = 25, and a
                    // single-block image (last index 0) reports 100 at once. Updates are raised
                    // only when the rounded value changes.
                    iPercentage = Convert.ToInt32(Math.Round((Convert.ToDouble(iFlashBlockPos) / Convert.ToDouble(iFlashblockNums)) * 100));
                }
                else
                {
                    iPercentage = 100;
                }

                if (iPercentage_Last != iPercentage)
                {
                    iPercentage_Last = iPercentage;
                    this.DoInvokePercentageUpdate(iPercentage_Last);
                }

                // Timeouts are recalculated for the first packet, for the packet after a reply
                // point and on every retry. A retry passes the retry minimum time instead of the
                // answer minimum time.
                if (bFirstXModemDataBlock || bSendReturn || bRetryRequest)
                {
                    bFirstXModemDataBlock = false;
                    this.RecalcTimeoutForTranferData(iFlashblockSize, bSendReturn, bRetryRequest ? iRetryRequestMinTime : iResponseMinTime);
                }

                // A packet waits for a 2-byte reply when bursts are off (0 or 1), at each non-zero
                // multiple of the burst length, and at the last block. Example: burst 4 and last
                // index 9 make positions 4, 8 and 9 wait, giving bursts 0 to 4, 5 to 8, and 9.
                if (iMaxBlocksOnXMODEM <= 1 || (((iFlashBlockPos != 0) && (iFlashBlockPos % iMaxBlocksOnXMODEM) == 0) || (iFlashBlockPos == iFlashblockNums)))
                {
                    aDataToRead = new byte[2]; // XModem Package response
                    bSendReturn = true;
                }
                else
                {
                    // A zero-length read sends the packet without waiting. The first silent packet
                    // after a reply point sets bFirstXModemDataBlock, so the following packet
                    // recalculates the timeouts once more, this time for silent sending.
                    aDataToRead = new byte[0]; // No response
                    if (bSendReturn)
                    {
                        bFirstXModemDataBlock = true;
                        bSendReturn = false;
                    }
                }

                //########################################################################################
                //Sende XModem-Paket (Zunächst einmal schicken und prüfen, ob die SecKey-Prüfung in Ordnung ist)...
                //########################################################################################
                oError = TransferFlashPackage(aWriteBuffer, iFlashblockSize + 5, out aDataToRead, aDataToRead.Length, bEncrypted);

                //####################################################################################################################################
                //Wenn Fehlerfrei, Antwort (XModem Packege) prüfen...Wert 0x00 = Kein XModem-Paket gesendet + evtl vorhandener Wert für den Downloadstep
                //####################################################################################################################################
                if ((aDataToRead.Length != 0) && oError.IsError == false)
                {
                    if (aDataToRead[0] == C_XMODEM_ACK)
                    {
                        //ACK
                        ShowAndLogDebugMessage("Block send ACK", EDebugLevel.VERBOSE);
                    }
                    else if (aDataToRead[0] == C_XMODEM_NAK)
                    {
                        //NAK
                        ShowAndLogDebugMessage("Block send NAK", EDebugLevel.INFORMATION);
                        oError = new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);

                        // The NAK's second byte is the package number the device wants, and the
                        // offset is how far back that lies, counted across the wrap at 255.
                        // Example: sending 2 while the device names 254 gives 255 - 254 + 2 + 1 =
                        // 4 (254, 255, 0, 1, 2). Sending 5 against 3 gives 2.
                        int iPageFailOffset = 0;
                        if (bPackageNumber < aDataToRead[1])
                        {
                            iPageFailOffset = 255 - aDataToRead[1] + bPackageNumber + 1;
                        }
                        else
                        {
                            iPageFailOffset = bPackageNumber - aDataToRead[1];
                        }

                        // The rewind is capped at one burst length.
                        if (iPageFailOffset > iMaxBlocksOnXMODEM)
                        {
                            iPageFailOffset = iMaxBlocksOnXMODEM;
                        }
                        // Together with the decrement in the retry path and the loop increment,
                        // this resends from the package the device named. Example: position 4
                        // (package 5) with a NAK for 3 becomes 2, then 1, then 2 again, which is
                        // package 3.
                        iFlashBlockPos = iFlashBlockPos - iPageFailOffset;
                    }
                    else
                    {
                        ShowAndLogDebugMessage("Block message contains no cmd: " + aDataToRead[0].ToString("X2"), EDebugLevel.ERROR);
                        oError = new SCommunicationError(ECommunicationError.SENDING_DATA_FAILED);
                    }
                }

                //#####################################################################################################
                //Retryhandling bei der Datenübertragung einbaun...bei Nak d.h. Paket falsch empfangen sonst: Timout-Error
                //#####################################################################################################
                if (oError.IsError)
                {
                    //Wenn Fehler aufgetreten, prüfen ob SXModem Protokoll dies unterstützt. Wird über Bootloader (0xD2) im XModem-Protokoll bekannt gegeben...Packet wieder zurücksetzen + Retry-Request
                    if (bRetryEnabled == true)
                    {
                        iFlashBlockPos--; // revert Flash-Block-Counter, it would be easier, if seek time of LIN adapter was not so high ...
                        // bRetryRequest makes the next pass recalculate the timeouts with the
                        // retry minimum time.
                        bRetryRequest = true;

                        // Baud handling runs only for failures at reply points. The failure is
                        // booked against the current rate, which is looked up as a key of the
                        // table.
                        if (bVariableBaudRateSupported && bSendReturn)
                        {
                            dicBaudRateFailRates[Serial.BaudRate]++;
                            // Above the minimum, the rate drops one step, or to the minimum when
                            // one more step would reach or pass it, and the port is reset with its
                            // buffers cleared. At the minimum, retries go on until that rate has
                            // FlashDataRetries failures, and then the loop ends.
                            if (Serial.BaudRate != iMinBaudRate)
                            {
                                bFirstXModemDataBlock = true;
                                if (iMinBaudRate < Serial.BaudRate - iBaudRateStep)
                                {
                                    //Use next step for serial communication making slower
                                    ShowAndLogDebugMessage("SET BAUDRATE (Slow) to: " + (Serial.BaudRate - iBaudRateStep), EDebugLevel.INFORMATION);
                                    Serial.BaudRate = (Serial.BaudRate - iBaudRateStep);
                                }
                                else
                                {
                                    //Use highest baudrate for serial communication making slower
                                    ShowAndLogDebugMessage("SET BAUDRATE (Slow/MIN) to: " + iMinBaudRate, EDebugLevel.INFORMATION);
                                    Serial.BaudRate = iMinBaudRate;
                                }
                                this.ResetPortWrapperBaudRate(true);
                            }
                            else if (dicBaudRateFailRates[Serial.BaudRate] >= this.FlashDataRetries)
                            {
                                ShowAndLogDebugMessage("Cancel Flash Download: Fails reached 3 at lowest baudrate", EDebugLevel.ERROR);
                                break;
                            }

                            // Resetting the success counter makes the next up-step wait a full run
                            // at the new rate. continue skips the up-step logic for this failed
                            // packet.
                            iBaudratePerformance_Max_Counter = 0;
                            continue;
                        }
                        else
                        {
                            // Without baud stepping, failures within a burst are counted. With
                            // FlashDataRetries = 3, the first two are retried and the third ends
                            // the loop.
                            if (iFlashRetries_bl < this.FlashDataRetries - 1)
                            {
                                iFlashRetries_bl++;
                                continue;
                            }
                            else
                            {
                                ShowAndLogDebugMessage("Cancel Flash Download: Retry failed", EDebugLevel.ERROR);
                                break;
                            }
                        }
                    }
                    else
                    {
                        ShowAndLogDebugMessage("Cancel Flash Download: No retries, transmitting failed", EDebugLevel.ERROR);
                        // Breaking out leaves oError set, so the EOT stage is skipped and the
                        // error is returned.
                        break;
                    }
                }
                else
                {
                    // A clean packet ends retry mode, so the next recalculation goes back to the
                    // answer minimum time.
                    bRetryRequest = false;
                }

                //####################################################################################################
                //Baudratenanpassung bei fehlerfreier Flashdatenübertragung
                //####################################################################################################
                if (bVariableBaudRateSupported)
                {
                    //Normaler Ablauf -> Prozessor-performance wieder erhöhen!
                    if (Serial.BaudRate != iMaxBaudRate)
                    {
                        // Counts packets since the last rate change or failure. The rate rises one
                        // step at a reply point once this count exceeds 25 times (failures at the
                        // next step + 1); for example, a next step with 1 recorded failure needs
                        // more than 50 packets. A step with 3 or more failures is not chosen
                        // again.
                        iBaudratePerformance_Max_Counter++;
                        if ((iBaudratePerformance_Max_Counter > (25 * (dicBaudRateFailRates[Serial.BaudRate + iBaudRateStep] + 1))) && bSendReturn)
                        {
                            // erfolgreich, so oft gelaufen das das nächste Baudratenlevel easy erreicht wird
                            iBaudratePerformance_Max_Counter = 0;
                            if (dicBaudRateFailRates[Serial.BaudRate + iBaudRateStep] < 3)
                            {
                                bFirstXModemDataBlock = true;
                                // Steps up by one, or to the maximum when another step would reach
                                // or pass it; buffers are not cleared on this path.
                                if (iMaxBaudRate > Serial.BaudRate + iBaudRateStep)
                                {
                                    //Use next step for serial communication making data faster
                                    ShowAndLogDebugMessage("SET BAUDRATE (Fast) to: " + (Serial.BaudRate + iBaudRateStep), EDebugLevel.INFORMATION);
                                    Serial.BaudRate = (Serial.BaudRate + iBaudRateStep);
                                }
                                else
                                {
                                    //Use highest baudrate for serial communication making data faster
                                    ShowAndLogDebugMessage("SET BAUDRATE (Fast/MAX) to: " + iMaxBaudRate, EDebugLevel.INFORMATION);
                                    Serial.BaudRate = iMaxBaudRate;
                                }
                                this.ResetPortWrapperBaudRate(false); // not need to clear buffers, because it's done in the receive() function above
                            }
                        }
                    }
                }
                else
                {
                    if (bSendReturn)
                    {
                        // Without variable baud, a reply point that succeeded resets the retry
                        // counter, so each burst gets its own retry budget.
                        iFlashRetries_bl = 0; // Zurücksetzen, um für einen späteren Fehler wieder einen Retry zu haben
                    }
                }
            }

            // EOT is sent only if the loop finished without an error; a loop ended by break
            // returns that error instead.
            if (!oError.IsError)
            {
                ShowAndLogDebugMessage("Send EOT", EDebugLevel.VERBOSE);

                // The EOT frame has the same length as a data packet. Only byte 0 is set to EOT,
                // and the rest is random filler.
                byte[] aWriteBuffer = new byte[iFlashblockSize + 4 + 1];
                new Random().NextBytes(aWriteBuffer);
                aWriteBuffer[0] = C_XMODEM_EOT;
                aDataToRead = new byte[1];

                //########################################################################################
                //Sende XModem-Paket (Zunächst einmal schicken und prüfen, ob die SecKey-Prüfung in Ordnung ist)...
                //########################################################################################
                iFlashRetries_bl = 0;
                // The loop exits on success, on an error with retries disabled, or after
                // FlashDataRetries failed attempts with retries enabled; the last two cases return
                // the error. iResponseTimeout is used only here, as the break time.
                do
                {
                    //####################################################################################################################################
                    //Prüfe Antwort
                    //####################################################################################################################################
                    oError = TransferFlashPackageAndCheckResponse(aWriteBuffer, aWriteBuffer.Length, out aDataToRead, aDataToRead.Length, bEncrypted, iResponseTimeout);

                    //#####################################################################################################
                    //Retryhandling bei der Datenübertragung einbaun...bei Nak d.h. Paket falsch empfangen sonst: Timout-Error
                    //#####################################################################################################
                    if (oError.IsError)
                    {
                        //Wenn Fehler aufgetreten, prüfen ob SXModem Protokoll dies unterstützt. Wird über Bootloader (0xD2) im XModem-Protokoll bekannt gegeben...Packet wieder zurücksetzen + Retry-Request
                        if (bRetryEnabled == true)
                        {
                            // Clearing the flag keeps the do-while running for another attempt.
                            bCancelFlashDownload = false; // Deactivate  cancel
                            if (iFlashRetries_bl < this.FlashDataRetries - 1)
                            {
                                //Es sind noch Retries erlaubt...Retry verwenden....
                                ShowAndLogDebugMessage("Retry EOT pkg", EDebugLevel.WARNING);
                                iFlashRetries_bl++;
                            }
                            else
                            {
                                break; // return error!
                            }
                        }
                        else
                        {
                            ShowAndLogDebugMessage("EOT Failed: " + oError.ToString(), EDebugLevel.ERROR);
                            bCancelFlashDownload = true; // Cancel, because last bl-packet failed
                        }
                    }
                    else
                    {
                        //Ende des Transfers....
                        ShowAndLogDebugMessage("EOT ACK", EDebugLevel.VERBOSE);
                        bCancelFlashDownload = true;
                    }
                } while (!bCancelFlashDownload);
            }

            return oError;
        }

        /// <summary>
        /// Searches for closer baudrate limits near user parameters
        /// </summary>
        /// <param name="iMaxBaudRate"></param>
        /// <param name="iMinBaudRate"></param>
        protected virtual void CheckBaurateOfPortWrappper(ref int iMaxBaudRate, ref int iMinBaudRate)
        {
        }

        #endregion

        /// <summary>
        /// Transfers a package normally, but checks if the response have been XModem_NAK too if retry is enabled...
        /// </summary>
        /// <param name="aWriteBuffer"></param>
        /// <param name="iBytesToWrite"></param>
        /// <param name="aReadBuffer"></param>
        /// <param name="iBytesToRead"></param>
        /// <param name="bEncrypted"></param>
        /// <param name="iBreakTime"></param>
        /// <returns></returns>
        private SCommunicationError TransferFlashPackageAndCheckResponse(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            // Maps outcomes to errors: a transport error becomes RESPONSE_CMD_NOT_OK, with the
            // underlying error only logged; a NAK becomes LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED;
            // any other first byte becomes SENDING_DATA_FAILED. Only the EOT stage uses it. The
            // data packets check their replies inline because they need the package number carried
            // in a NAK.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            //#####################################################################################################
            //Sende XModem-Paket....
            //#####################################################################################################
            oError = TransferFlashPackage(aWriteBuffer, iBytesToWrite, out aReadBuffer, iBytesToRead, bEncrypted, iBreakTime);

            //#####################################################################################################
            //Prüfe das Ergebnis, ob die CRC valide ist + ob die Messages OK sind....bleibt im Retry-Block...
            //#####################################################################################################
            if (oError.IsError == false)
            {
                //Das Ergebnis wird geprüft...
                if (aReadBuffer[0] == C_XMODEM_ACK)
                {
                    //ACK
                    ShowAndLogDebugMessage("Block send ACK", EDebugLevel.VERBOSE);
                }
                else if (aReadBuffer[0] == C_XMODEM_NAK)
                {
                    //NAK
                    ShowAndLogDebugMessage("Block send NAK", EDebugLevel.ERROR);
                    oError = new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }
                else
                {
                    //NOTHING
                    ShowAndLogDebugMessage("Block message contains no cmd: " + aReadBuffer[0].ToString("X2"), EDebugLevel.ERROR);
                    oError = new SCommunicationError(ECommunicationError.SENDING_DATA_FAILED);
                }
            }
            else
            {
                //Down here, if timeout occures, send requests...relieving timeouts
                ShowAndLogDebugMessage("Block read failed: " + oError.ToString(), EDebugLevel.ERROR);
                oError = new SCommunicationError(ECommunicationError.RESPONSE_CMD_NOT_OK);
            }

            return oError;
        }

        /// <summary>
        /// Transfers a package with the flash communication protocol of the bootloader.
        /// </summary>
        /// <param name="aWriteBuffer"></param>
        /// <param name="iBytesToWrite"></param>
        /// <param name="aReadBuffer"></param>
        /// <param name="iBytesToRead"></param>
        /// <param name="bEncrypted"></param>
        /// <param name="iBreakTime"></param>
        /// <returns></returns>
        private SCommunicationError TransferFlashPackage(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            // Dispatches on the protocol version in the bootloader info to one of four virtual
            // senders. Info of another type gives UNSUPPORTED_DATA, and UNKNOWN or unlisted
            // versions give WRONG_DEVICE_RESPONSE; in these cases the out buffer is the zeroed
            // array of the requested length.
            EFlashCommunicationProtocolVersion eProtocolVersion = EFlashCommunicationProtocolVersion.UNKNOWN;
            aReadBuffer = new byte[iBytesToRead];

            if (BootloaderVersionInfo.SpecificBootloaderInfo.GetType() == typeof(SXModemBootloaderInfo))
            {
                eProtocolVersion = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).FlashCommunicationProtocolVersion;
            }
            else
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }

            switch (eProtocolVersion)
            {
                case EFlashCommunicationProtocolVersion.UNKNOWN:
                    {
                        return new SCommunicationError(ECommunicationError.WRONG_DEVICE_RESPONSE);
                    }
                case EFlashCommunicationProtocolVersion.XMODEM_115KB_133b_FRAME:
                    {
                        return TransferFlashPackage115KB133Byte(aWriteBuffer, iBytesToWrite, out aReadBuffer, iBytesToRead, bEncrypted, iBreakTime);
                    }
                case EFlashCommunicationProtocolVersion.XMODEM_20KB_8b_FRAME:
                    {
                        // Both 20 kBaud variants call SetLINCommunicationTimeout with 255 and the
                        // reset flag before every package. The version of that method in this
                        // class does nothing.
                        this.SetLINCommunicationTimeout(255, true);
                        return TransferFlashPackages20KB8Bytes(aWriteBuffer, iBytesToWrite, out aReadBuffer, iBytesToRead, bEncrypted, iBreakTime);
                    }
                case EFlashCommunicationProtocolVersion.XMODEM_115KB_PagePlus5b_FRAME:
                    {
                        return TransferFlashPackage115KBPageSize(aWriteBuffer, iBytesToWrite, out aReadBuffer, iBytesToRead, bEncrypted, iBreakTime);
                    }
                case EFlashCommunicationProtocolVersion.XMODEM_20KB_8b_FRAME_Signed:
                    {
                        this.SetLINCommunicationTimeout(255, true);
                        return TransferFlashPackages20KB8BytesPackagesSigned(aWriteBuffer, iBytesToWrite, out aReadBuffer, iBytesToRead, bEncrypted, iBreakTime);
                    }
                default:
                    {
                        return new SCommunicationError(ECommunicationError.WRONG_DEVICE_RESPONSE);
                    }
            }
        }

        internal virtual SCommunicationError TransferFlashPackage115KB133Byte(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            // All four senders in this class only return BL_FLASH_MODE_NOT_SUPPORTED with a zeroed
            // reply of the requested length. A subclass must override the one its protocol version
            // selects.
            aReadBuffer = new byte[iBytesToRead];

            return new SCommunicationError(ECommunicationError.BL_FLASH_MODE_NOT_SUPPORTED);
        }

        internal virtual SCommunicationError TransferFlashPackages20KB8Bytes(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            aReadBuffer = new byte[iBytesToRead];

            return new SCommunicationError(ECommunicationError.BL_FLASH_MODE_NOT_SUPPORTED);
        }

        internal virtual SCommunicationError TransferFlashPackage115KBPageSize(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            aReadBuffer = new byte[iBytesToRead];

            return new SCommunicationError(ECommunicationError.BL_FLASH_MODE_NOT_SUPPORTED);
        }

        internal virtual SCommunicationError TransferFlashPackages20KB8BytesPackagesSigned(byte[] aWriteBuffer, int iBytesToWrite, out byte[] aReadBuffer, int iBytesToRead, bool bEncrypted, int iBreakTime = -1)
        {
            aReadBuffer = new byte[iBytesToRead];

            return new SCommunicationError(ECommunicationError.BL_FLASH_MODE_NOT_SUPPORTED);
        }

        protected virtual void SetLINCommunicationTimeout(byte iTimeInSeconds, bool bResetAfterTimeoutDone = false)
        {
            // do nothing here, override this function in your device to implement variable timeout
        }

        #region Upload Commands!!!!

        /// <summary>
        /// Mit ChipID/Sender-ID, wenn in 20k-Verbindung mit Handset die CTM_PARAMATER (zum Beispiel) in den Flash geschreiben wurde.
        /// </summary>
        /// <param name="chipID"></param>
        /// <returns></returns>
        internal SCommunicationError GetMCUID(out byte[] chipID)
        {
            // Convenience overloads that discard one of the two outputs.
            StructChipID oParsedChipID = new StructChipID();
            return GetMCUID(out chipID, out oParsedChipID);
        }

        internal SCommunicationError GetMCUID(out StructChipID parsedChipID)
        {
            byte[] chipID;
            return GetMCUID(out chipID, out parsedChipID);
        }

        internal SCommunicationError GetMCUID(out byte[] chipID, out StructChipID parsedChipID)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aReadData = new byte[12];
            parsedChipID = new StructChipID();
            chipID = new byte[0];
            int iStructVersion;
            // Reads the UID block with BL_CMD_UID; its length comes from the device, not from the
            // 12 requested. StructChipID needs at least 3 bytes and takes the first three in
            // reverse order with 0 in front. A shorter block returns success with an empty chipID.
            oError = TransferRawDataPageIndexing((byte)EBIN_CMD.BL_CMD_UID, out aReadData, 12, out iStructVersion);
            if ((oError.IsError == false) && (aReadData.Length >= 3))
            {
                chipID = aReadData;
                try
                {
                    parsedChipID = new StructChipID(0, chipID[2], chipID[1], chipID[0]);
                }
                catch (Exception eError)
                {
                    oError = new SCommunicationError(ECommunicationError.REQUESTED_INFORMATION_INVALID, eError);
                }
            }
            return oError;
        }


        /// <summary>
        /// Liefert die MCUID (Customer + F-Kennung...
        /// </summary>
        /// <param name="mCUID"></param>
        /// <returns></returns>
        internal SCommunicationError GetMCUIdentification(out byte[] mCUID)
        {
            SCustomerID parsed;
            return GetMCUIdentification(out mCUID, out parsed);
        }

        internal SCommunicationError GetMCUIdentification(out SCustomerID parsed)
        {
            byte[] mCUID;
            return GetMCUIdentification(out mCUID, out parsed);
        }

        internal SCommunicationError GetMCUIdentification(out byte[] mCUID, out SCustomerID parsed)
        {
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aReadData = new byte[4];
            parsed = new SCustomerID();
            mCUID = new byte[0];
            int iStructVersion;
            // Reads the block for BL_CMD_MCU. When it holds 4 or more bytes, the first four are
            // converted into the value given to SCustomerID. A shorter reply returns success with
            // an empty array.
            oError = TransferRawDataPageIndexing((byte)EBIN_CMD.BL_CMD_MCU, out aReadData, 4, out iStructVersion);
            if ((oError.IsError == false) && (aReadData.Length >= 4))
            {
                mCUID = aReadData;
                try
                {
                    parsed = new SCustomerID(Tools.ConvertByteArray2Int(aReadData, 0, 4, false, true));
                }
                catch (Exception eError)
                {
                    oError = new SCommunicationError(ECommunicationError.REQUESTED_INFORMATION_INVALID, eError);
                }
            }
            return oError;
        }

        internal SCommunicationError GetMCUParameterPage(out byte[] pageTP100)
        {
            // Returns the parameter page at whatever length the device header announces; on
            // failure pageTP100 stays empty.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aReadData = new byte[128];
            pageTP100 = new byte[0];
            int iStructVersion;
            oError = TransferRawDataPageIndexing((byte)EBIN_CMD.BL_CMD_MCUPARAM, out aReadData, 128, out iStructVersion);
            if (oError.IsError == false)
            {
                pageTP100 = aReadData;
            }
            return oError;
        }

        #endregion

        #region extended Upload Commands !!!! (compatible to multicast)

        /// <summary>
        /// Start app of current application
        /// </summary>
        /// <returns></returns>
        public override SCommunicationError StartApplication()
        {
            // Sends the single byte BL_CMD_APP_BOOT and reads one byte. Transport errors are
            // returned unchanged. ACK means success, NAK gives RESPONSE_CMD_NOT_OK carrying 189,
            // any other byte gives RESPONSE_CMD_UNKNOWN_OPERATION_REQUESTED carrying that byte,
            // and an empty reply gives BOOTLOADER_COMMAND_TIMEOUT.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aReadData = new byte[1];

            oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_APP_BOOT }, 1, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...
            if (oError.IsError == false)
            {
                if (aReadData.Length != 0)
                {
                    if (aReadData[0] == MISADEX_ACK)
                    {
                        ShowAndLogDebugMessage("BL_CMD_APP_BOOT send OK", EDebugLevel.VERBOSE);
                    }
                    else if (aReadData[0] == MISADEX_NAK)
                    {
                        ShowAndLogDebugMessage("BL_CMD_APP_BOOT send NOK", EDebugLevel.ERROR);
                        oError = new SCommunicationError(ECommunicationError.RESPONSE_CMD_NOT_OK, new SCommunicationError.SErrorSpecifier<int>(MISADEX_NAK));
                    }
                    else
                    {
                        ShowAndLogDebugMessage("BL_CMD_APP_BOOT send Failed: " + oError.ToString(), EDebugLevel.ERROR);
                        oError = new SCommunicationError(ECommunicationError.RESPONSE_CMD_UNKNOWN_OPERATION_REQUESTED, new SCommunicationError.SErrorSpecifier<int>(aReadData[0]));
                    }
                }
                else
                {
                    ShowAndLogDebugMessage("BL_CMD_APP_BOOT send Failed: " + oError.ToString(), EDebugLevel.ERROR);
                    oError = new SCommunicationError(ECommunicationError.BOOTLOADER_COMMAND_TIMEOUT);
                }
            }
            return oError;
        }

        public SCommunicationError DestroyKeySet()
        {
            // Same exchange as StartApplication, with BL_CMD_DESTROY_KEYSET. Here an unknown byte
            // maps to LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED and an empty reply to
            // RESPONSE_CMD_NOT_OK.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aReadData = new byte[1];

            oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_DESTROY_KEYSET }, 1, out aReadData, 1);
            if (oError.IsError == false)
            {
                if (aReadData.Length != 0)
                {
                    if (aReadData[0] == MISADEX_ACK)
                    {
                        ShowAndLogDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send OK", EDebugLevel.VERBOSE);
                    }
                    else if (aReadData[0] == MISADEX_NAK)
                    {
                        ShowAndLogDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send NOK", EDebugLevel.ERROR);
                        oError = new SCommunicationError(ECommunicationError.RESPONSE_CMD_NOT_OK, new SCommunicationError.SErrorSpecifier<int>(MISADEX_NAK));
                    }
                    else
                    {
                        ShowAndLogDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send Failed: " + oError.ToString(), EDebugLevel.ERROR);
                        oError = new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED, new SCommunicationError.SErrorSpecifier<int>(aReadData[0]));
                    }
                }
                else
                {
                    ShowAndLogDebugMessage("BL_CMD_DESTROY_INVALID_KEYSET send Failed: " + oError.ToString(), EDebugLevel.ERROR);
                    oError = new SCommunicationError(ECommunicationError.RESPONSE_CMD_NOT_OK);
                }
            }

            return oError;
        }

        /// <summary>
        /// Dwonload command for factory parameter (encrypted if flash image data is encrypted correct!)
        /// </summary>
        /// <param name="aFactoryParameterImage"></param>
        /// <returns></returns>
        public SCommunicationError DownloadFactoryParameterNonEncrytped(byte[] aFactoryParameterImage)
        {
            // All download methods follow one sequence. They reject null or empty images and check
            // that the image fits the region's page count times page size. Then they raise the LIN
            // timeout, send the two-byte upload command with 0x01, require an accepting reply from
            // CheckResponse, and stream the image through TransferFlashData. BootloaderVersionInfo
            // must already hold an SXModemBootloaderInfo from GetBootloaderInfo, or the unboxing
            // cast throws.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aFactoryParameterImage == null) || aFactoryParameterImage.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }

            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_Factory;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            // Example: 4 factory pages of 128 bytes allow 512 bytes, so a 600-byte image is
            // refused before anything is sent.
            if ((iPages * iPageSize) < aFactoryParameterImage.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                // The raised value stays in force for the whole transfer. The finally block waits
                // 500 ms and sets the timeout back to 5 on every exit path, including the early
                // returns.
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_FACTORY_PARAMETER_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                // A transport error on the command returns before any packet is sent, and still
                // passes through the finally block.
                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                return TransferFlashData(aFactoryParameterImage, 0, false);
            }
            finally
            {
                Thread.Sleep(500);
                this.SetLINCommunicationTimeout(5);
            }
        }

        /// <summary>
        /// Dwonload command for user parameter
        /// </summary>
        /// <param name="aUserParameterImage"></param>
        /// <returns></returns>
        public SCommunicationError DownloadUserParameterNonEncrypted(byte[] aUserParameterImage)
        {
            // Same sequence as the factory download, sized by PagesNum_User and using
            // BL_CMD_USER_PARAMETER_UPLOAD. The response timeout of 0 is used only as the EOT
            // break time.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aUserParameterImage == null) || aUserParameterImage.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }

            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_User;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            if ((iPages * iPageSize) < aUserParameterImage.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_USER_PARAMETER_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                return TransferFlashData(aUserParameterImage, 0, false);
            }
            finally
            {
                Thread.Sleep(500);
                this.SetLINCommunicationTimeout(5);
            }
        }

        public SCommunicationError DownloadAppEncrytped(byte[] aFlashImage)
        {
            // Application download with encryption flagged to the package senders, sized by
            // PagesNum_App. On multicast bootloaders the read timeout is widened for the upload
            // command only, and a successful transfer is followed by StartAppInternal.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aFlashImage == null) || aFlashImage.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }
            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_App;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            int iOldReadTimeout = 0;
            int iOldWriteTimeout = 0;

            if ((iPages * iPageSize) < aFlashImage.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                if (BootloaderVersionInfo.MultiCastSupport)
                {
                    //HS Delay after erase command is acknowledged. Send-Package-Timeout (P3) is too high (see bootloader manual)
                    iOldReadTimeout = Serial.ReadTimeout;
                    iOldWriteTimeout = Serial.WriteTimeout;
                    // The command reply may take as long as the firmware area erase. The read
                    // timeout is widened for this one exchange and restored right after it, before
                    // the reply is checked.
                    Serial.ReadTimeout = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).FirmwareAreaEraseTime;
                }

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_SEC_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                if (BootloaderVersionInfo.MultiCastSupport)
                {
                    //HS Delay after erase command is acknowledged. Send-Package-Timeout (P3) is too high (see bootloader manual)
                    Serial.ReadTimeout = iOldReadTimeout;
                    Serial.WriteTimeout = iOldWriteTimeout;
                }

                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                oError = TransferFlashData(aFlashImage, 500, true);
                if (oError.IsError == false)
                {
                    if (BootloaderVersionInfo.MultiCastSupport)
                    {
                        // Only multicast bootloaders are started from here; single-node ones are
                        // left as they are.
                        this.StartAppInternal();
                    }
                }
                return oError;
            }
            finally
            {
                // After 1.4 seconds, the blue-red interface has just copied the pages from the upper flash memory to the lower one. Now, delay until MCU is ready with new application
                if (!BootloaderVersionInfo.MultiCastSupport)
                {
                    // On this path the 500 ms settle delay is skipped for multicast bootloaders,
                    // unlike in the other download methods.
                    Thread.Sleep(500);
                }
                this.SetLINCommunicationTimeout(5);
            }
        }

        public SCommunicationError DownloadAppNonEncrypted(byte[] aFlashImage)
        {
            // Same as DownloadAppEncrytped but with BL_CMD_UPLOAD and encryption off, and the
            // final 500 ms delay runs for every bootloader type.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aFlashImage == null) || aFlashImage.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }
            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_App;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            int iOldReadTimeout = 0;
            int iOldWriteTimeout = 0;

            if ((iPages * iPageSize) < aFlashImage.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                if (BootloaderVersionInfo.MultiCastSupport)
                {
                    iOldReadTimeout = Serial.ReadTimeout;
                    iOldWriteTimeout = Serial.WriteTimeout;
                    // Same widened read timeout for the upload command as in the encrypted path.
                    Serial.ReadTimeout = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).FirmwareAreaEraseTime;
                }

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                if (BootloaderVersionInfo.MultiCastSupport)
                {
                    Serial.ReadTimeout = iOldReadTimeout;
                    Serial.WriteTimeout = iOldWriteTimeout;
                }

                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                oError = TransferFlashData(aFlashImage, 500, false);
                if (oError.IsError == false)
                {
                    if (BootloaderVersionInfo.MultiCastSupport)
                    {
                        this.StartAppInternal();
                    }
                }
                return oError;
            }
            finally
            {
                Thread.Sleep(500);
                this.SetLINCommunicationTimeout(5);
            }
        }

        public SCommunicationError DownloadBootloaderEncrypted(byte[] aFlashImage)
        {
            // Bootloader update with encryption, sized by PagesNum_BL, with no multicast timeout
            // handling and no start step afterwards.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aFlashImage == null) || aFlashImage.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }

            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_BL;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            if ((iPages * iPageSize) < aFlashImage.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_SEC_BLDR_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                return TransferFlashData(aFlashImage, 500, true);
            }
            finally
            {
                Thread.Sleep(500);
                this.SetLINCommunicationTimeout(5);
            }
        }

        public SCommunicationError DownloadBootloaderUpdateNonEncrypted(byte[] aFlashImage)
        {
            // Unencrypted counterpart using BL_CMD_BLDR_UPLOAD, sized by PagesNum_BL.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aFlashImage == null) || aFlashImage.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }

            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_BL;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            if ((iPages * iPageSize) < aFlashImage.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_BLDR_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                return TransferFlashData(aFlashImage, 500, false);
            }
            finally
            {
                Thread.Sleep(500);
                this.SetLINCommunicationTimeout(5);
            }
        }

        public override SCommunicationError DownloadKeySetEncrytped(byte[] aKeySet)
        {
            // Encrypted key set upload, sized by PagesNum_Additional. ParseBootloaderInfos fills
            // that count only for type 0 info and sets it to 0 for types 1 and 2, so with those
            // types every non-empty key set fails the size check.
            SCommunicationError oError = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Variable declaration and initialization
            if ((aKeySet == null) || aKeySet.Length == 0)
            {
                return new SCommunicationError(ECommunicationError.UNSUPPORTED_DATA);
            }

            byte[] aReadData = new byte[1];
            int iPages = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PagesNum_Additional;
            int iPageSize = ((SXModemBootloaderInfo)BootloaderVersionInfo.SpecificBootloaderInfo).PageSize;

            if ((iPages * iPageSize) < aKeySet.Length)
            {
                return new SCommunicationError(ECommunicationError.OPERATION_NOT_ALLOWED_DUE_TO_DATA_SIZE);
            }

            try
            {
                this.SetLINCommunicationTimeout(255);
                //Timout sollte schon gesetzt sein....wird dann von Transferdata verwendet...(normal sollten 20-30 s ausreichend sein)

                //Senden des Bootloader-Downloadbefehls zunächst einmal ohne den Schlüsselsatz. Der Schlüsselsatz muss noch verschlüsselt werden!
                oError = TransferRawData(new byte[] { (byte)EBIN_CMD.BL_CMD_KEYSET_UPLOAD, 0x01 }, 2, out aReadData, 1); // Wirft bei richtiger ABwicklung ein Timeout/Fehlerantwort erscheiint...

                if (oError.IsError == true) return oError;

                if (CheckResponse(aReadData) == false)
                {
                    return new SCommunicationError(ECommunicationError.LINXCH_ERROR_SEND_FLASH_PACKAGES_FAILED);
                }

                //####################################################################################################################################
                //Sendet den XModem und das SXModem-Flashpaket (Code-Daten...)
                //####################################################################################################################################
                return TransferFlashData(aKeySet, 500, true);
            }
            finally
            {
                Thread.Sleep(500);
                this.SetLINCommunicationTimeout(5);
            }
        }

        #endregion

        #region Helpers

        private bool CheckResponse(byte[] aReadData)
        {
            // Used after each upload command to decide whether packets may follow. A null or empty
            // reply counts as refusal without a log entry.
            if ((aReadData == null) || (aReadData.Length < 1))
            {
                return false;
            }

            // The MISADEX ACK, the XModem ACK and the XModem 'C' start byte all count as readiness.
            // Any other byte, or an empty or null reply, counts as refusal.
            if ((aReadData[0] == MISADEX_ACK) || (aReadData[0] == C_XMODEM_ACK) || (aReadData[0] == C_XMODEM_NCG))
            {
                ShowAndLogDebugMessage("20kBaud CMD send successful with OK: 0x" + aReadData[0].ToString("X2"), EDebugLevel.VERBOSE);
                return true;
            }
            else if ((aReadData[0] == MISADEX_NAK) || (aReadData[0] == C_XMODEM_NAK))
            {
                ShowAndLogDebugMessage("20kBaud CMD send failed with NOK: 0x" + aReadData[0].ToString("X2"), EDebugLevel.ERROR);
                return false;
            }

            ShowAndLogDebugMessage("20kBaud CMD send failed with UNKNOWN: 0x" + aReadData[0].ToString("X2"), EDebugLevel.ERROR);
            return false;
        }

        private static string GetSupportedAlgorithmsText(int iAlgorithmsSupported)
        {
            // Builds a space-separated list from the bit mask: 0x05 gives TEA and XTEA1 with a
            // trailing space, and 0 gives an empty string, which the ToString methods replace with
            // None.
            string sAlgorithms = "";
            if ((iAlgorithmsSupported & 0x01) != 0) sAlgorithms += "TEA ";
            if ((iAlgorithmsSupported & 0x02) != 0) sAlgorithms += "XTEA ";
            if ((iAlgorithmsSupported & 0x04) != 0) sAlgorithms += "XTEA1 ";
            if ((iAlgorithmsSupported & 0x08) != 0) sAlgorithms += "XTEA2 ";
            if ((iAlgorithmsSupported & 0x10) != 0) sAlgorithms += "XTEA3 ";
            return sAlgorithms;
        }

        private static uint GetKeyHashValue(byte[] aKeyHash)
        {
            // Returns 0 for null and, through the catch, for arrays shorter than 4 bytes, such as
            // the empty ones set by the init constructors. Otherwise it reads the already reversed
            // bytes in host order.
            if (aKeyHash == null)
            {
                return 0;
            }
            try
            {
                return BitConverter.ToUInt32(aKeyHash, 0);
            }
            catch (Exception)
            {
                return 0;
            }
        }

        #endregion

        public override bool SetAddress(byte aAddress)
        {
            // Compares the exact runtime type, so only the listed types accept a new node address.
            // A class derived from them returns false and keeps its address.
            if ((this.GetType() == typeof(UnknownMISADEXBootloader)) ||
                (this.GetType() == typeof(MISADEXBootloaderXModemDMS)) ||
                (this.GetType() == typeof(MISADEXBootloaderXModemHS)))
            {
                this.NodeAddress = aAddress;
                return true;
            }
            return false;
        }

        public static SCommunicationError ParseBootloaderInfos(byte[] aReadData1, byte[] aReadData2, ref StructBootloaderInfo oBootloaderInfo)
        {
            // Static decoder for the two 8-byte replies to sub-commands 1 and 4. The first gives
            // page geometry and protocol; the second gives multicast, retry, burst and baud
            // settings. It reads the static BigEndian and the MCUModel and SWVersion of the
            // incoming info, and replaces that info with a copy holding the new
            // SXModemBootloaderInfo. Any exception, such as a reply shorter than 8 bytes, becomes
            // REQUESTED_INFORMATION_INVALID.
            EProductLine productLine;
            int pageSize, appPages, blPages, factoryPages, userPages, additionalPages;
            EFlashCommunicationProtocolVersion eProtocolVersion = EFlashCommunicationProtocolVersion.UNKNOWN;

            int iMaxBaudRate = 0;
            int iMinBaudRate = 0;
            bool bVariableBaudRateSupported = false;
            bool bRetryEnabled = false;
            bool bMulticastSupported = false;

            int iFirmwareAreaEraseTime = 0;
            int iBlocksOnXModem = 0;
            int iAnswerMinTime = 0;
            int iRetryRequestMinTime = 0;

            try
            {
                byte[] endian;
                // The type is the first byte minus 66, taken as a byte: 66, 67 and 68 select types
                // 0, 1 and 2. Bytes below 66 wrap to large values and, like 69 and above, give
                // BOOTLOADER_UNSUPPORTED_BOOTLOADER_INFO_TYPE_RECEIVED.
                switch ((byte)(aReadData1[0] - MISADEX_RESPONSE_CONNECT))
                {
                    case 0: //Typ 0: Office Data

                        productLine = EProductLine.OFFICE;
                        // The page size is 2 to the power of the stored byte, so 7 gives 128. Type
                        // 0 fixes the protocol to the 133-byte frame and fills all five page
                        // counts, with a 16-bit application count at offsets 2 and 3.
                        pageSize = Convert.ToInt32(Math.Round(Math.Pow(2, aReadData1[1]), 0, MidpointRounding.AwayFromZero));
                        if (BigEndian)
                        {
                            endian = new byte[2];
                            Array.Copy(aReadData1, 2, endian, 0, 2);
                            Array.Reverse(endian);
                            appPages = BitConverter.ToUInt16(endian, 0);
                        }
                        else
                        {
                            appPages = BitConverter.ToUInt16(aReadData1, 2);
                        }
                        blPages = aReadData1[4];
                        factoryPages = aReadData1[5];
                        userPages = aReadData1[6];
                        additionalPages = aReadData1[7];
                        eProtocolVersion = EFlashCommunicationProtocolVersion.XMODEM_115KB_133b_FRAME;

                        break;

                    case 1: //Typ 1 Area Data

                        // Type 1 takes the product line from byte 7 and the protocol version from
                        // byte 1. The exponent is at offset 2, application pages at 3 and 4,
                        // bootloader pages at 5 and user pages at 6; factory and additional counts
                        // are 0.
                        productLine = (EProductLine)aReadData1[7];
                        pageSize = Convert.ToInt32(Math.Round(Math.Pow(2, aReadData1[2]), 0, MidpointRounding.AwayFromZero));

                        if (BigEndian)
                        {
                            endian = new byte[2];
                            Array.Copy(aReadData1, 3, endian, 0, 2);
                            Array.Reverse(endian);
                            appPages = BitConverter.ToUInt16(endian, 0);
                        }
                        else
                        {
                            appPages = BitConverter.ToUInt16(aReadData1, 3);
                        }
                        blPages = aReadData1[5];
                        factoryPages = 0;
                        userPages = aReadData1[6];
                        additionalPages = 0;
                        eProtocolVersion = (EFlashCommunicationProtocolVersion)aReadData1[1];
                        break;

                    case 2: //Typ 2 Modul + Area

                        // Type 2 keeps only the low nibble of byte 7 as the product line. It moves
                        // the bootloader page count to offset 3 and the application count to
                        // offsets 4 and 5.
                        productLine = (EProductLine)(aReadData1[7] & 0x0F);
                        pageSize = Convert.ToInt32(Math.Round(Math.Pow(2, aReadData1[2]), 0, MidpointRounding.AwayFromZero));
                        blPages = aReadData1[3];
                        if (BigEndian)
                        {
                            endian = new byte[2];
                            Array.Copy(aReadData1, 4, endian, 0, 2);
                            Array.Reverse(endian);
                            appPages = BitConverter.ToUInt16(endian, 0);
                        }
                        else
                        {
                            appPages = BitConverter.ToUInt16(aReadData1, 4);
                        }
                        factoryPages = 0;
                        userPages = aReadData1[6];
                        additionalPages = 0;
                        eProtocolVersion = (EFlashCommunicationProtocolVersion)aReadData1[1];
                        break;

                    default:
                        return new SCommunicationError(ECommunicationError.BOOTLOADER_UNSUPPORTED_BOOTLOADER_INFO_TYPE_RECEIVED);
                }

                //Multicast support
                if ((aReadData2[0] != MISADEX_NAK) && (aReadData2[0] >= MISADEX_RESPONSE_CONNECT))
                {
                    // 0x0: old, but not supported in MBL
                    // 0x1..0xF actual implemenatiton for mbl
                    byte[] aDataLong = new byte[4];
                    byte[] aDataShort = new byte[2];
                    // The subtype is again the first byte minus 66. Subtypes other than 0 and 1
                    // leave every setting at false or 0.
                    switch ((byte)(aReadData2[0] - MISADEX_RESPONSE_CONNECT))
                    {
                        case 0: //NRU1
                            // Subtype 0 packs three values into byte 1: bit 0 is multicast, bit 1
                            // is retry, and bits 2 to 7 times 4 give the burst length. For
                            // example, 0x13 gives multicast, retry and (0x10 >> 2) * 4 = 16.
                            // Variable baud is on whenever the burst length is non-zero, and the
                            // answer and retry minimum times are fixed at 4 and 14.
                            bMulticastSupported = (aReadData2[1] & 0x01) != 0;
                            bRetryEnabled = (aReadData2[1] & 0x02) != 0;
                            iBlocksOnXModem = (((aReadData2[1] & 0xFC) >> 2) * 4);
                            bVariableBaudRateSupported = iBlocksOnXModem != 0;
                            //new bytes
                            aDataLong = new byte[4];
                            Array.Copy(aReadData2, 4, aDataLong, 0, 4);
                            if (BigEndian)
                            {
                                // In big-endian mode bytes 4 to 7 are reversed as one 4-byte unit
                                // before the shorts are read. The baud pair and the erase time are
                                // then both taken from the swapped order.
                                Array.Reverse(aDataLong);
                            }
                            aDataShort = new byte[2];
                            Array.Copy(aDataLong, 0, aDataShort, 0, 2);
                            // Max and min baud share 24 bits. Max is the low 12 bits of the short
                            // at bytes 0 and 1, min is the upper 12 bits of the short at bytes 1
                            // and 2, and each is multiplied by 100. Example on a little-endian
                            // host: {0x80, 0x04, 0x19, 0x05} gives 0x0480 = 1152, so 115200;
                            // 0x1904 >> 4 = 400, so 40000; and an erase time of 5 * 10 = 50.
                            iMaxBaudRate = (BitConverter.ToUInt16(aDataShort, 0) & 4095) * 100;
                            Array.Copy(aDataLong, 1, aDataShort, 0, 2);
                            iMinBaudRate = ((BitConverter.ToUInt16(aDataShort, 0) >> 4) & 4095) * 100;
                            iFirmwareAreaEraseTime = aDataLong[3] * 10;
                            iAnswerMinTime = 4;
                            iRetryRequestMinTime = 14;
                            break;

                        case 1:
                            bMulticastSupported = (aReadData2[1] & 0x01) != 0;
                            bRetryEnabled = (aReadData2[1] & 0x02) != 0;
                            // Subtype 1 reuses bits 0 and 1 of byte 1 but turns bits 2 to 7, times
                            // 8, into the retry minimum time. Byte 2 times 2 is the answer minimum
                            // time and byte 3 the burst length. For example, byte 1 = 0x0B gives
                            // multicast, retry and a retry time of 2 * 8 = 16.
                            iRetryRequestMinTime = (((aReadData2[1] & 0xFC) >> 2) * 8);
                            iAnswerMinTime = (aReadData2[2] * 2);
                            iBlocksOnXModem = aReadData2[3];
                            bVariableBaudRateSupported = iBlocksOnXModem != 0;
                            //new bytes
                            aDataLong = new byte[4];
                            Array.Copy(aReadData2, 4, aDataLong, 0, 4);
                            if (BigEndian)
                            {
                                Array.Reverse(aDataLong);
                            }
                            aDataShort = new byte[2];
                            Array.Copy(aDataLong, 0, aDataShort, 0, 2);
                            iMaxBaudRate = (BitConverter.ToUInt16(aDataShort, 0) & 4095) * 100;
                            Array.Copy(aDataLong, 1, aDataShort, 0, 2);
                            iMinBaudRate = ((BitConverter.ToUInt16(aDataShort, 0) >> 4) & 4095) * 100;
                            iFirmwareAreaEraseTime = aDataLong[3] * 10;
                            break;
                        //Version is ignored for now, could be changed in the future.

                        default:
                            //nothing...
                            break;
                    }
                }
                else
                {
                    // Without a usable second block, 20 kBaud 8-byte-frame bootloaders get a burst
                    // length of 1. They get variable baud only at version 1.5.0 on the HANDSET
                    // product line. All other protocols get burst length 0, and both branches use
                    // an erase time of 100 and an answer minimum time of 15.
                    if (eProtocolVersion == EFlashCommunicationProtocolVersion.XMODEM_20KB_8b_FRAME)
                    {
                        bMulticastSupported = false;
                        bVariableBaudRateSupported = (oBootloaderInfo.SWVersion == new Version(1, 5, 0)) && (productLine == EProductLine.HANDSET); // Handset encrypted bootloader 20kBaud (only if bl version = 1.5.0)
                        bRetryEnabled = false;
                        iMaxBaudRate = 0;
                        iMinBaudRate = 0;
                        iBlocksOnXModem = 1;
                        iFirmwareAreaEraseTime = 100;
                        iAnswerMinTime = 15;
                        iRetryRequestMinTime = 0;
                    }
                    else
                    {
                        bMulticastSupported = false;
                        bVariableBaudRateSupported = false;
                        bRetryEnabled = false;
                        iMaxBaudRate = 0;
                        iMinBaudRate = 0;
                        iBlocksOnXModem = 0;
                        iFirmwareAreaEraseTime = 100;
                        iAnswerMinTime = 15;
                        iRetryRequestMinTime = 0;
                    }
                }

                // Collects the decoded values into the specific info struct, which TransferData
                // and the download methods later read back from BootloaderVersionInfo.
                SXModemBootloaderInfo oSpecificBootloaderInfo = new SXModemBootloaderInfo
                {
                    MCUModel = (EMCUModel)oBootloaderInfo.MCUModel,
                    ProductLine = productLine,

                    PageSize = pageSize,
                    PagesNum_App = appPages,
                    PagesNum_BL = blPages,
                    PagesNum_Factory = factoryPages,
                    PagesNum_User = userPages,
                    PagesNum_Additional = additionalPages,
                    FlashCommunicationProtocolVersion = eProtocolVersion,

                    MultiCastSupported = bMulticastSupported,
                    RetryEnabled = bVariableBaudRateSupported,

                    VariableBaudRate = bRetryEnabled,
                    MaxBaudRate = iMaxBaudRate,
                    MinBaudRate = iMinBaudRate,

                    MaxBlockCount = iBlocksOnXModem,
                    FirmwareAreaEraseTime = iFirmwareAreaEraseTime,
                    AnswerMinTime = iAnswerMinTime,
                    RetryMinTime = iRetryRequestMinTime
                };

                // The copy constructor carries over the fields GetBootloaderInfo already set.
                // Multicast support is mirrored at top level, where the download methods check it.
                oBootloaderInfo = new StructBootloaderInfo(oBootloaderInfo)
                {
                    MultiCastSupport = oSpecificBootloaderInfo.MultiCastSupported,
                    SpecificBootloaderInfo = oSpecificBootloaderInfo
                };

                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            catch (Exception eError)
            {
                return new SCommunicationError(ECommunicationError.REQUESTED_INFORMATION_INVALID, eError);
            }
        }

        protected virtual byte[] GetConnectionCommand(byte bNodeAddress)
        {
            // Default connect request: command, node address and sub-command 0. GetBootloaderInfo
            // rewrites bytes 0 to 2 of whatever array an override returns.
            return new byte[] { (byte)EBIN_CMD.BL_CMD_CONNECT, bNodeAddress, 0 };
        }

        #region Multicast

        public virtual bool CheckMultiCastResponse(Dictionary<IMulticastBLDevice, List<byte>> dicResponse, out List<byte> lstWorstRespone)
        {
            // Scans per-device replies in the dictionary's order to pick one for the retry logic,
            // skipping replies of one byte or less. An ACK is picked only while nothing is picked
            // yet. A NAK replaces the pick when its package number is lower than any seen before,
            // and since the start value is 256 the first NAK always does. Any other first byte is
            // picked and ends the scan. The result is false when no ACK or NAK was picked.
            bool bNok = false;
            List<byte> lstWorstResponse = new List<byte>();
            int iBestNakNum = 256;
            foreach (KeyValuePair<IMulticastBLDevice, List<byte>> sResponse in dicResponse)
            {
                if (sResponse.Value.Count > 1)
                {
                    byte[] aResponse = sResponse.Value.ToArray();
                    if (aResponse[0] == C_XMODEM_ACK) // ACK
                    {
                        //ACK
                        ShowAndLogDebugMessage("Block send ACK", EDebugLevel.VERBOSE);

                        //No error, go on...
                        if (lstWorstResponse.Count < 1) // ACK is found, this is best for us, no retry adjustments needed
                        {
                            lstWorstResponse = sResponse.Value;
                            bNok = true;
                        }
                    }
                    else if (aResponse[0] == C_XMODEM_NAK) // NAK
                    {
                        //NAK
                        ShowAndLogDebugMessage("Block send NAK", EDebugLevel.ERROR);
                        if (iBestNakNum > aResponse[1])
                        {
                            iBestNakNum = aResponse[1];
                            lstWorstResponse = sResponse.Value;
                            ShowAndLogDebugMessage("ERROR MESSAGE C_XMODEM_NAK for device: " + sResponse.Key.ReceiveAddressPPPMulticast[0].ToString("X2"), EDebugLevel.ERROR);
                            bNok = true;
                            // Normal Process, not error step + go on now...relieving timeouts
                        }
                    }
                    else
                    {
                        //NOTHING
                        ShowAndLogDebugMessage("Block message contains no cmd: " + aResponse[0].ToString("X2"), EDebugLevel.ERROR);
                        lstWorstResponse = sResponse.Value;
                        break;
                    }
                }
            }
            lstWorstRespone = lstWorstResponse;
            return bNok;
        }

        #endregion

        #region Data Types

        /// <summary>
        /// Value type holding the decoded capabilities, with internal setters. Copies are
        /// independent, so GetBootloaderInfo writes a changed copy back into
        /// SpecificBootloaderInfo.
        /// </summary>
        public struct SXModemBootloaderInfo
        {
            private EMCUModel eMCUModel;
            private EProductLine eProductLine;
            private int iPageSize;
            private int iPagesNum_App;
            private int iPagesNum_BL;
            private int iPagesNum_Factory;
            private int iPagesNum_User;
            private int iPagesNum_Additional;
            private EFlashCommunicationProtocolVersion eFlashCommunicationProtocolVersion;
            private bool bHasExtendedBootloaderInfo;
            private bool bRetryEnabled;
            private bool bMultiCastSupported;
            private bool bVariableBaudRate;
            private int iMinBaudRate;
            private int iMaxBaudRate;
            private int iMaxBlockCount;
            private int iFirmwareAreaEraseTime;
            private int iAnswerMinTime;
            private int iRetryMinTime;
            private object oExtendedBootloaderInfo;

            public SXModemBootloaderInfo(SXModemBootloaderInfo other)
            {
                // Copies every field at once by assigning the whole struct.
                this = other;
            }

            public EMCUModel MCUModel
            {
                get { return eMCUModel; }
                internal set { eMCUModel = value; }
            }

            public EProductLine ProductLine
            {
                get { return eProductLine; }
                internal set { eProductLine = value; }
            }

            public int PageSize
            {
                get { return iPageSize; }
                internal set { iPageSize = value; }
            }

            public int PagesNum_App
            {
                get { return iPagesNum_App; }
                internal set { iPagesNum_App = value; }
            }

            public int PagesNum_BL
            {
                get { return iPagesNum_BL; }
                internal set { iPagesNum_BL = value; }
            }

            public int PagesNum_Factory
            {
                get { return iPagesNum_Factory; }
                internal set { iPagesNum_Factory = value; }
            }

            public int PagesNum_User
            {
                get { return iPagesNum_User; }
                internal set { iPagesNum_User = value; }
            }

            public int PagesNum_Additional
            {
                get { return iPagesNum_Additional; }
                internal set { iPagesNum_Additional = value; }
            }

            public EFlashCommunicationProtocolVersion FlashCommunicationProtocolVersion
            {
                get { return eFlashCommunicationProtocolVersion; }
                internal set { eFlashCommunicationProtocolVersion = value; }
            }

            public bool HasExtendedBootloaderInfo
            {
                get { return bHasExtendedBootloaderInfo; }
                internal set { bHasExtendedBootloaderInfo = value; }
            }

            public bool RetryEnabled
            {
                get { return bRetryEnabled; }
                internal set { bRetryEnabled = value; }
            }

            public bool MultiCastSupported
            {
                get { return bMultiCastSupported; }
                internal set { bMultiCastSupported = value; }
            }

            public bool VariableBaudRate
            {
                get { return bVariableBaudRate; }
                internal set { bVariableBaudRate = value; }
            }

            public int MinBaudRate
            {
                get { return iMinBaudRate; }
                internal set { iMinBaudRate = value; }
            }

            public int MaxBaudRate
            {
                get { return iMaxBaudRate; }
                internal set { iMaxBaudRate = value; }
            }

            public int MaxBlockCount
            {
                get { return iMaxBlockCount; }
                internal set { iMaxBlockCount = value; }
            }

            public int FirmwareAreaEraseTime
            {
                get { return iFirmwareAreaEraseTime; }
                internal set { iFirmwareAreaEraseTime = value; }
            }

            public int AnswerMinTime
            {
                get { return iAnswerMinTime; }
                internal set { iAnswerMinTime = value; }
            }

            public int RetryMinTime
            {
                get { return iRetryMinTime; }
                internal set { iRetryMinTime = value; }
            }

            public object ExtendedBootloaderInfo
            {
                get
                {
                    return oExtendedBootloaderInfo;
                }
                set
                {
                    // Setting the extended info also marks it as present; nothing in this struct
                    // clears that flag.
                    oExtendedBootloaderInfo = value;
                    HasExtendedBootloaderInfo = true;
                }
            }
        }

        /// <summary>
        /// Decoded status block for structure version 0. The bool constructor starts from zeros and
        /// empty arrays, which BitConverter.ToString in ToString accepts; the argument's value is
        /// ignored.
        /// </summary>
        public struct STLEExtendedBootloaderInfo
        {
            public STLEExtendedBootloaderInfo(bool init)
            {
                StructVersion = 0;
                InfoSize = 0;
                IsUpdateSuccess = false;
                IsConnected = false;
                IsPPPActive = false;
                LINNodeIndex = 0;
                AlgorithmsSupported = 0;
                CommandLoopIterations = 0;
                CommandsProcessed = 0;
                LastAssert_PointerToFile = 0;
                LastAssert_Line = 0;
                LastAssert_Pointer_Str = 0;
                NumberOfAsserts = 0;
                AssertLastWarning_PointerToMsg = 0;
                AssertLastWarning_Value = 0;
                NumberOfWarnings = 0;
                ConfigDataValid = false;
                CodeFlashLockedOnStartup = false;
                LockingRoutineFailure = false;
                PageWriteFailure = false;
                PageEraseFailure = false;
                SectorEraseFailure = false;
                FlashOp_NumberOfPageWrites = 0;
                FlashOp_NumberOfPageWriteFailures = 0;
                FlashOp_NumberOfPageErases = 0;
                FlashOp_NumberOfPageEraseFailures = 0;
                EnumerateTimeoutMicroseconds = 0;
                EnumerateMinPulseLengthMicroseconds = 0;
                EnumerateMaxPulseLengthMicroseconds = 0;
                KeyHash1 = new byte[0];
                KeyHash2 = new byte[0];
                KeyHash3 = new byte[0];
                RawData = new byte[0];
            }

            public int StructVersion { get; internal set; }

            public int InfoSize { get; internal set; }

            public bool IsUpdateSuccess { get; internal set; }

            public bool IsConnected { get; internal set; }

            public bool IsPPPActive { get; internal set; }

            public int LINNodeIndex { get; internal set; }

            public int AlgorithmsSupported { get; internal set; }

            public int CommandLoopIterations { get; internal set; }

            public int CommandsProcessed { get; internal set; }

            public int LastAssert_PointerToFile { get; internal set; }

            public int LastAssert_Line { get; internal set; }

            public int LastAssert_Pointer_Str { get; internal set; }

            public int NumberOfAsserts { get; internal set; }

            public int AssertLastWarning_PointerToMsg { get; internal set; }

            public int AssertLastWarning_Value { get; internal set; }

            public int NumberOfWarnings { get; internal set; }

            public bool ConfigDataValid { get; internal set; }

            public bool CodeFlashLockedOnStartup { get; internal set; }

            public bool LockingRoutineFailure { get; internal set; }

            public bool PageWriteFailure { get; internal set; }

            public bool PageEraseFailure { get; internal set; }

            public bool SectorEraseFailure { get; internal set; }

            public int FlashOp_NumberOfPageWrites { get; internal set; }

            public int FlashOp_NumberOfPageWriteFailures { get; internal set; }

            public int FlashOp_NumberOfPageErases { get; internal set; }

            public int FlashOp_NumberOfPageEraseFailures { get; internal set; }

            public int EnumerateTimeoutMicroseconds { get; internal set; }

            public int EnumerateMinPulseLengthMicroseconds { get; internal set; }

            public int EnumerateMaxPulseLengthMicroseconds { get; internal set; }

            public byte[] KeyHash1 { get; internal set; }

            public byte[] KeyHash2 { get; internal set; }

            public byte[] KeyHash3 { get; internal set; }

            /// <summary>
            /// The Value properties read the stored, already reversed hash bytes as an unsigned
            /// int, or give 0 when the array is missing or too short.
            /// </summary>
            public uint KeyHash1Value
            {
                get { return GetKeyHashValue(KeyHash1); }
            }

            public uint KeyHash2Value
            {
                get { return GetKeyHashValue(KeyHash2); }
            }

            public uint KeyHash3Value
            {
                get { return GetKeyHashValue(KeyHash3); }
            }

            public byte[] RawData { get; internal set; }

            public override string ToString()
            {
                // Prints the common fields first. It then prints the diagnostic section when
                // InfoSize is over 24, or the short-layout flags otherwise, followed by the hashes
                // and the raw block as dash-separated hex.
                StringBuilder sbInfo = new StringBuilder();
                sbInfo.AppendLine("Struct Version:\t\t\t" + StructVersion);
                sbInfo.AppendLine("LIN Node Index:\t\t\t" + LINNodeIndex);
                sbInfo.AppendLine("Update Success:\t\t\t" + IsUpdateSuccess);
                sbInfo.AppendLine("Connected:\t\t\t" + IsConnected);
                sbInfo.AppendLine("-");
                if (AlgorithmsSupported == 0)
                {
                    sbInfo.AppendLine("Algorithms Supported: \t\tNone");
                }
                else
                {
                    sbInfo.AppendLine("Algorithms Supported: \t\t" + GetSupportedAlgorithmsText(AlgorithmsSupported));
                }

                if (InfoSize > 24)
                {
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Command Loop Iterations:\t\t" + CommandLoopIterations);
                    sbInfo.AppendLine("Commands Processed:\t\t" + CommandsProcessed);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Last Assert PointerToFile:\t\t" + LastAssert_PointerToFile);
                    sbInfo.AppendLine("Last Assert Line:\t\t\t" + LastAssert_Line);
                    sbInfo.AppendLine("Last Assert PointerStr:\t\t" + LastAssert_Pointer_Str);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Number Of Asserts:\t\t\t" + NumberOfAsserts);
                    sbInfo.AppendLine("Number Of Warnings:\t\t" + NumberOfWarnings);
                    sbInfo.AppendLine("Assert Last Warning PointerToMsg:\t" + AssertLastWarning_PointerToMsg);
                    sbInfo.AppendLine("Assert Last Warning Value:\t\t" + AssertLastWarning_Value);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Config Data Valid:\t\t\t" + ConfigDataValid);
                    sbInfo.AppendLine("Code Flash Locked On Startup:\t" + CodeFlashLockedOnStartup);
                    sbInfo.AppendLine("Locking Routine Failure:\t\t" + LockingRoutineFailure);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("FlashOp Num Of Page Writes:\t\t" + FlashOp_NumberOfPageWrites);
                    sbInfo.AppendLine("FlashOp Num Of Page Write Failures:\t" + FlashOp_NumberOfPageWriteFailures);
                    sbInfo.AppendLine("FlashOp Num Of Page Erases:\t" + FlashOp_NumberOfPageErases);
                    sbInfo.AppendLine("FlashOp Num Of Page Erase Failures:\t" + FlashOp_NumberOfPageEraseFailures);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Enumerate Timeout:\t\t\t" + EnumerateTimeoutMicroseconds + " µs");
                    sbInfo.AppendLine("Enumerate Min Pulse Length:\t\t" + EnumerateMinPulseLengthMicroseconds + " µs");
                    sbInfo.AppendLine("Enumerate Max Pulse Length:\t\t" + EnumerateMaxPulseLengthMicroseconds + " µs");
                }
                else
                {
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("PPP Active:\t\t" + IsPPPActive);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Config Data Valid:\t\t" + ConfigDataValid);
                    sbInfo.AppendLine("Code Flash Locked On Startup:\t\t" + CodeFlashLockedOnStartup);
                    sbInfo.AppendLine("Locking Routine Failure:\t\t" + LockingRoutineFailure);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Page Write Failed:\t\t" + PageWriteFailure);
                    sbInfo.AppendLine("Page Erase Failed:\t\t" + PageEraseFailure);
                    sbInfo.AppendLine("Sector Erase Failed:\t\t" + SectorEraseFailure);
                }

                sbInfo.AppendLine("-");
                sbInfo.AppendLine("KeyHash1: \t" + BitConverter.ToString(KeyHash1) + " (" + KeyHash1Value + ")");
                sbInfo.AppendLine("KeyHash2: \t" + BitConverter.ToString(KeyHash2) + " (" + KeyHash2Value + ")");
                sbInfo.AppendLine("KeyHash3: \t" + BitConverter.ToString(KeyHash3) + " (" + KeyHash3Value + ")");
                sbInfo.AppendLine("");
                sbInfo.AppendLine("-");
                sbInfo.AppendLine("RawData: " + Environment.NewLine + BitConverter.ToString(RawData));
                return sbInfo.ToString();
            }
        }

        /// <summary>
        /// Decoded status block for structure version 1. SIZE is the only block length
        /// GetSTMBootloaderStatusInfo accepts.
        /// </summary>
        public struct SSTMExtendedBootloaderInfo
        {
            public const int SIZE = 32;

            public SSTMExtendedBootloaderInfo(bool init)
            {
                StructVersion = 0;
                InfoSize = 0;
                CommandLoopIterations = 0;
                CommandsProcessed = 0;
                IsUpdateSuccess = false;
                IsConnected = false;
                AlgorithmsSupported = 0;
                FlashReadProtectionStatus = 0;
                KeyHash1 = new byte[0];
                KeyHash2 = new byte[0];
                UID = new byte[0];
                RawData = new byte[0];
            }

            public int StructVersion { get; internal set; }

            public int InfoSize { get; internal set; }

            public uint CommandLoopIterations { get; internal set; }

            public int CommandsProcessed { get; internal set; }

            public bool IsUpdateSuccess { get; internal set; }

            public bool IsConnected { get; internal set; }

            public int AlgorithmsSupported { get; internal set; }

            public int FlashReadProtectionStatus { get; internal set; }

            public byte[] KeyHash1 { get; internal set; }

            public byte[] KeyHash2 { get; internal set; }

            public byte[] UID { get; internal set; }

            public uint KeyHash1Value
            {
                get { return GetKeyHashValue(KeyHash1); }
            }

            public uint KeyHash2Value
            {
                get { return GetKeyHashValue(KeyHash2); }
            }

            public byte[] RawData { get; internal set; }

            public override string ToString()
            {
                // Details and hashes are printed only when InfoSize equals SIZE; the raw block is
                // printed in every case.
                StringBuilder sbInfo = new StringBuilder();
                sbInfo.AppendLine("Struct Version:\t\t\t" + StructVersion);
                sbInfo.AppendLine("Update Success:\t\t\t" + IsUpdateSuccess);
                sbInfo.AppendLine("Connected:\t\t\t" + IsConnected);
                sbInfo.AppendLine("-");
                if (AlgorithmsSupported == 0)
                {
                    sbInfo.AppendLine("Algorithms Supported: \t\tNone");
                }
                else
                {
                    sbInfo.AppendLine("Algorithms Supported: \t\t" + GetSupportedAlgorithmsText(AlgorithmsSupported));
                }

                if (InfoSize == SIZE)
                {
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Command Loop Iterations:\t\t" + CommandLoopIterations);
                    sbInfo.AppendLine("Commands Processed:\t\t" + CommandsProcessed);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("Flash protection:\t\t\t" + FlashReadProtectionStatus);
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("KeyHash1: \t" + BitConverter.ToString(KeyHash1) + " (" + KeyHash1Value + ")");
                    sbInfo.AppendLine("KeyHash2: \t" + BitConverter.ToString(KeyHash2) + " (" + KeyHash2Value + ")");
                    sbInfo.AppendLine("-");
                    sbInfo.AppendLine("UID: \t" + BitConverter.ToString(UID));
                    sbInfo.AppendLine("");
                    sbInfo.AppendLine("-");
                }

                sbInfo.AppendLine("RawData: " + Environment.NewLine + BitConverter.ToString(RawData));
                return sbInfo.ToString();
            }
        }

        /// <summary>
        /// Command bytes combine the category flags below. For example, BL_CMD_SEC_UPLOAD 176 = 128
        /// + 32 + 16 (download, executable, encrypted), BL_CMD_UPLOAD 160 = 128 + 32, and
        /// BL_CMD_KEYSET_UPLOAD 146 = 128 + 16 + 2. The info commands 64 to 67 carry the info flag,
        /// and the control commands 192 to 195 carry the control bits.
        /// </summary>
        protected enum EBIN_CMD : byte
        {
            BL_CMD_ENUM = 192,
            BL_CMD_CONNECT = 193,
            BL_CMD_APP_BOOT = 194,
            BL_CMD_DESTROY_KEYSET = 195,
            BL_CMD_UPLOAD = 160,
            BL_CMD_BLDR_UPLOAD = 161,
            BL_CMD_SEC_UPLOAD = 176,
            BL_CMD_SEC_BLDR_UPLOAD = 177,
            BL_CMD_SEC_XMODEM_SEQUENCE_UPLOAD_CONTINUATION = 178,
            BL_CMD_SEC_XMODEM_SEQUENCE_UPLOAD_START = 179,
            BL_CMD_SEC_XMODEM_SEQUENCE_UPLOAD_END = 180,
            BL_CMD_FACTORY_PARAMETER_UPLOAD = 128,
            BL_CMD_USER_PARAMETER_UPLOAD = 129,
            BL_CMD_KEYSET_UPLOAD = 146,
            BL_CMD_UID = 64,
            BL_CMD_MCU = 65,
            BL_CMD_MCUPARAM = 66,
            BL_CMD_STATUS_INFO = 67,
        }

        private enum EBIN_CMD_CATEGORY : byte
        {
            BL_CMD_FLAG_CONTROL = 192,
            BL_CMD_FLAG_DOWNLOAD = 128,
            BL_CMD_FLAG_INFO = 64,
            BL_CMD_FLAG_EXECUTABLE = 32,
            BL_CMDT_FLAG_ENCRYPTED = 16,
        }

        /// <summary>
        /// Values 1 to 4 select the sender in TransferFlashPackage. Type 0 info fixes value 1,
        /// while types 1 and 2 take byte 1 of their reply as this value directly, so any other byte
        /// lands in the UNKNOWN or default branch.
        /// </summary>
        public enum EFlashCommunicationProtocolVersion : int
        {
            UNKNOWN = 0,
            XMODEM_115KB_133b_FRAME = 1,
            XMODEM_20KB_8b_FRAME = 2,
            XMODEM_115KB_PagePlus5b_FRAME = 3,
            XMODEM_20KB_8b_FRAME_Signed = 4,
        }

        #endregion
    }

    #endregion
}
