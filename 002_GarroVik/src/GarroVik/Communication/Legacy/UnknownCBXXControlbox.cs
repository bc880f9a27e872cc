/*
 * Drives a legacy control box over a serial port: it identifies the box, reads its version and
 * reads, writes or clears its 2048-byte EEPROM one byte per command. Every exchange passes through
 * TransferRawPacket, which writes a command, polls the port with WaitForBytesReceived until the
 * expected byte count arrives and retries on short or missing answers. TransferData adds checking
 * of the leading confirm byte, and the ControlBox overrides build Connect, IsAlive, GetVersion,
 * Read and Write from the single-command helpers. InitSerialInterface must run before the first
 * exchange; Connect and IsAlive both call it. The read timeout field is shared state: IsAlive
 * lowers it briefly and restores it.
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
    /// Legacy CBX-1/CBX-2 boxes on a serial port at 9600 8E1 with DTR on: two-byte commands, the box
    /// answers with the confirm byte 0x00 and the data. 0xFF 0x02 gives the version word (bit 0: 1 = CBX-1,
    /// 0 = CBX-2), 0xFF 0x01 switches to read mode, [address][0xFF] reads an EEPROM byte, [address][data]
    /// writes one (answer 0xFF 0xFF), 0xFF 0xFF ends the session. Port of the VB class of the same name.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownCBXXControlbox : ControlBox
    {
        #region Constants

        private const int RECEIVE_THREAD_SLEEP_TIME = 10;
        private const int TIMEOUT_READ = 1000;
        private const int TIMEOUT_WRITE = 1000;
        private const int TIMEOUT_CONNECTION_CHECK = 100;
        private const int TRANSFER_RETRIES_RAW_PACKET = 3;
        private const int TRANSFER_RETRIES_DATA = 3;

        public const byte CONTROLBOX_CONFIRMBYTE_CBX = 0x00;
        public const int EEPROM_SIZE = 2048;
        public const byte EEPROM_WRITE_1BYTE = 0x14;
        public const byte EEPROM_WRITE_2BYTES = 0x15;
        public const byte EEPROM_READ_1BYTE = 0x21;
        public const byte EEPROM_READ_2BYTES = 0x22;
        public const byte CONTROLBOX_UNLOCK = 0x91;
        public const byte CONTROLBOX_MASTER_UNLOCK = 0x90;
        public const byte EEPROM_WERKAUFTRAG_CBX = 0xFA;
        public const byte EEPROM_SERIAL_CBX = 0xFC;
        public const byte EEPROM_TESTCHECK_CBX = 0xFF;

        #endregion

        #region Members

        /// <summary>
        /// Backing fields for the timeout properties; WaitForBytesReceived uses iTimeoutRead for
        /// its own polling limit, so it bounds waits even though reads happen only after bytes are
        /// already buffered.
        /// </summary>
        private int iTimeoutRead = TIMEOUT_READ;
        private int iTimeoutWrite = TIMEOUT_WRITE;

        public int ReadTimeout
        {
            get { return this.iTimeoutRead; }
            // Writes through to the port immediately, so Serial must already be assigned; the
            // constructor does that before any caller can set this.
            set { this.iTimeoutRead = value; Serial.ReadTimeout = value; }
        }

        public int WriteTimeout
        {
            get { return this.iTimeoutWrite; }
            set { this.iTimeoutWrite = value; Serial.WriteTimeout = value; }
        }

        /// <summary>
        /// Number of extra attempts, so the default of 3 gives four sends per packet.
        /// </summary>
        public int TransferRetriesRawPacket { get; set; } = TRANSFER_RETRIES_RAW_PACKET;

        public int TransferRetriesData { get; set; } = TRANSFER_RETRIES_DATA;

        #endregion

        #region Constructors

        /// <summary>
        /// Public entry uses EDevice.UnknownCBXX and the name "Unknown"; the protected overload
        /// lets a subclass pass its own device type and name.
        /// </summary>
        public UnknownCBXXControlbox(IPortWrapper oSerialInterfaceInstance)
            : this(oSerialInterfaceInstance, EDevice.UnknownCBXX, "Unknown")
        {
        }

        protected UnknownCBXXControlbox(IPortWrapper oSerialInterfaceInstance, EDevice oCBType, string sCBName)
            : base(EDeviceClasses.CBXxDevices, oCBType, sCBName)
        {
            this.Serial = oSerialInterfaceInstance;
        }

        /// <summary>The boxes of this family by the name they report.</summary>
        public static new Dictionary<EDevice, SProduct> GetSupportedProducts(out Dictionary<string, EDevice> dicSupportedCBNameEnum, out Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>> dicSupportedCBVariantName)
        {
            // Maps the identifier strings that GetControlboxName returns to their device enum
            // values; the product and variant tables stay empty.
            dicSupportedCBNameEnum = new Dictionary<string, EDevice>
            {
                { CBX1.C_CONTROLBOX_IDENTIFIER, EDevice.CBX1 },
                { CBX2.C_CONTROLBOX_IDENTIFIER, EDevice.CBX2 },
            };
            dicSupportedCBVariantName = new Dictionary<EInternalProductType, Dictionary<EInternalProductVariant, List<SDeviceDisplay>>>();
            return new Dictionary<EDevice, SProduct>();
        }

        #endregion

        #region Internal communication

        /// <summary>
        /// Polls every 10 ms until the port holds at least iBytesToReceive bytes. Returns the
        /// elapsed milliseconds on success or -1 once iTimeoutRead is reached, so with the 100 ms
        /// connection check timeout about ten polls are made before giving up.
        /// </summary>
        public override long WaitForBytesReceived(int iBytesToReceive)
        {
            DateTime dtStart = DateTime.Now;
            while (Serial.BytesToRead < iBytesToReceive)
            {
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME);
                if ((DateTime.Now - dtStart).TotalMilliseconds >= this.iTimeoutRead) return -1;
            }
            return (long)(DateTime.Now - dtStart).TotalMilliseconds;
        }

        public override SCommunicationError InitSerialInterface()
        {
            try
            {
                // Stale bytes are dropped before reconfiguring so an old answer is not taken for
                // the reply to the next command.
                Serial.DiscardOutBuffer();
                Serial.DiscardInBuffer();
                Serial.DtrEnable = true;
                Serial.ParityReplace = 0;
                Serial.BaudRate = 9600;
                Serial.Parity = Parity.Even;
                Serial.DataBits = 8;
                Serial.StopBits = StopBits.One;
                // Timeouts come from the fields, so values set through the properties survive a
                // re-initialisation.
                Serial.ReadTimeout = this.iTimeoutRead;
                Serial.WriteTimeout = this.iTimeoutWrite;
            }
            catch (Exception e)
            {
                // Any exception while configuring, such as a closed port, becomes
                // SERIAL_INTERFACE_INIT_ERROR instead of propagating.
                return new SCommunicationError(ECommunicationError.SERIAL_INTERFACE_INIT_ERROR, e);
            }
            return new SCommunicationError(ECommunicationError.OK);
        }

        /// <summary>Writes the packet and reads iBytesToReceive bytes (retried); the count read is AffectedDataBytesOrElements.</summary>
        public SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, byte[] aPacketToReceive, int iBytesToReceive)
        {
            try
            {
                int iValidBytesReceived = 0;
                bool bErrorDetected = false;
                // Runs TransferRetriesRawPacket + 1 attempts; each attempt discards both buffers
                // first so leftovers of a failed attempt cannot shift the next answer.
                for (int i = 0; i <= this.TransferRetriesRawPacket; i++)
                {
                    Serial.DiscardInBuffer();
                    Serial.DiscardOutBuffer();
                    Serial.Write(aPacketToSend, 0, iBytesToSend);
                    // With nothing to receive the method returns right after the first write,
                    // without retries or waiting.
                    if (iBytesToReceive <= 0)
                    {
                        return new SCommunicationError(ECommunicationError.OK, 0);
                    }
                    if (WaitForBytesReceived(iBytesToReceive) >= 0)
                    {
                        iValidBytesReceived = Serial.Read(out byte[] aRead, 0, iBytesToReceive);
                        // Copy is clipped to the caller's buffer, so a smaller destination
                        // receives only its length.
                        Array.Copy(aRead, 0, aPacketToReceive, 0, Math.Min(iValidBytesReceived, aPacketToReceive.Length));
                        bErrorDetected = false;
                        // A complete answer ends the loop; a short one leads to another attempt,
                        // and if every attempt is short the last count is returned with OK, so
                        // callers must compare AffectedDataBytesOrElements themselves.
                        if (iValidBytesReceived == iBytesToReceive) break;
                    }
                    else
                    {
                        bErrorDetected = true;
                    }
                }
                // The result reflects only the last attempt: a timeout on the final try gives
                // RECEIVE_TIMEOUT even if earlier tries got data.
                return bErrorDetected ? new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT) : new SCommunicationError(ECommunicationError.OK, iValidBytesReceived);
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.EXCEPTION, e);
            }
        }

        /// <summary>Sends the data; the answer must start with the confirm byte 0x00. The data bytes after it are returned.</summary>
        public SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, byte[] aDataToReceive, int iDataBytesToReceive)
        {
            // Both counts are limited to the EEPROM size; negative counts are rejected.
            if (iDataBytesToSend < 0 || iDataBytesToSend > EEPROM_SIZE || iDataBytesToReceive < 0 || iDataBytesToReceive > EEPROM_SIZE)
            {
                return new SCommunicationError(ECommunicationError.INVALID_PARAMETER_VALUE);
            }
            byte[] aSend = new byte[iDataBytesToSend];
            Array.Copy(aDataToSend, aSend, iDataBytesToSend);
            // One extra byte holds the confirm byte, e.g. asking for 2 data bytes allocates 3 and
            // expects 3; asking for 0 expects nothing and returns after the send.
            byte[] aReceive = new byte[(iDataBytesToReceive <= 0) ? 1 : iDataBytesToReceive + 1];
            int iExpected = (iDataBytesToReceive <= 0) ? 0 : aReceive.Length;
            SCommunicationError oError = new SCommunicationError(ECommunicationError.OK);
            bool bWrongLength = false, bWrongConfirm = false;
            for (int i = 0; i <= this.TransferRetriesData; i++)
            {
                oError = TransferRawPacket(aSend, aSend.Length, aReceive, iExpected);
                if (iExpected == 0) return oError;
                // Success needs exactly the requested data count plus the confirm byte, and the
                // confirm byte must be 0x00; the data is then shifted down by one into
                // aDataToReceive.
                if (oError.AffectedDataBytesOrElements - 1 == iDataBytesToReceive)
                {
                    bWrongLength = false;
                    if (aReceive[0] == CONTROLBOX_CONFIRMBYTE_CBX)
                    {
                        Array.Copy(aReceive, 1, aDataToReceive, 0, oError.AffectedDataBytesOrElements - 1);
                        return new SCommunicationError(ECommunicationError.OK, oError.AffectedDataBytesOrElements - 1);
                    }
                    bWrongConfirm = true;
                }
                else
                {
                    bWrongLength = true;
                }
            }
            // After all attempts fail, a transport error of the last attempt wins, then a wrong
            // length, then a wrong confirm byte.
            if (oError.IsError) return oError;
            if (bWrongLength) return new SCommunicationError(ECommunicationError.WRONG_DATALENGTH);
            if (bWrongConfirm) return new SCommunicationError(ECommunicationError.COMMAND_NOT_ACKNOWLEDGED);
            return oError;
        }

        /// <summary>"CBX-1"/"CBX-2" from bit 0 of the version word, "Unknown" for anything else, null without answer.</summary>
        public string GetControlboxName()
        {
            byte[] aReceive = new byte[2];
            // The answer is the confirm byte plus the version word. The upper seven bits of the
            // word give the major version and bit 0 the model, e.g. 0x05 gives major 2 with bit 0
            // set, so the CBX1 identifier is returned; 0x00 or 0x01 give "Unknown".
            SCommunicationError oError = TransferRawPacket(new byte[] { 0xFF, 0x02 }, 2, aReceive, 2);
            if (oError.IsError || oError.AffectedDataBytesOrElements != 2) return null;
            if (aReceive[0] != 0) return "Unknown";
            int iMajorVersion = (aReceive[1] & 0xFE) / 2;
            if (iMajorVersion <= 0) return "Unknown";
            return ((aReceive[1] & 0x01) == 0) ? CBX2.C_CONTROLBOX_IDENTIFIER : CBX1.C_CONTROLBOX_IDENTIFIER;
        }

        /// <summary>Writes 0xFF over the whole EEPROM.</summary>
        public SCommunicationError MemoryClear()
        {
            byte[] aFF = { 0xFF, 0xFF };
            // Writes two 0xFF bytes per step, 1024 steps for the 2048 bytes, and stops at the
            // first step that fails or writes fewer than two bytes.
            for (int i = 0; i < EEPROM_SIZE; i += 2)
            {
                SCommunicationError oError = Write(aFF, i, 2);
                if (oError.IsError) return oError;
                if (oError.AffectedDataBytesOrElements != 2) return new SCommunicationError(ECommunicationError.WRITE_ERROR);
            }
            return new SCommunicationError(ECommunicationError.OK, EEPROM_SIZE);
        }

        /// <summary>Reads the whole EEPROM.</summary>
        public SCommunicationError MemoryGetImage(out byte[] aImageBuffer)
        {
            // On success the count reported is always the full EEPROM size.
            SCommunicationError oError = Read(out aImageBuffer, 0, EEPROM_SIZE);
            return oError.IsError ? oError : new SCommunicationError(ECommunicationError.OK, EEPROM_SIZE);
        }

        /// <summary>Version "1.n" (CBX-1) or "2.n" (CBX-2) from the version word.</summary>
        private static string VersionFromWord(byte bWord)
        {
            // Drops bit 0 and then joins the upper and the lower two bits of the rest as decimal
            // digits. Example: 0x1B gives 13, then 3 and 1, so "31"; bit 0 is 1, so "1.31". A word
            // giving 0 returns null.
            int iVersion = (bWord & 0xFE) / 2;
            int iMajor = int.Parse(((iVersion & 0xFC) / 4).ToString() + (iVersion & 0x03).ToString());
            if (iMajor <= 0) return null;
            return (((bWord & 0x01) == 0) ? "2." : "1.") + iMajor;
        }

        private string GetVersionSimple()
        {
            byte[] aReceive = new byte[2];
            SCommunicationError oError = TransferRawPacket(new byte[] { 0xFF, 0x02 }, 2, aReceive, 2);
            // Only a full two-byte answer with confirm byte 0x00 counts; anything else yields
            // null, which IsAlive and GetVersion treat as no box.
            if (oError.IsError || oError.AffectedDataBytesOrElements != 2 || aReceive[0] != CONTROLBOX_CONFIRMBYTE_CBX) return null;
            return VersionFromWord(aReceive[1]);
        }

        private bool SetToReadMode()
        {
            byte[] aReceive = new byte[1];
            // Sends 0xFF 0x01; true only when exactly one byte, the confirm byte 0x00, comes back.
            SCommunicationError oError = TransferRawPacket(new byte[] { 0xFF, 0x01 }, 2, aReceive, 1);
            return !oError.IsError && oError.AffectedDataBytesOrElements == 1 && aReceive[0] == CONTROLBOX_CONFIRMBYTE_CBX;
        }

        private SCommunicationError ReadEEPROMSingleByte(long lAddress, out byte bData)
        {
            byte[] aReceive = new byte[1];
            // A read is the address followed by 0xFF; the single answer byte is the data. bData is
            // set even when the transfer failed, so callers check the error first.
            SCommunicationError oError = TransferRawPacket(new byte[] { (byte)lAddress, 0xFF }, 2, aReceive, 1);
            bData = aReceive[0];
            return oError;
        }

        private SCommunicationError WriteEEPROMSingleByte(long lAddress, byte bData)
        {
            byte[] aReceive = new byte[2];
            // A write is the address followed by the data byte; the box acknowledges with two 0xFF
            // bytes, while a short answer gives WRONG_DATALENGTH.
            SCommunicationError oError = TransferRawPacket(new byte[] { (byte)lAddress, bData }, 2, aReceive, 2);
            if (oError.IsError) return oError;
            if (oError.AffectedDataBytesOrElements != 2) return new SCommunicationError(ECommunicationError.WRONG_DATALENGTH);
            return (aReceive[0] == 0xFF && aReceive[1] == 0xFF) ? new SCommunicationError(ECommunicationError.OK) : new SCommunicationError(ECommunicationError.COMMAND_NOT_ACKNOWLEDGED);
        }

        #endregion

        #region ControlBox

        public override SCommunicationError Connect()
        {
            // Reconfigures the port and then checks for an answer; IsAlive initialises the port
            // again before checking.
            SCommunicationError oError = InitSerialInterface();
            if (oError.IsError) return oError;
            return IsAlive() ? new SCommunicationError(ECommunicationError.OK) : new SCommunicationError(ECommunicationError.DEVICE_NOT_RESPONDING);
        }

        /// <summary>Ends the session (0xFF 0xFF) and gives the box time to take over the RAM data.</summary>
        public override SCommunicationError Disconnect()
        {
            // Nothing is expected back, so TransferRawPacket returns right after writing; its
            // result is ignored and OK is always returned.
            TransferRawPacket(new byte[] { 0xFF, 0xFF }, 2, new byte[1], 0);
            Thread.Sleep(50);
            return new SCommunicationError(ECommunicationError.OK);
        }

        public override SCommunicationError Command(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            // The receive buffer is sized to the requested count, clamped to zero for negative
            // counts, so the raw transfer can copy into it.
            aPacketToReceive = new byte[Math.Max(0, iBytesToReceive)];
            return TransferRawPacket(aPacketToSend, iBytesToSend, aPacketToReceive, iBytesToReceive);
        }

        /// <summary>Reads byte by byte in read mode; the count read is AffectedDataBytesOrElements.</summary>
        public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            aReadData = new byte[iBytesToRead];
            // Switches the box to read mode once before reading; the loop then sends one read
            // command per address.
            SetToReadMode();
            for (int i = 0; i < iBytesToRead; i++)
            {
                SCommunicationError oError = ReadEEPROMSingleByte(lAddress + i, out byte bData);
                if (oError.IsError) return oError;
                // On a short answer the count of bytes already read goes with WRONG_DATALENGTH,
                // e.g. a failure on the third byte reports 2.
                if (oError.AffectedDataBytesOrElements < 1) return new SCommunicationError(ECommunicationError.WRONG_DATALENGTH, i);
                aReadData[i] = bData;
            }
            return new SCommunicationError(ECommunicationError.OK, iBytesToRead);
        }

        /// <summary>Writes byte by byte; the count written is AffectedDataBytesOrElements.</summary>
        public override SCommunicationError Write(byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            int iWritten = 0;
            // Stops at iBytesToWrite or at the end of the array, whichever comes first, e.g. a
            // 3-byte array with iBytesToWrite 5 writes 3 and reports 3.
            foreach (byte bData in aWriteData)
            {
                if (iWritten >= iBytesToWrite) break;
                SCommunicationError oError = WriteEEPROMSingleByte(lAddress + iWritten, bData);
                if (oError.IsError) return oError;
                iWritten++;
            }
            return new SCommunicationError(ECommunicationError.OK, iWritten);
        }

        public override bool IsOnline()
        {
            return IsAlive();
        }

        /// <summary>The box answers the version request within the connection check timeout (3 tries each).</summary>
        public override bool IsAlive()
        {
            if (InitSerialInterface().IsError) return false;
            // Saves the caller's timeout and retry settings, shortens the read timeout to
            // TIMEOUT_CONNECTION_CHECK for a quick probe, and the finally block restores them
            // whatever the outcome.
            int iReadTimeout = this.ReadTimeout;
            int iRetriesRaw = this.TransferRetriesRawPacket;
            int iRetriesData = this.TransferRetriesData;
            try
            {
                this.ReadTimeout = TIMEOUT_CONNECTION_CHECK;
                this.TransferRetriesRawPacket = 3;
                this.TransferRetriesData = 3;
                // Alive means GetVersionSimple decoded a version; any exception counts as not
                // alive.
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
            // Two separate round trips: the version string and then the model name, and both must
            // answer for the call to succeed.
            string sVersion = GetVersionSimple();
            if (sVersion == null) return new SCommunicationError(ECommunicationError.VERSION_INFO_ERROR);
            string sName = GetControlboxName();
            if (sName == null) return new SCommunicationError(ECommunicationError.VERSION_INFO_ERROR);
            SVersionInfo.FactoryConfigVersion = new Version(0, 0, 0, 0);
            SVersionInfo.AdaptiveConfigVersion = new Version(0, 0, 0, 0);
            SVersionInfo.UserCMDProtocolVersion = new Version(0, 0);
            SVersionInfo.BootloaderVersion = new Version(0, 0, 0, 0);
            SVersionInfo.DiagVersion = new Version(0, 0, 0, 0);
            SVersionInfo.SendAddress = new byte[0];
            SVersionInfo.ReceiveAddress = new byte[0];
            SVersionInfo.CANDevice = false;
            SVersionInfo.BusType = EBUSType.UART;
            SVersionInfo.DongleSupport = false;
            SVersionInfo.ShowSecretLevel = false;
            SVersionInfo.DeviceClass = EDeviceClasses.CBXxDevices;
            // The "m.n" string from VersionFromWord, e.g. "1.31", parses into a two-part Version;
            // the configuration version is set to the same value.
            SVersionInfo.FirmwareVersion = new Version(sVersion);
            SVersionInfo.SecretLevel = 0;
            SVersionInfo.ConfigVersion = SVersionInfo.FirmwareVersion;
            SVersionInfo.DeviceName = sName;
            SVersionInfo.DisplayName = sName;
            SVersionInfo.CustomStationID = "";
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
            SetDeviceDisplayName(this, ref SVersionInfo);
            // The result is cached on the instance after the display name has been filled in.
            this.ControlboxVersionInfo = SVersionInfo;
            return new SCommunicationError(ECommunicationError.OK);
        }

        public override SCommunicationError GetChecksum(out EChecksumType EChecksumType, out long lCalculatedChecksum, long lAddress, long lBlockSize)
        {
            EChecksumType = default;
            lCalculatedChecksum = 0;
            return new SCommunicationError(ECommunicationError.OK, 0);
        }

        /// <summary>The box keeps each written byte; nothing to commit.</summary>
        public override SCommunicationError ParameterCommit(bool bAvoidS0)
        {
            return new SCommunicationError(ECommunicationError.OK);
        }

        #endregion
    }
}
