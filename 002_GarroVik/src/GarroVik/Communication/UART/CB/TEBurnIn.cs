/*
 * Drives a burn-in test device over a serial port using a small framed byte protocol. Connect and
 * IsAlive configure the port through InitSerialInterface, then probe the device by requesting its
 * version string, which GetVersion also parses into a Version and stores as the cached version
 * info. Commands flow down through TransferData, which wraps a payload in a length byte and an
 * additive checksum and checks the reply frame. Below it, TransferRawPacket clears the port
 * buffers, writes, polls until enough bytes arrive or the read timeout passes, and retries.
 * Timeouts and retry counts are instance fields shared by these methods, and EnterBootloader
 * changes the raw retry count for one call and then restores it.
 */
using System;
using System.Threading;
using System.Runtime.CompilerServices;
using System.IO.Ports;
using System.Diagnostics;
using System.ComponentModel;
using System.Collections.Generic;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.FlashTool.DataTypes;


namespace GarroVik.Communication.UART.CB
{
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class TEBurnIn : ControlBox
    {

        #region Constants

        /// <summary>
        /// Only stores the port wrapper in the base field oSerial and does not configure the port,
        /// so InitSerialInterface must run before any transfer; Connect and IsAlive both call it.
        /// </summary>
        public TEBurnIn(IPortWrapper oSerialInterfaceInstance) : base(EDeviceClasses.TestDevices, EDevice.TE_BURNIN, C_CONTROLBOX_IDENTIFIER)
        {
            // Remark #1: The port is disposed by the owner.
            //            No need to dispose the port in this class.
            oSerial = oSerialInterfaceInstance;
        }
        ~TEBurnIn()
        {
            // No destructor needed.
        }

        /// <summary>
        /// Passed as the source tag with every debug message this class writes, through
        /// ShowAndLogDebugMessageStatic.
        /// </summary>
        private static readonly string C_DEBUG_NAME = "TEBURNIN";

        /// <summary>
        /// The delay time for a disconnect.
        /// </summary>
        internal const int DISCONNECT_DELAY = 500;

        /// <summary>
        /// The identifier of the control box.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "TE-BurnIn-Device";

        internal const string C_CONTROLBOX_DISPLAYNAME = "TE-BurnIn-Device";

        /// <summary>
        /// The enum value of the control box.
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.TE_BURNIN;

        /// <summary>
        /// Sent as the last payload byte of every request built here, and expected back as the last
        /// byte of the version reply and the enable acknowledgement.
        /// </summary>
        protected const int C_PACKET_IDENTIFIER = 13;

        /// <summary>
        /// The time in ms the thread is going to sleep to prevent CPU-load.
        /// </summary>
        private const int RECEIVE_THREAD_SLEEP_TIME = 5;

        /// <summary>
        /// Used for two things: InitSerialInterface applies it to the port's ReadTimeout, and
        /// WaitForBytesReceived uses it as its polling limit.
        /// </summary>
        private int iTimeoutRead = TIMEOUT_READ;
        /// <summary>
        /// Applied to the port's WriteTimeout in InitSerialInterface.
        /// </summary>
        private int iTimeoutWrite = TIMEOUT_WRITE;

        /// <summary>
        /// Has no initializer, so it starts at zero and TransferRawPacket, whose loop runs this
        /// value plus one times, makes a single attempt; EnterBootloader raises it to 2 for its own
        /// call.
        /// </summary>
        private int iTransferRetriesRawPacket;
        /// <summary>
        /// With the value 2, TransferData sends each frame up to three times, and each of those
        /// goes through TransferRawPacket's own retry loop.
        /// </summary>
        private int iTransferRetriesData = TRANSFER_RETRIES_DATA;

        #endregion

        #region Timeouts

        /// <summary>
        /// The max. time in ms between sent bytes to get a received raw packet.
        /// </summary>
        private const int TIMEOUT_READ = 100;

        private const int TIMEOUT_WRITE = 100;

        /// <summary>
        /// The timeout in ms for checking the connection.
        /// </summary>
        private const int TIMEOUT_CONNECTION_CHECK = 100;

        /// <summary>
        /// The timeout in ms for parameter commit.
        /// </summary>
        private const int TIMEOUT_PARAMETER_COMMIT = 1000;

        #endregion

        #region Transfer retries

        /// <summary>
        /// The number of retries to use in raw packet transmissions.
        /// </summary>
        private const int TRANSFER_RETRIES_RAW_PACKET = 0;

        /// <summary>
        /// The number of retries to use in data transmissions.
        /// </summary>
        private const int TRANSFER_RETRIES_DATA = 2;

        /// <summary>
        /// The number of retries to use in connection check transmissions.
        /// </summary>
        private const int TRANSFER_RETRIES_CONNECTION_CHECK = 5;

        #endregion

        #region Debug functions

        /// <summary>
        /// The caller attributes fill in the file, member and line of the call site, and this
        /// instance overload adds the Serial port identifier before forwarding.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the already-built string in a Lazy so it matches the deferred overload below.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Adds this class's debug name and the current thread ID, both as Lazy values, before
            // handing everything to the shared logger.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Appends the bytes as hyphen-separated hex from BitConverter.ToString, for example
            // {0x06, 0x0D} becomes "06-0D". Null or empty data gives "null|empty". The text is
            // built inside the Lazy, so the formatting runs only when the value is read.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s + " : " + ((data != null && data.Length != 0) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Serial port of CuBe communication.
        /// Used for testing purposes only.
        /// </summary>
        public IPortWrapper SerialPort
        {
            // Returns the same wrapper that was passed to the constructor.
            get { return oSerial; }
        }

        #endregion

        #region Connecting/Disconnecting functions

        /// <summary>
        /// Trys to build up the connection to the COM-Port.
        /// </summary>
        /// <returns>
        /// A structure containing the error state and the amount of affected bytes/elements.
        /// </returns>
        public override SCommunicationError Connect()
        {
            SCommunicationError errState = new SCommunicationError((short)0);

            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            // Fails with PORT_TYPE_NOT_SUPPORTED when the wrapper is not a serial port, and with
            // EXCEPTION if setting a port property throws.
            errState = InitSerialInterface();

            if (errState.IsError)
            {
                return errState;
            }

            // IsAlive sets up the port again and asks for the version; a null or empty version
            // string is reported as CONTROL_BOX_NOT_DETECTED.
            if(!IsAlive())
            {
                return new SCommunicationError(ECommunicationError.CONTROL_BOX_NOT_DETECTED);
            }

            return new SCommunicationError((short)0);
        }

        /// <summary>
        /// Terminates the serial interface.
        /// </summary>
        /// <returns>
        /// A structure containing the error state and the amount of affected bytes/elements.
        /// </returns>
        public override SCommunicationError Disconnect()
        {
            // Only logs a message. The port stays open because its owner disposes it.
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            return new SCommunicationError((short)0);
        }

        #endregion




        
        #region Miscellaneous Functions

        /// <summary>
        /// Sends a reset to the CuBe and triggers it to jump into bootloader.
        /// </summary>
        /// <returns>
        /// A structure containing the error state and the amount of affected bytes/elements.
        /// </returns>
        public override SCommunicationError EnterBootloader()
        {
            SCommunicationError errState = new SCommunicationError((short)0);
            byte[] aPacketToReceive;
            byte[] aPacketToSend = new byte[4];
            aPacketToReceive = new byte[3];

            // The frame is 0x02, 0x75, the packet identifier and a checksum, which is the same
            // layout TransferData would build for the two-byte payload {0x75, 13}. It is sent raw,
            // so the three-byte reply is checked below instead of by TransferData. Checksum
            // example: 0x02 + 0x75 + 0x0D = 0x84.
            aPacketToSend[0] = 0x02; // SOH
            aPacketToSend[1] = 0x75; // Command
            aPacketToSend[2] = C_PACKET_IDENTIFIER;
            aPacketToSend[3] = CalculateCheckSum(aPacketToSend, aPacketToSend.Length - 1);

            int iPacketReceived;
            int iTransferRetriesRawPacketSave;

            // Saves the shared retry count and sets it to 2, giving up to three raw attempts. It
            // is restored before the error check, so the change never outlives this call even when
            // the transfer fails; TransferRawPacket catches its own exceptions.
            iTransferRetriesRawPacketSave = iTransferRetriesRawPacket;
            iTransferRetriesRawPacket = 2;
            errState = TransferRawPacket(aPacketToSend, aPacketToSend.Length, out aPacketToReceive, aPacketToReceive.Length);
            iPacketReceived = errState.AffectedDataBytesOrElements;
            iTransferRetriesRawPacket = iTransferRetriesRawPacketSave;

            if (errState.IsError)
            {
                return errState;
            }

            // Only the exact three-byte reply 0x02 0x06 0x00 counts as success. A short reply or
            // any other byte values is reported as CONNECTION_LOST.
            if ((iPacketReceived == 3) && (aPacketToReceive[0] == 0x02) && (aPacketToReceive[1] == 0x06) && (aPacketToReceive[2] == 0x00)) // SOH A C
            {
                return new SCommunicationError((short)0);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.CONNECTION_LOST);
            }

        }

        /// <summary>
        /// Prepares the CuBe for a reset.
        /// </summary>
        /// <returns>
        /// A structure containing the error state and the amount of affected bytes/elements.
        /// </returns>
        public override SCommunicationError GotoBootloader()
        {
            SCommunicationError errState = new SCommunicationError((short)0);

            // The enable command must be acknowledged first; if it is not, the bootloader packet
            // is never sent.
            errState = SendCMDEnabled();

            if (errState.IsError)
            {
                return errState;
            }

            errState = EnterBootloader();

            return errState;
        }

        #endregion

        #region Get version functions

        private string GetVersionSimple()
        {
            SCommunicationError errState = new SCommunicationError((short)0);
            // The payload is 0x76 plus the identifier. The expected 12-byte reply is 0x06, then
            // ten ASCII characters, then the identifier, and TransferData adds two framing bytes,
            // so 14 bytes are awaited on the wire.
            byte[] aPacketToSend = new byte[] { 0x76, C_PACKET_IDENTIFIER, };
            byte[] aPacketToReceive = new byte[12];
            int iPacketReceived;

            string sVersion = null;

            errState = TransferData(aPacketToSend, aPacketToSend.Length, out aPacketToReceive, aPacketToReceive.Length);
            iPacketReceived = errState.AffectedDataBytesOrElements;
            // A transfer error returns an empty string, while a well-framed but unexpected reply
            // leaves the result null. IsAlive treats both as absent. GetVersion only checks for
            // null, so an empty string reaches the Version constructor, which throws, and the
            // result is EXCEPTION.
            if (errState.IsError)
            {
                return "";
            }

            if ((iPacketReceived == aPacketToReceive.Length) && (aPacketToReceive[0] == 0x06) && (aPacketToReceive[aPacketToReceive.Length - 1] == C_PACKET_IDENTIFIER))
            {
                // Decodes bytes 1 to 10, leaving out the acknowledge byte and the trailing
                // identifier. The ten characters must be text that Version can parse, for example
                // "0001.02.03" gives 1.2.3.
                sVersion = System.Text.Encoding.ASCII.GetString(aPacketToReceive, 1, 10);
            }

            return sVersion;
        }

        public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            string sVersion, sDeviceName;
            Version errVersion = new Version((int)0, (int)0, (int)0);
            // The out parameter is assigned before any early return, so callers always receive a
            // value even on failure.
            SVersionInfo = new StructVersionInfo(true);

            sDeviceName = GetDeviceTypeName(); 

            sVersion = GetVersionSimple();

            if (sVersion == null)
            {
                return new SCommunicationError(ECommunicationError.VERSION_NOT_AVAILABLE);
            }

            try
            {
                // Version(string) throws on text it cannot parse, and that exception is turned
                // into an EXCEPTION result below.
                errVersion = new Version(sVersion);
            }
            catch (Exception ex)
            {
                return new SCommunicationError(ECommunicationError.EXCEPTION, ex);
            }

            // Starts from a copy of the default record and overrides the fields in the
            // initializer. Apart from the device name and ConfigVersion, which holds the parsed
            // version, every value here is a fixed constant.
            SVersionInfo = new StructVersionInfo(SVersionInfo)
            {
                FactoryConfigVersion = new Version(0, 0, 0, 0),
                AdaptiveConfigVersion = new Version(0, 0, 0, 0),
                UserCMDProtocolVersion = new Version(0, 0),
                BootloaderVersion = new Version(0, 0, 0, 0),
                DiagVersion = new Version(0, 0, 0, 0),
                SendAddress = Array.Empty<byte>(),
                ReceiveAddress = Array.Empty<byte>(),
                NetworkNodeIdentification = default(SNetworkNodeIdentification),
                CANDevice = false,
                BusType = EBUSType.UART,
                DongleSupport = false,
                ShowSecretLevel = true,
                DeviceClass = EDeviceClasses.TestDevices,
                SecretLevel = 0,
                ConfigVersion = errVersion,
                DeviceName = sDeviceName,
                DisplayName = sDeviceName,
                CustomStationID = "",
                DeviceType = "TE-Control-Unit",
                ProductVariant = EInternalProductVariant.STANDARD,
                ProductLine = EProductLine.UNKNOWN,
                FirmwarePlatformType = EFWPlatformType.UNKNOWN,
                Endianess = EEndian.LittleEndian,
                SingleParameterParameterization = ESingleParameterParameterizations.NOT_SUPPORTED,
                AdditionalInfo = "",
                ModuleSupport = false,
                BLEFirmwareVersion = new Version(0, 0, 0, 0),
                WIFIFirmwareVersion = new Version(0, 0, 0, 0),
                ExternalDeviceList = new List<SExtDeviceItem>()
            };

            // Caches the result in the base class property so it can be read later without another
            // device round trip.
            ControlboxVersionInfo = SVersionInfo;

            return new SCommunicationError((short)0);
        }

        #endregion

        #region Connection check functions

        /// <summary>
        /// Every call reconfigures the port, which discards both buffers, and then makes one
        /// version request. That request can take up to three TransferData attempts, each waiting
        /// up to the read timeout.
        /// </summary>
        public override bool IsAlive()
        {
            try
            {
                if (InitSerialInterface().IsError)
                {
                    return false;
                }
            }
            catch (Exception)
            {
                return false;
            }

            if (!string.IsNullOrEmpty(GetVersionSimple()))
            {
                return true;
            }

            return false;
        }

        public override bool IsOnline()
        {
            return IsAlive();
        }

        #endregion

        #region Low level functions

        /// <summary>
        /// Waits until the given number of bytes is available or the read timeout elapsed.
        /// </summary>
        /// <returns>
        /// The elapsed time in ms, or -1 on timeout.
        /// </returns>
        public override long WaitForBytesReceived(int iBytesToReceive)
        {
            // DateTime ticks are 100 ns each, so dividing by TicksPerMillisecond, which is 10000,
            // gives whole milliseconds.
            long lStartTicks = DateTime.Now.Ticks;

            // Polls every 5 ms and checks the timeout only after sleeping, so with the default of
            // 100 ms it gives up after about 100 ms and returns -1. If enough bytes are already
            // buffered, or zero bytes are requested, it returns 0 without sleeping.
            while (oSerial.BytesToRead < iBytesToReceive)
            {
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME);

                if ((DateTime.Now.Ticks - lStartTicks) / TimeSpan.TicksPerMillisecond >= iTimeoutRead)
                {
                    return -1;
                }
            }

            return (DateTime.Now.Ticks - lStartTicks) / TimeSpan.TicksPerMillisecond;
        }

        /// <summary>
        /// Adds up the first iBytes bytes modulo 256. For example, 0xF0 + 0x20 = 0x110 is masked to
        /// 0x10. Both TransferData and EnterBootloader place the result in the last byte of the
        /// frame.
        /// </summary>
        internal static byte CalculateCheckSum(byte[] aData, int iBytes)
        {
            int iIndex;
            byte bCheckSum = 0;

            for (iIndex = 0; iIndex < iBytes; iIndex++)
            {
                bCheckSum = (byte)((bCheckSum + aData[iIndex]) & 0xFF);
            }

            return bCheckSum;
        }

        public override SCommunicationError InitSerialInterface()
        {
            try
            {
                // Any port type other than SERIALPORT is rejected without touching the port.
                if (oSerial.PortType == EPortType.SERIALPORT)
                {
                    // Stale bytes are cleared before the line settings are applied: 115200 baud, 8
                    // data bits, no parity, one stop bit, DTR off.
                    oSerial.DiscardOutBuffer();
                    oSerial.DiscardInBuffer();
                    oSerial.DtrEnable = false;
                    oSerial.BaudRate = 115200;
                    oSerial.Parity = Parity.None;
                    oSerial.DataBits = 8;
                    oSerial.StopBits = StopBits.One;
                    oSerial.ReadTimeout = iTimeoutRead;
                    oSerial.WriteTimeout = iTimeoutWrite;
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.PORT_TYPE_NOT_SUPPORTED);
                }
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, ex);
                return new SCommunicationError(ECommunicationError.EXCEPTION, ex);
            }

            return new SCommunicationError((short)0);
        }

        internal SCommunicationError SendCMDEnabled()
        {
            SCommunicationError errState = new SCommunicationError((short)0);
            byte[] aPacketToSend = new byte[3];
            byte[] aPacketToReceive = new byte[2];

            // The payload 0x6F 0x31 and the identifier go out through TransferData as the frame 03
            // 6F 31 0D B0, where 3 + 111 + 49 + 13 = 176 = 0xB0. Only the two-byte reply 0x06 plus
            // the identifier counts as an acknowledgement; anything else is
            // COMMAND_NOT_ACKNOWLEDGED.
            aPacketToSend[0] = 0x6F;
            aPacketToSend[1] = 0x31;
            aPacketToSend[2] = C_PACKET_IDENTIFIER;

            errState = TransferData(aPacketToSend, aPacketToSend.Length, out aPacketToReceive, aPacketToReceive.Length);
            int iPacketReceived = errState.AffectedDataBytesOrElements;

            if (errState.IsError)
            {
                return errState;
            }

            if ((iPacketReceived == 2) && (aPacketToReceive[0] == 0x06) && (aPacketToReceive[1] == C_PACKET_IDENTIFIER))
            {
                return new SCommunicationError((short)0);
            }

            return new SCommunicationError(ECommunicationError.COMMAND_NOT_ACKNOWLEDGED);
        }

        internal SCommunicationError TransferRawPacket(byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive)
        {
            int iBytesReceived = 0;
            int iRetry;
            bool bError = false;

            // Allocated up front so the out parameter is assigned even when an exception is
            // caught; a successful Read then replaces it through its own out argument.
            aPacketToReceive = new byte[iBytesToReceive];

            try
            {
                // Each attempt discards both buffers before writing, so bytes left over from an
                // earlier reply or timeout cannot be taken as this packet's answer.
                for (iRetry = 0; iRetry <= iTransferRetriesRawPacket; iRetry++)
                {
                    oSerial.DiscardInBuffer();
                    oSerial.DiscardOutBuffer();
                    oSerial.Write(aPacketToSend, 0, iBytesToSend);

                    if (WaitForBytesReceived(iBytesToReceive) >= 0)
                    {
                        iBytesReceived = oSerial.Read(out aPacketToReceive, 0, iBytesToReceive);
                        Communication.GUIUpdate();

                        // A read shorter than requested counts as a failed attempt just like a
                        // timeout, and the loop tries again.
                        if (iBytesReceived == iBytesToReceive)
                        {
                            bError = false;
                            break;
                        }

                        bError = true;
                    }
                    else
                    {
                        bError = true;
                        ShowAndLogDebugMessage("TransferRawPacket(): Receive-timeout of " + iTimeoutRead.ToString() + "ms exceeded.", EDebugLevel.ERROR);
                    }

                    // The retry message is logged only when another attempt will follow.
                    if (iRetry < iTransferRetriesRawPacket)
                    {
                        ShowAndLogDebugMessage("TransferRawPacket(): Retry " + (iRetry + 1).ToString(), EDebugLevel.VERBOSE);
                    }
                }

                // Whether the last attempt timed out or read too few bytes, the error is always
                // reported as RECEIVE_TIMEOUT. On success the received byte count is carried in
                // AffectedDataBytesOrElements.
                if (bError)
                {
                    return new SCommunicationError(ECommunicationError.RECEIVE_TIMEOUT);
                }

                return new SCommunicationError((short)0, iBytesReceived);
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("TransferRawPacket()", EDebugLevel.CRITICAL, ex);
                return new SCommunicationError(ECommunicationError.EXCEPTION, ex);
            }
        }

        internal SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive)
        {
            SCommunicationError errState = new SCommunicationError((short)0);
            // The raw frame is one length byte, then the payload, then one checksum byte.
            byte[] aRawPacketToSend = new byte[iDataBytesToSend + 1 + 1];
            byte[] aRawPacketToReceive;
            int iRawBytesReceived = 0;
            bool bChecksumError = false;
            bool bConfirmByteError = false;
            bool bLengthError = false;

            // Assigned before the length checks, so callers get a zero-filled array of the
            // requested size even when INVALID_DATA_LENGTH is returned.
            aDataToReceive = new byte[iDataBytesToReceive];

            if (iDataBytesToSend < 0 || iDataBytesToSend > 2048)
            {
                return new SCommunicationError(ECommunicationError.INVALID_DATA_LENGTH);
            }

            if (iDataBytesToReceive < 0 || iDataBytesToReceive > 2048)
            {
                return new SCommunicationError(ECommunicationError.INVALID_DATA_LENGTH);
            }

            int iRetry, iRawBytesToReceive;

            // When no reply is expected, the raw receive length is 0. WaitForBytesReceived then
            // returns at once, and the first attempt's result is returned with no reply validation
            // or retry at this level.
            if (iDataBytesToReceive <= 0)
            {
                aRawPacketToReceive = new byte[1];
                iRawBytesToReceive = 0;
            }
            else
            {
                // The expected reply is framed the same way as the request: length byte, payload,
                // checksum. For the version request that is 12 + 2 = 14 bytes.
                aRawPacketToReceive = new byte[iDataBytesToReceive + 1 + 1];
                iRawBytesToReceive = aRawPacketToReceive.Length;
            }

            // The checksum is written last because it covers byte 0, so the length byte must
            // already be in place.
            Array.Copy(aDataToSend, 0, aRawPacketToSend, 1, iDataBytesToSend);
            aRawPacketToSend[0] = (byte)iDataBytesToSend;
            aRawPacketToSend[aRawPacketToSend.Length - 1] = CalculateCheckSum(aRawPacketToSend, aRawPacketToSend.Length - 1);

            for (iRetry = 0; iRetry <= iTransferRetriesData; iRetry++)
            {
                errState = TransferRawPacket(aRawPacketToSend, aRawPacketToSend.Length, out aRawPacketToReceive, iRawBytesToReceive);
                iRawBytesReceived = errState.AffectedDataBytesOrElements;

                if (iRawBytesToReceive == 0)
                {
                    return errState;
                }

                // The reply must carry exactly the requested payload size once the length byte and
                // checksum are removed.
                if (iRawBytesReceived - 2 == iDataBytesToReceive)
                {
                    bLengthError = false;

                    // The first reply byte must equal the payload length, for example 0x0C for the
                    // 12-byte version reply.
                    if (aRawPacketToReceive[0] == iRawBytesReceived - 2)
                    {
                        bConfirmByteError = false;

                        // The checksum is checked over every byte except the last, in the same way
                        // it was computed on the send side.
                        if (aRawPacketToReceive[aRawPacketToReceive.Length - 1] == CalculateCheckSum(aRawPacketToReceive, aRawPacketToReceive.Length - 1))
                        {
                            bChecksumError = false;
                            // Copies only the payload into the caller's array, dropping the length
                            // byte and the checksum.
                            Array.Copy(aRawPacketToReceive, 1, aDataToReceive, 0, iRawBytesReceived - 2);
                            return new SCommunicationError((short)0, iRawBytesReceived - 2);
                        }

                        bChecksumError = true;
                        ShowAndLogDebugMessage("TransferData(): Invalid Checksum. RECEIVE ", EDebugLevel.ERROR, aRawPacketToReceive);
                    }
                    else
                    {
                        bConfirmByteError = true;
                        ShowAndLogDebugMessage("TransferData(): Invalid Confirm-Byte. Received 0x" + string.Format("{0:X2}", aRawPacketToReceive[0]) + ".", EDebugLevel.ERROR);
                    }
                }
                else
                {
                    bLengthError = true;
                    ShowAndLogDebugMessage("TransferData(): Invalid raw-data length. Expected " + (iDataBytesToReceive + 2).ToString() + ", received " + iRawBytesReceived.ToString() + ".", EDebugLevel.ERROR, aRawPacketToReceive);
                }

                if (iRetry < iTransferRetriesData)
                {
                    ShowAndLogDebugMessage("TransferData(): Retry " + (iRetry + 1).ToString(), EDebugLevel.VERBOSE);
                }
            }

            // After all attempts fail, a raw transfer error takes priority, then the length,
            // confirm-byte and checksum flags in that order. Because each branch clears the flags
            // checked before it, the reported error is the one from the last attempt.
            if (errState.IsError)
            {
                return errState;
            }

            if (bLengthError)
            {
                return new SCommunicationError(ECommunicationError.INVALID_RAW_DATA_LENGTH);
            }

            if (bConfirmByteError)
            {
                return new SCommunicationError(ECommunicationError.INVALID_CONFIRM_BYTE);
            }

            if (bChecksumError)
            {
                return new SCommunicationError(ECommunicationError.INVALID_CHECKSUM);
            }

            return new SCommunicationError((short)0, iRawBytesReceived);
        }

        #endregion
    }
}
