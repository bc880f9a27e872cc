/*
 * Talks to legacy LogicX boxes over a wrapped serial port using short request/answer packets.
 * TransferRawPacket does one write-then-read exchange with retries, and TransferData wraps it by
 * adding an XOR checksum to the request and checking the answer's confirm byte and checksum. The
 * EEPROM Read/Write, the version queries, lock and unlock, and the save/clear/reset commands are
 * all built on these two. The read timeout and both retry counts are shared state that every
 * transfer reads. IsAlive lowers them for a quick probe and then restores them. GetVersion
 * combines the extended firmware version with the board name into the version record kept by the
 * base class.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Ports;
using System.Threading;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.Legacy
{
    /// <summary>
    /// Legacy LogicX boxes (LogicS, LogicB, LogicK, CBX-i; Flex) on a serial port at 9600 8E1: every
    /// request is the command bytes plus an XOR checksum; the box answers with its confirm byte, the data
    /// and an XOR checksum. EEPROM words are read with 0x22 and written with 0x15 (address high, low);
    /// the version and the board id sit at 0x8000/0x8008. Port of the VB class of the same name.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownLogicXControlbox : ControlBox
    {
        #region Constants

        /// <summary>
        /// Polling interval in milliseconds used by WaitForBytesReceived while it waits for the
        /// answer.
        /// </summary>
        private const int RECEIVE_THREAD_SLEEP_TIME = 10;
        /// <summary>
        /// Default timeouts in milliseconds; InitSerialInterface applies them to the port.
        /// </summary>
        private const int TIMEOUT_READ = 1000;
        private const int TIMEOUT_WRITE = 1000;
        /// <summary>
        /// Read timeout used only while IsAlive probes, so a silent box fails each try after about
        /// 100 ms instead of a full second.
        /// </summary>
        private const int TIMEOUT_CONNECTION_CHECK = 100;
        /// <summary>
        /// Extra attempts after the first: the loops run from 0 to this value inclusive, so 1
        /// allows up to two exchanges.
        /// </summary>
        private const int TRANSFER_RETRIES_RAW_PACKET = 1;
        private const int TRANSFER_RETRIES_DATA = 1;

        /// <summary>
        /// TransferData accepts an answer only if its first byte is one of these three, and
        /// GetControlboxName maps them to board names.
        /// </summary>
        public const byte CONTROLBOX_CONFIRMBYTE_LOGIC_S = 0xC3;
        public const byte CONTROLBOX_CONFIRMBYTE_LOGIC_K = 0xE9;
        public const byte CONTROLBOX_CONFIRMBYTE_CBXi = 0xE7;
        /// <summary>
        /// EEPROM size in bytes. It is also the length limit TransferData puts on both payloads,
        /// and the span that MemoryClear and MemoryGetImage cover.
        /// </summary>
        public const int EEPROM_SIZE = 2048;
        public const byte EEPROM_WRITE_1BYTE = 0x14;
        public const byte EEPROM_WRITE_2BYTES = 0x15;
        public const byte EEPROM_READ_1BYTE = 0x21;
        public const byte EEPROM_READ_2BYTES = 0x22;
        public const byte CONTROLBOX_UNLOCK = 0x91;
        public const byte CONTROLBOX_MASTER_UNLOCK = 0x90;
        public const int EEPROM_WERKAUFTRAG_LOGICS = 0x490;
        public const int EEPROM_SERIAL_LOGICS = 0x492;
        public const int EEPROM_TESTCHECK_LOGICS = 0x495;

        #endregion

        #region Members

        /// <summary>
        /// WaitForBytesReceived measures against this field, not against the port's own timeout;
        /// the property setters keep the two equal.
        /// </summary>
        private int iTimeoutRead = TIMEOUT_READ;
        private int iTimeoutWrite = TIMEOUT_WRITE;

        public int ReadTimeout
        {
            get { return this.iTimeoutRead; }
            // The setter also writes to the port, so IsAlive's temporary value and its restore
            // both reach the live port.
            set { this.iTimeoutRead = value; Serial.ReadTimeout = value; }
        }

        public int WriteTimeout
        {
            get { return this.iTimeoutWrite; }
            set { this.iTimeoutWrite = value; Serial.WriteTimeout = value; }
        }

        /// <summary>
        /// Both retry counts are read at the start of each transfer loop; IsAlive overrides them
        /// and puts them back in its finally block.
        /// </summary>
        public int TransferRetriesRawPacket { get; set; } = TRANSFER_RETRIES_RAW_PACKET;

        public int TransferRetriesData { get; set; } = TRANSFER_RETRIES_DATA;

        #endregion

        #region Constructors

        public UnknownLogicXControlbox(IPortWrapper oSerialInterfaceInstance)
            : this(oSerialInterfaceInstance, EDevice.UnknownLogicX, "Unknown")
        {
        }

        /// <summary>
        /// Derived board classes pass their own device type and name. The port is only stored here
        /// and is not configured until InitSerialInterface runs.
        /// </summary>
        protected UnknownLogicXControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName)
            : base(EDeviceClasses.LogicXDevices, oCBType, sCBName)
        {
            this.Serial = oSerialInterfaceInstance;
        }

        /// <summary>The boxes of this family by the name they report.</summary>
        public static new Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            // Keys are the board-name strings that GetControlboxName returns, so that name can be
            // turned into the device enum.
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>
            {
                { LogicS.C_CONTROLBOX_IDENTIFIER, EDevice.LogicS },
                { LogicB.C_CONTROLBOX_IDENTIFIER, EDevice.LogicB },
                { LogicK.C_CONTROLBOX_IDENTIFIER, EDevice.LogicK },
                { CBXi.C_CONTROLBOX_IDENTIFIER, EDevice.CBXI },
                { Flex.C_CONTROLBOX_IDENTIFIER, EDevice.FLEX },
            };
            // No variants and no product entries are given for this family; both of these come
            // back empty.
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            return new Dictionary<EDevice, SProduct>();
        }

        #endregion

        #region Internal communication

        /// <summary>XOR of the first iBytes bytes.</summary>
        public static byte CalculateCheckSum(byte[] aData, int iBytes)
        {
            // Example: {0x22, 0x80, 0x00} gives 0x22 ^ 0x80 = 0xA2, then 0xA2 ^ 0x00 = 0xA2. With
            // iBytes of 0 the result is 0.
            byte bChecksum = 0;
            for (int i = 0; i < iBytes; i++)
            {
                bChecksum ^= aData[i];
            }
            return bChecksum;
        }

        /// <summary>CRC-16 (0x1021, start 0) of the password text, as the unlock command carries it.</summary>
        public int CalculateCRC16(string strInput)
        {
            // Each character is shifted in MSB first, but only its low 8 bits are used. Feedback
            // with 0x1021 happens when the register's top bit differs from the data bit. An empty
            // password gives 0.
            long lReg = 0;
            foreach (char c in strInput)
            {
                int iData = c;
                for (int bit = 7; bit >= 0; bit--)
                {
                    bool bTmp = ((lReg & 0x8000) == 0x8000) ^ ((iData & (1 << bit)) != 0);
                    // Masking to 0x7FFF before the doubling keeps the register inside 16 bits, so
                    // the cast at the end cannot overflow.
                    lReg = (lReg & 0x7FFF) * 2;
                    if (bTmp) lReg ^= 0x1021;
                }
            }
            return (int)lReg;
        }

        public override long WaitForBytesReceived(int iBytesToReceive)
        {
            // Polls BytesToRead instead of blocking on Read. With the default 1000 ms timeout and
            // 10 ms sleeps, that is about 100 polls before it returns -1.
            DateTime dtTime = DateTime.Now;
            while (Serial.BytesToRead < iBytesToReceive)
            {
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME);
                if ((DateTime.Now - dtTime).TotalMilliseconds >= this.iTimeoutRead) return -1;
            }
            // Elapsed milliseconds, which is 0 when enough bytes were already waiting. Callers
            // only check that the value is not negative.
            return (long)(DateTime.Now - dtTime).TotalMilliseconds;
        }

        public override SCommunicationError InitSerialInterface()
        {
            try
            {
                // Both buffers are discarded first so stale bytes are not counted as part of the
                // next answer. The line is then set to 9600 baud, 8 data bits, even parity, 1 stop
                // bit, with DTR off.
                Serial.DiscardOutBuffer();
                Serial.DiscardInBuffer();
                Serial.DtrEnable = false;
                Serial.BaudRate = 9600;
                Serial.Parity = Parity.Even;
                Serial.DataBits = 8;
                Serial.StopBits = StopBits.One;
                Serial.ReadTimeout = this.iTimeoutRead;
                Serial.WriteTimeout = this.iTimeoutWrite;
            }
            catch (Exception e)
            {
                // Any exception while setting up the port, for example on a closed port, becomes
                // an init error that carries the exception.
                return new SCommunicationError(ECommunicationError.SERIAL_INTERFACE_INIT_ERROR, e);
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>Writes the packet and reads iBytesToReceive bytes; the number of bytes read, or a negative code.</summary>
        public int TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, byte[] aPacketToReceive, int iBytesToReceive)
        {
            // Stays 0 if no attempt receives enough bytes in time, so a silent box gives 0 rather
            // than a negative code.
            int iBytesRead = 0;
            try
            {
                for (int i = 0; i <= this.TransferRetriesRawPacket; i++)
                {
                    // The input buffer is cleared before every attempt, so a late answer to an
                    // earlier attempt is not read as the answer to this one.
                    Serial.DiscardInBuffer();
                    Serial.DiscardOutBuffer();
                    Serial.Write(aPacketToSend, 0, iBytesToSend);
                    // Send-only requests return 0 right after the first write, without waiting and
                    // without retries.
                    if (iBytesToReceive <= 0)
                    {
                        return 0;
                    }
                    if (WaitForBytesReceived(iBytesToReceive) >= 0)
                    {
                        // At most the caller's buffer length is copied. A short read moves on to
                        // the next attempt, and after the last attempt the short count is returned
                        // as it is.
                        iBytesRead = Serial.Read(out byte[] aRead, 0, iBytesToReceive);
                        Array.Copy(aRead, 0, aPacketToReceive, 0, Math.Min(iBytesRead, aPacketToReceive.Length));
                        if (iBytesRead == iBytesToReceive) break;
                    }
                }
                return iBytesRead;
            }
            catch (Exception)
            {
                // An exception in any attempt ends all remaining attempts at once.
                return -3;
            }
        }

        /// <summary>
        /// Sends the data with its checksum; the answer must carry a LogicX confirm byte and a good
        /// checksum. The number of data bytes received, or a negative code (-1 length, -2 confirm byte,
        /// -3 checksum).
        /// </summary>
        public int TransferData(byte[] aDataToSend, int iDataBytesToSend, byte[] aDataToReceive, int iDataBytesToReceive)
        {
            // Length guards (-4 for send, -5 for receive) run before any buffer is allocated.
            if (iDataBytesToSend < 0 || iDataBytesToSend > EEPROM_SIZE) return -4;
            if (iDataBytesToReceive < 0 || iDataBytesToReceive > EEPROM_SIZE) return -5;

            // The request is the data plus its XOR. Example: reading the word at 0x0010 sends
            // {0x22, 0x00, 0x10, 0x32}, because 0x22 ^ 0x00 ^ 0x10 = 0x32.
            byte[] aRawPacketToSend = new byte[iDataBytesToSend + 1];
            Array.Copy(aDataToSend, aRawPacketToSend, iDataBytesToSend);
            aRawPacketToSend[iDataBytesToSend] = CalculateCheckSum(aDataToSend, iDataBytesToSend);
            // The answer is a confirm byte, the data and a checksum, so data + 2 bytes. When no
            // data is expected, the receive size is 0 and TransferRawPacket only sends.
            byte[] aRawPacketToReceive = new byte[(iDataBytesToReceive <= 0) ? 1 : iDataBytesToReceive + 2];
            int iReceiveSize = (iDataBytesToReceive <= 0) ? 0 : aRawPacketToReceive.Length;

            bool bOther = false, bWrongAck = false, bChecksum = false;
            int iRetValue = 0;
            for (int i = 0; i <= this.TransferRetriesData; i++)
            {
                iRetValue = TransferRawPacket(aRawPacketToSend, aRawPacketToSend.Length, aRawPacketToReceive, iReceiveSize);
                // Send-only requests return after the first transfer, without using the data
                // retries.
                if (iReceiveSize == 0) return 0;
                // The raw count minus the confirm byte and checksum must equal the expected data
                // length. Short reads and TransferRawPacket's -3 both fail this test and set
                // bOther.
                if (iRetValue - 2 == iDataBytesToReceive)
                {
                    bOther = false;
                    byte bConfirm = aRawPacketToReceive[0];
                    if (bConfirm == CONTROLBOX_CONFIRMBYTE_LOGIC_S || bConfirm == CONTROLBOX_CONFIRMBYTE_LOGIC_K || bConfirm == CONTROLBOX_CONFIRMBYTE_CBXi)
                    {
                        bWrongAck = false;
                        // The checksum covers the confirm byte and all the data bytes.
                        if (aRawPacketToReceive[aRawPacketToReceive.Length - 1] == CalculateCheckSum(aRawPacketToReceive, aRawPacketToReceive.Length - 1))
                        {
                            // The data is copied without its confirm byte.
                            Array.Copy(aRawPacketToReceive, 1, aDataToReceive, 0, iRetValue - 2);
                            return iRetValue - 2;
                        }
                        bChecksum = true;
                    }
                    else
                    {
                        bWrongAck = true;
                    }
                }
                else
                {
                    bOther = true;
                }
            }
            // Codes are chosen in the order -1, -2, -3. bOther and bWrongAck are cleared whenever
            // a later attempt gets past their check, but bChecksum stays set once any attempt saw
            // a bad checksum.
            if (bOther) return -1;
            if (bWrongAck) return -2;
            if (bChecksum) return -3;
            // Reached only if the loop never ran, which happens with a negative
            // TransferRetriesData, and then it returns 0.
            return iRetValue;
        }

        private static SCommunicationError ToError(int iResult, ECommunicationError eError)
        {
            // Any negative result maps to the given error with no count; otherwise OK is returned
            // carrying the byte count.
            return (iResult < 0) ? new SCommunicationError(eError) : new SCommunicationError(ECommunicationError.OK, iResult);
        }

        /// <summary>Firmware "major.minor" from the words at 0x8000, or null.</summary>
        private string GetVersionSimple()
        {
            // The answer data is the echoed address (high, low) followed by two bytes, and the
            // second byte is printed first. Example: data {0x80, 0x00, 0x05, 0x02} gives "2.5", in
            // decimal.
            byte[] aSend = { 0x22, 0x80, 0x00 };
            byte[] aReceive = new byte[4];
            if (TransferData(aSend, 3, aReceive, 4) == 4 && aReceive[0] == aSend[1] && aReceive[1] == aSend[2])
            {
                return aReceive[3] + "." + aReceive[2];
            }
            return null;
        }

        /// <summary>Firmware "major.minor.patch": the patch level is the byte at 0x8008 unless it repeats the minor number.</summary>
        private string GetVersionExtended()
        {
            // Reads the word at 0x8008, then reads 0x8000 again through GetVersionSimple. Example:
            // with "2.5", a byte of 5 gives "2.5.0" and a byte of 7 gives "2.5.7".
            byte[] aSend = { 0x22, 0x80, 0x08 };
            byte[] aReceive = new byte[4];
            if (TransferData(aSend, 3, aReceive, 4) == 4 && aReceive[0] == aSend[1] && aReceive[1] == aSend[2])
            {
                string sVersion = GetVersionSimple();
                if (!string.IsNullOrEmpty(sVersion))
                {
                    int iPatch = (int.Parse(sVersion.Split('.')[1]) == aReceive[2]) ? 0 : aReceive[2];
                    return sVersion + "." + iPatch;
                }
            }
            return null;
        }

        /// <summary>Restart by the watchdog; waits up to 5 s for the box to answer again.</summary>
        public int WatchdogReset()
        {
            // A word write to 0x8000 sent without expecting an answer. The loop then calls IsAlive
            // with no pause, and success needs the box to go silent first and then answer again; a
            // box that never drops out gives -1.
            byte[] aSend = { 0x15, 0x80, 0x00, 0x15, 0x0F };
            TransferData(aSend, 5, new byte[0], 0);
            DateTime dtTime = DateTime.Now;
            bool bWentOffline = false;
            while ((DateTime.Now - dtTime).TotalMilliseconds < 5000)
            {
                if (!IsAlive()) bWentOffline = true;
                else if (bWentOffline) return 1;
            }
            return -1;
        }

        /// <summary>Saves the data and restarts the box.</summary>
        public int Reset()
        {
            // A failed save returns its code and no restart is attempted.
            int iRetVal = DataSave();
            if (iRetVal < 0) return iRetVal;
            iRetVal = WatchdogReset();
            return (iRetVal < 0) ? iRetVal : 1;
        }

        private int DataCommand(byte bCommand)
        {
            // The command byte goes in the address-low position of a word write to 0x80xx. The
            // answer must be 4 data bytes whose second byte echoes the command (otherwise -10 or
            // -11). A 500 ms wait follows a good answer.
            byte[] aSend = { 0x15, 0x80, bCommand, 0x15, 0x0F };
            byte[] aReceive = new byte[4];
            int iBytesRead = TransferData(aSend, 5, aReceive, 4);
            if (iBytesRead < 0) return iBytesRead;
            if (iBytesRead != 4) return -10;
            if (aReceive[1] != aSend[2]) return -11;
            WaitMS(500);
            return iBytesRead;
        }

        /// <summary>Makes the written data permanent.</summary>
        public int DataSave()
        {
            return DataCommand(0x02);
        }

        /// <summary>Clears the data of the box.</summary>
        public int DataClear()
        {
            return DataCommand(0x01);
        }

        /// <summary>Whether the box is locked (firmware 0x22 and later; bit 3 of the word at 0x8007).</summary>
        public int BoxGetLockedState(out bool bLockedState)
        {
            // The state stays unlocked unless the read says otherwise. The parsed minor number is
            // decimal but is compared with 0x22 (34): "2.40" is checked, while "2.33" returns 0 as
            // unlocked.
            bLockedState = false;
            string sVersion = GetVersionSimple();
            if (string.IsNullOrEmpty(sVersion)) return -20;
            if (int.Parse(sVersion.Split('.')[1]) < 0x22) return 0;
            byte[] aSend = { 0x22, 0x80, 0x07 };
            byte[] aReceive = new byte[4];
            int iRetVal = TransferData(aSend, 3, aReceive, 4);
            // If the read fails or its echo does not match, bLockedState stays false and
            // TransferData's result is returned as it is.
            if (iRetVal == 4 && aReceive[0] == aSend[1] && aReceive[1] == aSend[2])
            {
                bLockedState = (aReceive[2] & 0x08) == 0x08;
            }
            return iRetVal;
        }

        /// <summary>Unlocks the box with the CRC-16 of the password.</summary>
        public int BoxUnlock(out bool bLockedState, string strPassword)
        {
            int iRetVal = BoxGetLockedState(out bLockedState);
            if (iRetVal < 0) return iRetVal;
            // On a little-endian machine aCrc[0] is the low byte, so the packet carries the CRC
            // high byte first. It goes out raw because this answer has no confirm-byte framing: 4
            // bytes, with the last one being the XOR of the first three.
            byte[] aCrc = BitConverter.GetBytes(CalculateCRC16(strPassword));
            byte[] aSend = { CONTROLBOX_UNLOCK, aCrc[1], aCrc[0], 0 };
            aSend[3] = CalculateCheckSum(aSend, 3);
            byte[] aReceive = new byte[4];
            iRetVal = TransferRawPacket(aSend, 4, aReceive, 4);
            // A short answer returns its non-negative count, not an error code.
            if (iRetVal < 0 || iRetVal != 4) return iRetVal;
            if (aReceive[3] != CalculateCheckSum(aReceive, 3)) return -30;
            if (aReceive[1] != aSend[1] || aReceive[2] != aSend[2]) return -31;
            // The returned state is re-read after the unlock, so it shows the box's new state.
            return BoxGetLockedState(out bLockedState);
        }

        /// <summary>Master unlock (no answer expected).</summary>
        public int BoxMasterUnlock(out bool bLockedState)
        {
            int iRetVal = BoxGetLockedState(out bLockedState);
            if (iRetVal < 0) return iRetVal;
            // The command byte plus zero bytes and their XOR, sent without waiting for an answer.
            // The method returns 0 on success and the new state through the out value.
            byte[] aSend = { CONTROLBOX_MASTER_UNLOCK, 0, 0, 0 };
            aSend[3] = CalculateCheckSum(aSend, 3);
            iRetVal = TransferRawPacket(aSend, 4, new byte[0], 0);
            if (iRetVal < 0) return iRetVal;
            iRetVal = BoxGetLockedState(out bLockedState);
            return (iRetVal < 0) ? iRetVal : 0;
        }

        /// <summary>Board name from the confirm byte (and, for a LogicS confirm, the board byte 3 = LogicS, 5 = LogicB).</summary>
        public string GetControlboxName()
        {
            // The same request as GetVersionSimple, sent raw so the confirm byte can be seen.
            // aReceive[4] is the byte that GetVersionSimple prints as the major number.
            byte[] aSend = { 0x22, 0x80, 0x00, 0 };
            aSend[3] = CalculateCheckSum(aSend, 3);
            byte[] aReceive = new byte[6];
            if (TransferRawPacket(aSend, 4, aReceive, 6) != 6) return null;
            if (aReceive[5] != CalculateCheckSum(aReceive, 5)) return null;
            if (aReceive[1] != aSend[1] || aReceive[2] != aSend[2]) return null;
            switch (aReceive[0])
            {
                case CONTROLBOX_CONFIRMBYTE_LOGIC_K: return LogicK.C_CONTROLBOX_IDENTIFIER;
                case CONTROLBOX_CONFIRMBYTE_CBXi: return CBXi.C_CONTROLBOX_IDENTIFIER;
                case CONTROLBOX_CONFIRMBYTE_LOGIC_S:
                    return (aReceive[4] == 0x03) ? LogicS.C_CONTROLBOX_IDENTIFIER : (aReceive[4] == 0x05) ? LogicB.C_CONTROLBOX_IDENTIFIER : "Unknown-LogicS";
                // "Unknown" means a valid answer with an unrecognised confirm byte, while null
                // means there was no valid answer.
                default: return "Unknown";
            }
        }

        /// <summary>Writes 0xFF over the whole EEPROM.</summary>
        public int MemoryClear()
        {
            // 1024 separate word writes. The first failure returns -1, even though the earlier
            // words have already been overwritten.
            byte[] aFF = { 0xFF, 0xFF };
            for (int i = 0; i < EEPROM_SIZE; i += 2)
            {
                SCommunicationError oError = Write(aFF, i, 2);
                if (oError.IsError) return -1;
            }
            return EEPROM_SIZE;
        }

        /// <summary>Reads the whole EEPROM.</summary>
        public int MemoryGetImage(out byte[] aImageBuffer)
        {
            aImageBuffer = new byte[0];
            // Goes through Read, so this is 1024 word reads, and any one failure discards the
            // whole image.
            SCommunicationError oError = Read(out byte[] aImage, 0, EEPROM_SIZE);
            if (oError.IsError) return -1;
            aImageBuffer = aImage;
            return EEPROM_SIZE;
        }

        #endregion

        #region ControlBox

        public override SCommunicationError Connect()
        {
            // Connect only configures the port and probes the box; Disconnect below does nothing.
            SCommunicationError oError = InitSerialInterface();
            if (oError.IsError) return oError;
            return IsAlive() ? new SCommunicationError(ECommunicationError.OK) : new SCommunicationError(ECommunicationError.DEVICE_NOT_RESPONDING);
        }

        public override SCommunicationError Disconnect()
        {
            return new SCommunicationError(ECommunicationError.OK);
        }

        public override SCommunicationError Command(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            // Raw passthrough: the caller supplies the checksum and any framing, and the result
            // goes through ToError.
            aPacketToReceive = new byte[Math.Max(0, iBytesToReceive)];
            return ToError(TransferRawPacket(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive), ECommunicationError.READ_WRITE_RESPONSE_ERROR);
        }

        /// <summary>Reads EEPROM words (0x22) and an odd last byte (0x21); the box echoes each address.</summary>
        public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            aReadData = new byte[iBytesToRead];
            // For an odd count, the words are read first and then one byte after the last word.
            // Example: address 0x10 with 5 bytes reads words at 0x10 and 0x12, then the byte at
            // 0x14.
            bool bOneByte = (iBytesToRead % 2) != 0;
            int iWords = bOneByte ? iBytesToRead - 1 : iBytesToRead;
            int iRead = 0;
            long l = lAddress;
            byte[] aReceive = new byte[4];
            for (; l < lAddress + iWords; l += 2)
            {
                // The byte casts keep only the low 16 bits of the address.
                byte[] aSend = { EEPROM_READ_2BYTES, (byte)(l >> 8), (byte)l };
                int iBytes = TransferData(aSend, 3, aReceive, 4);
                // On failure the error carries the number of bytes read so far; aReadData keeps
                // its full length, with zeros where nothing was read.
                if (iBytes < 0) return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, iRead);
                if (iBytes != 4 || aReceive[0] != aSend[1] || aReceive[1] != aSend[2]) return new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED, iRead);
                aReadData[iRead++] = aReceive[2];
                aReadData[iRead++] = aReceive[3];
            }
            if (bOneByte)
            {
                byte[] aSend = { EEPROM_READ_1BYTE, (byte)(l >> 8), (byte)l };
                // A one-byte read answers with 3 data bytes: the echoed address high and low, then
                // the value.
                int iBytes = TransferData(aSend, 3, aReceive, 3);
                if (iBytes < 0) return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, iRead);
                if (iBytes != 3 || aReceive[0] != aSend[1] || aReceive[1] != aSend[2]) return new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED, iRead);
                aReadData[iRead++] = aReceive[2];
            }
            return new SCommunicationError(ECommunicationError.OK, iRead);
        }

        /// <summary>Writes EEPROM words (0x15) and an odd last byte (0x14); the box answers with the address low byte.</summary>
        public override SCommunicationError Write(byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            bool bOneByte = (iBytesToWrite % 2) != 0;
            int iWords = bOneByte ? iBytesToWrite - 1 : iBytesToWrite;
            int iWritten = 0;
            long l = lAddress;
            byte[] aReceive = new byte[1];
            for (; l < lAddress + iWords; l += 2)
            {
                // Data is indexed relative to lAddress, so aWriteData must hold at least
                // iBytesToWrite bytes.
                byte[] aSend = { EEPROM_WRITE_2BYTES, (byte)(l >> 8), (byte)l, aWriteData[l - lAddress], aWriteData[l + 1 - lAddress] };
                int iBytes = TransferData(aSend, 5, aReceive, 1);
                if (iBytes < 0) return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, iWritten);
                // The only acknowledgement is one data byte equal to the address low byte. The
                // error count gives the bytes already written.
                if (iBytes != 1 || aReceive[0] != aSend[2]) return new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED, iWritten);
                iWritten += 2;
            }
            if (bOneByte)
            {
                byte[] aSend = { EEPROM_WRITE_1BYTE, (byte)(l >> 8), (byte)l, aWriteData[l - lAddress] };
                int iBytes = TransferData(aSend, 4, aReceive, 1);
                if (iBytes < 0) return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, iWritten);
                if (iBytes != 1 || aReceive[0] != aSend[2]) return new SCommunicationError(ECommunicationError.REPLY_UNEXPECTED, iWritten);
                iWritten += 1;
            }
            return new SCommunicationError(ECommunicationError.OK, iWritten);
        }

        /// <summary>
        /// Same as IsAlive, so each call also reinitialises the port and discards its buffers.
        /// </summary>
        public override bool IsOnline()
        {
            return IsAlive();
        }

        /// <summary>The box answers the version request within the connection check timeout.</summary>
        public override bool IsAlive()
        {
            // The port is reinitialised on each probe, which discards pending bytes and reapplies
            // the line settings.
            if (InitSerialInterface().IsError) return false;
            int iReadTimeout = this.ReadTimeout;
            int iRetriesRaw = this.TransferRetriesRawPacket;
            int iRetriesData = this.TransferRetriesData;
            try
            {
                // With 100 ms, no raw retries and one data retry, a silent box costs at most two
                // exchanges, about 200 ms. The finally block restores all three settings even
                // after an exception.
                this.ReadTimeout = TIMEOUT_CONNECTION_CHECK;
                this.TransferRetriesRawPacket = 0;
                this.TransferRetriesData = 1;
                return !string.IsNullOrEmpty(GetVersionSimple());
            }
            catch (Exception)
            {
                return false;
            }
            finally
            {
                this.ReadTimeout = iReadTimeout;
                this.TransferRetriesRawPacket = iRetriesRaw;
                this.TransferRetriesData = iRetriesData;
            }
        }

        public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            SVersionInfo = new StructVersionInfo(true);
            // The version is read first, then the name. Either failure returns VERSION_INFO_ERROR,
            // and SVersionInfo keeps what its constructor set.
            string sFWVersion = GetVersionExtended();
            if (sFWVersion == null) return new SCommunicationError(ECommunicationError.VERSION_INFO_ERROR);
            string sBoxName = GetControlboxName();
            if (sBoxName == null) return new SCommunicationError(ECommunicationError.VERSION_INFO_ERROR);
            SVersionInfo.FactoryConfigVersion = new Version(0, 0, 0, 0);
            SVersionInfo.AdaptiveConfigVersion = new Version(0, 0, 0, 0);
            SVersionInfo.UserCMDProtocolVersion = new Version(0, 0);
            SVersionInfo.BootloaderVersion = new Version(0, 0, 0, 0);
            SVersionInfo.DiagVersion = new Version(0, 0, 0, 0);
            SVersionInfo.SendAddress = new byte[0];
            SVersionInfo.ReceiveAddress = new byte[0];
            SVersionInfo.CANDevice = false;
            SVersionInfo.DeviceClass = EDeviceClasses.LogicXDevices;
            // The three-part string, for example "2.5.0", parses into the firmware version, which
            // is also used as the config version.
            SVersionInfo.FirmwareVersion = new Version(sFWVersion);
            SVersionInfo.SecretLevel = 0;
            SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion;
            SVersionInfo.DeviceName = sBoxName;
            SVersionInfo.DisplayName = sBoxName;
            SVersionInfo.DeviceType = "Control-Unit";
            SVersionInfo.ProductVariant = EInternalProductVariant.STANDARD;
            SVersionInfo.ProductLine = EProductLine.OFFICE;
            SVersionInfo.FirmwarePlatformType = EFWPlatformType.OFFICE_PLATFORM;
            SVersionInfo.AdditionalInfo = "";
            SVersionInfo.MFChannels = 0;
            SVersionInfo.PWMChannels = 0;
            SVersionInfo.SensorEnabled = false;
            SVersionInfo.ModuleSupport = false;
            SVersionInfo.BLEFirmwareVersion = new Version(0, 0, 0, 0);
            SVersionInfo.WIFIFirmwareVersion = new Version(0, 0, 0, 0);
            SVersionInfo.ExternalDeviceList = new List<SExtDeviceItem>();
            // The display name is resolved through the base class, and the record is kept as
            // ControlboxVersionInfo.
            SetDeviceDisplayName(this, ref SVersionInfo);
            this.ControlboxVersionInfo = SVersionInfo;
            return new SCommunicationError(ECommunicationError.OK);
        }

        public override SCommunicationError GetChecksum(out EChecksumType EChecksumType, out long lCalculatedChecksum, long lAddress, long lBlockSize)
        {
            // Reports OK with a default type and a checksum of 0 for any range.
            EChecksumType = default;
            lCalculatedChecksum = 0;
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>Saves the data and restarts the box.</summary>
        public override SCommunicationError ParameterCommit(bool bAvoidS0)
        {
            // Any negative result from Reset becomes COMMAND_FAILED.
            return (Reset() < 0) ? new SCommunicationError(ECommunicationError.COMMAND_FAILED) : new SCommunicationError(ECommunicationError.OK);
        }

        #endregion
    }
}
