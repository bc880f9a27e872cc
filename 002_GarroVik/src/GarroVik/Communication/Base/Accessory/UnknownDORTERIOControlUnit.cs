/*
 * Sets up a UART link to a family of handset units and exchanges short checksummed telegrams with
 * them: port setup, identification, version queries, reads, writes and bootloader entry all use
 * fixed command byte patterns. Every exchange passes through TransferData, which appends an XOR
 * checksum and checks the reply's length nibble and checksum, and then through TransferRawPacket,
 * which writes the packet and polls the port until enough bytes arrive. Read and Write split data
 * into 4-byte requests, and ReadID splits it into 12-byte tunnel requests. Retry counts are static
 * and shared by all instances, while timeouts belong to each instance and are pushed to the port.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO.Ports;
using System.Runtime.CompilerServices;
using System.Threading;

using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.UART.Accessory;
using GarroVik.Communication.Wrapper.Interfaces;

namespace GarroVik.Communication.Base.Accessory
{
    /// <summary>
    /// Derived classes supply GetVersion, SupportIdentifyCommand and the device identity. The
    /// constructor derives each *_LENGTH field from the low nibble of its command's first byte, so
    /// the first byte of each telegram also states its length.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public abstract class UnknownDORTERIOControlUnit : ControlBox
    {
        #region Constructors

        /// <summary>
        /// Fixes the device class, the unknown-handset enum and the name "Unknown". Because the
        /// class is abstract, this constructor can only run as part of a derived constructor.
        /// </summary>
        public UnknownDORTERIOControlUnit(IPortWrapper oSerialInterfaceInstance)
            : this(oSerialInterfaceInstance, EDeviceClasses.DORTERIOHandsetDevices, EDevice.UnknownHandsetDevice, "Unknown")
        {
        }

        #endregion Constructors


        #region Commands

        /// <summary>
        /// Requests for the two-digit version query, keyed by channel. The third byte is the
        /// channel number, and the low nibble of 0x93 gives the request length of 3.
        /// GetVersionSimpleOld2Digits looks a channel up here and returns null when the key is
        /// absent.
        /// </summary>
        protected Dictionary<EControlTypeID, byte[]> CMD_GET_ID_2DIGITS = new Dictionary<EControlTypeID, byte[]>
        {
            {EControlTypeID.HSTOUCH, new byte[] {0x93, 0x16, 0x01}},
            {EControlTypeID.WIFI, new byte[] {0x93, 0x16, 0x02}},
            {EControlTypeID.OTHER, new byte[] {0x93, 0x16, 0x03}},
            {EControlTypeID.HSCLAZ, new byte[] {0x93, 0x16, 0x04}}
        };

        // Get device version, element is formatted as Tuple<Byte[] Request, EControlTypeID Response_DeviceID
        protected Dictionary<EControlTypeID, Tuple<byte[], EControlTypeID>> CMD_GET_ID = new Dictionary<EControlTypeID, Tuple<byte[], EControlTypeID>>
        {
            {EControlTypeID.HSTOUCH, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x01, 0x01}, EControlTypeID.HSTOUCH)},
            {EControlTypeID.WIFI, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x02, 0x01}, EControlTypeID.WIFI)},
            {EControlTypeID.OTHER, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x03, 0x01}, EControlTypeID.OTHER)},
            {EControlTypeID.HSCLAZ, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x04, 0x01}, EControlTypeID.HSCLAZ)},
            {EControlTypeID.POWERSUPPLY, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x05, 0x01}, EControlTypeID.POWERSUPPLY)},
            {EControlTypeID.HSTOUCH2, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x01, 0x02}, EControlTypeID.HSTOUCH)}, // HSE||FP|QR GD32 UART, use package version
            {EControlTypeID.HSTOUCHGD, new Tuple<byte[], EControlTypeID>(new byte[] {0x94, 0x16, 0x01, 0x03}, EControlTypeID.HSTOUCH)} // HSE||FP|QR GD32 UART, PCB V2.0.0
        };


        /// <summary>
        /// Write header. Its low nibble 9 is the full request length as Write assembles it: these 2
        /// bytes, a count byte, a 2-byte address and 4 data bytes.
        /// </summary>
        protected byte[] CMD_WRITE = {0x99, 0x03};
        protected byte[] CMD_READ = {0x95, 0x04};
        /// <summary>
        /// EnterBootloader only ever sends the default request. Both entry requests are 3 bytes
        /// long, as their 0x93 head states.
        /// </summary>
        protected byte[] CMD_ENTER_BOOTLOADER_DEFAULT = {0x93, 0x05, 0x01};
        protected byte[] CMD_ENTER_BOOTLOADER_HSCOV = {0x93, 0x05, 0x02};
        /// <summary>
        /// TransferData recognizes an error reply as 0x95 0x80 followed by two code bytes and a
        /// checksum, five bytes in all.
        /// </summary>
        protected byte[] ERR_MESSAGE = {0x95, 0x80};

        /// <summary>
        /// Expected head of a Read reply. The nibble 6 is the reply length that TransferData keeps:
        /// these 2 bytes plus 4 data slots.
        /// </summary>
        protected byte[] CMD_ANSWER_READ_OK = {0x96, 0x05};
        /// <summary>
        /// Write replies are three bytes that share the head 0x93 0x06. Only the third byte
        /// separates success (0x00) from error (0xFF), and that is how Write tells them apart.
        /// </summary>
        protected byte[] CMD_ANSWER_WRITE_OK = {0x93, 0x06, 0x00};
        protected byte[] CMD_ANSWER_WRITE_ERR = {0x93, 0x06, 0xFF};
        /// <summary>
        /// Heads of the version replies. Their nibbles are 5 and 6; minus one for the dropped head
        /// byte, they size the buffers in the two version queries.
        /// </summary>
        protected byte[] CMD_ANSWER_GET_ID_2DIGITS = {0x95, 0x01};
        protected byte[] CMD_ANSWER_GET_ID = {0x96, 0x01};
        /// <summary>
        /// Pattern that EnterBootloader compares the three returned bytes against, byte for byte.
        /// </summary>
        protected byte[] CMD_ANSWER_ENTER_BOOTLOADER = {0x93, 0x07, 0x01};
        protected byte[] CMD_ANSWER_ENTER_BOOTLOADER_HSCOV = {0x93, 0x07, 0x00};
        /// <summary>
        /// Both PC link telegrams are six bytes long, as their 0x96 head states.
        /// </summary>
        protected byte[] CMD_SET_CONNECT_PC = {0x96, 0x11, 0x40, 0x73, 0x39, 0x40};
        protected byte[] CMD_SET_DISCONNECT_PC = {0x96, 0x11, 0x40, 0x40, 0x40, 0x40};

        /// <summary>
        /// Header of the tunnelled read used by ReadID. The nibble 9 counts these 3 bytes, a 4-byte
        /// address, a start offset and a byte count.
        /// </summary>
        protected byte[] CMD_READ_TUNNEL = { 0x99, 0xB7, 0x02 }; // dev-type-ID (HS), 0x0000B716 RO240535 read in into consist, response: 0x92 29 <ResultCode> <CS>
        /// <summary>
        /// Only its length of 3 is used. That length is the fixed part of each ReadID reply
        /// (response, status and echoed checksum), which comes ahead of the data.
        /// </summary>
        protected byte[] CMD_READ_RECEIVE_DATA = { 0x90, 0x29, 0x00 };


        // Length-bytes used to identify the structure of a data transfer-message which depends on the content of the message.

        protected int CMD_GET_ID_2DIGITS_LENGTH; // Actually is the length of CMD_GET_ID_2DIGITS


        protected int CMD_GET_ID_LENGTH; // Actually is the length of CMD_GET_ID

        /// <summary>
        /// The constructor sets these to 9 for write requests and 5 for read requests.
        /// </summary>
        protected int CMD_WRITE_LENGTH;
        protected int CMD_READ_LENGTH;// Actually is the length of CMD_READ + 1 length byte for data length + 2 bytes address
        protected int CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH; // Actually is the length of CMD_ENTER_BOOTLOADER_DEFAULT

        protected int CMD_ENTER_BOOTLOADER_HSCOV_LENGTH; // Actually is the length of CMD_ENTER_BOOTLOADER_HSCOV
        /// <summary>
        /// Unlike the other length fields, this one is its nibble minus one, which gives 4.
        /// </summary>
        protected int ERR_MESSAGE_LENGTH;

        /// <summary>
        /// The value is 6 for a read reply: the two head bytes that TransferData keeps plus four
        /// data bytes.
        /// </summary>
        protected int CMD_ANSWER_READ_OK_LENGTH;

        protected int CMD_ANSWER_WRITE_OK_LENGTH;// Actually is the length of CMD_ANSWER_WRITE_OK
        protected int CMD_ANSWER_WRITE_ERR_LENGTH;// Actually is the length of CMD_ANSWER_WRITE_ERR
        /// <summary>
        /// Values are 5 and 6. The version queries subtract one because they drop the head byte.
        /// </summary>
        protected int CMD_ANSWER_GET_ID_2DIGITS_LENGTH;

        protected int CMD_ANSWER_GET_ID_LENGTH;
        protected int CMD_ANSWER_ENTER_BOOTLOADER_LENGTH;// Actually is the length of CMD_ANSWER_ENTER_BOOTLOADER
        protected int CMD_SET_CONNECT_PC_LENGTH;// Actually is the length of CMD_SET_CONNECT_PC

        protected int CMD_SET_DISCONNECT_PC_LENGTH;// Actually is the length of CMD_SET_DISCONNECT_PC

        /// <summary>
        /// The value is 9, matching the tunnel request that ReadID builds in SendBytes.
        /// </summary>
        protected int CMD_READ_TUNNEL_LENGTH;

        #endregion



        #region Members and Constructors

        /// <summary>
        /// Source tag passed lazily with every log line from this class.
        /// </summary>
        private static string C_DEBUG_NAME = "UNKNOWN_DORTERIO";

        internal const EDevice C_CONTROLBOX_ENUM = EDevice.UnknownHandsetDevice;
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.DORTERIOHandsetDevices;

        protected const int WAIT_THREAD_SLEEP_TIME = 10;// ms
        /// <summary>
        /// Polling interval of WaitForBytesReceivedIntern. A wait can overshoot its timeout by up
        /// to about this much, because elapsed time is checked only after each sleep.
        /// </summary>
        protected const int RECEIVE_THREAD_SLEEP_TIME = 5;// ms
        /// <summary>
        /// Default read timeout. TransferData passes the instance's iTimeoutRead to the polling
        /// loop, and IdentifyConnectedDevice uses this constant directly.
        /// </summary>
        protected const int TIMEOUT_READ = 100; // ms
        protected const int TIMEOUT_WRITE = 100; // ms
        /// <summary>
        /// Used by IsAlive(EControlTypeID) while probing. It equals TIMEOUT_READ, so it only
        /// shortens the wait if ReadTimeout was raised earlier.
        /// </summary>
        protected const int TIMEOUT_CONNECTION_CHECK = 100; // ms
        protected const int TIMEOUT_PARAMETER_COMMIT = 1000; // ms
        /// <summary>
        /// With 0 raw retries, TransferRawPacket sends once. With 2 data retries, TransferData
        /// makes up to three attempts.
        /// </summary>
        protected const int TRANSFER_RETRIES_RAW_PACKET = 0;
        protected const int TRANSFER_RETRIES_DATA = 2;
        protected const int TRANSFER_RETRIES_CONNECTION_CHECK = 5;

        // WaitAfterDisconnect_ms = 500 (was 499, but Thread.Sleep-resolution only supports multiple of 10ms): Required by HS (100ms), HST2 (500ms) and FX (170ms).
        internal const int DISCONNECT_DELAY = 500;// ms

        public const int C_OVERALL_PARAMETER_IMAGE_SIZE = 254;
        internal const byte C_MAGICNUMBER = 0xCA;


        /// <summary>
        /// Per-instance timeouts. Change them through ReadTimeout and WriteTimeout so that the port
        /// is updated too.
        /// </summary>
        protected int iTimeoutRead = TIMEOUT_READ;
        protected int iTimeoutWrite = TIMEOUT_WRITE;
        /// <summary>
        /// These fields are static, so every instance and the static TransferData and
        /// TransferRawPacket read the same counts. A change made through one instance, as in
        /// IsAlive(EControlTypeID), applies to all of them until it is restored.
        /// </summary>
        protected static int iTransferRetriesRawPacket = TRANSFER_RETRIES_RAW_PACKET;
        protected static int iTransferRetriesData = TRANSFER_RETRIES_DATA;

        /// <summary>
        /// Stores the port and derives each length from the low nibble of the first command byte;
        /// for example, 0x99 gives 9 and 0x96 gives 6. The dictionaries are read through their
        /// HSTOUCH entries, whose first bytes 0x93 and 0x94 match every other entry in the same
        /// dictionary.
        /// </summary>
        protected UnknownDORTERIOControlUnit(IPortWrapper oSerialInterfaceInstance, EDeviceClasses oDeviceClass, EDevice oCBType, string sCBName)
            : base(oDeviceClass, oCBType, sCBName)
        {
            // The port must be set before anything else runs, because all transfers and both
            // timeout setters use oSerial.
            oSerial = oSerialInterfaceInstance;


            CMD_GET_ID_2DIGITS_LENGTH = CMD_GET_ID_2DIGITS[EControlTypeID.HSTOUCH][0] & 0x0F; // Get first databyte from wrapped map
            CMD_GET_ID_LENGTH = CMD_GET_ID[EControlTypeID.HSTOUCH].Item1[0] & 0x0F; // Get first databyte from wrapped map
            CMD_WRITE_LENGTH = CMD_WRITE[0] & 0x0F;
            CMD_READ_LENGTH = CMD_READ[0] & 0x0F;
            CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH = CMD_ENTER_BOOTLOADER_DEFAULT[0] & 0x0F;
            CMD_ENTER_BOOTLOADER_HSCOV_LENGTH = CMD_ENTER_BOOTLOADER_HSCOV[0] & 0x0F;
            // Minus one gives 4 for the error reply, unlike the other fields.
            ERR_MESSAGE_LENGTH = (ERR_MESSAGE[0] & 0x0F) - 1;
            CMD_ANSWER_READ_OK_LENGTH = CMD_ANSWER_READ_OK[0] & 0x0F;
            CMD_ANSWER_WRITE_OK_LENGTH = CMD_ANSWER_WRITE_OK[0] & 0x0F;
            CMD_ANSWER_WRITE_ERR_LENGTH = CMD_ANSWER_WRITE_ERR[0] & 0x0F;
            CMD_ANSWER_GET_ID_2DIGITS_LENGTH = CMD_ANSWER_GET_ID_2DIGITS[0] & 0x0F;
            CMD_ANSWER_GET_ID_LENGTH = CMD_ANSWER_GET_ID[0] & 0x0F;
            CMD_ANSWER_ENTER_BOOTLOADER_LENGTH = CMD_ANSWER_ENTER_BOOTLOADER[0] & 0x0F;
            CMD_SET_CONNECT_PC_LENGTH = CMD_SET_CONNECT_PC[0] & 0x0F;
            CMD_SET_DISCONNECT_PC_LENGTH = CMD_SET_DISCONNECT_PC[0] & 0x0F;
            CMD_READ_TUNNEL_LENGTH = CMD_READ_TUNNEL[0] & 0x0F;
        }
        #endregion



        #region Public Properties

        /// <summary>
        /// Static list hidden with 'new' and rebuilt on every get, so a caller that changes the
        /// returned list does not affect later calls.
        /// </summary>
        new public static List<SDeviceClassification> SupportedDevices
        {
            get
            {
                // The UnknownDORTERIOControlUnit is a special CB-class: Ist supports all in the following list... and we may add new controlboxes in the future as well, e.g. CBIHSUF.
                return new List<SDeviceClassification>
                {
                    new SDeviceClassification(EDeviceClasses.DORTERIOHandsetDevices, EInternalProductType.NotDefined, EDevice.HSTOUCH, GarroVik.FlashTool.DataTypes.EProductLine.OFFICE, GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM),
                    new SDeviceClassification(EDeviceClasses.DORTERIOHandsetDevices, EInternalProductType.NotDefined, EDevice.HSCLAZ, GarroVik.FlashTool.DataTypes.EProductLine.OFFICE, GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM),
                    new SDeviceClassification(EDeviceClasses.DORTERIOHandsetDevices, EInternalProductType.NotDefined, EDevice.HSCOV, GarroVik.FlashTool.DataTypes.EProductLine.OFFICE, GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM),
                    new SDeviceClassification(EDeviceClasses.PowerSupply, EInternalProductType.NotDefined, EDevice.LOGICpower, GarroVik.FlashTool.DataTypes.EProductLine.OFFICE, GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM)
                };
            }
        }

        /// <summary>
        /// Returns the same flags as the static property, so instance-level and type-level queries
        /// agree.
        /// </summary>
        public override EBootloaderClasses SupportedBootloader
        {
            get
            {
                return SupportedBootloaderStatic;
            }
        }

        new public static EBootloaderClasses SupportedBootloaderStatic
        {
            get
            {
                // Three bootloader classes combined as flags: PIC, PIC_HSBUS and LD_HSBUS__STM8.
                return EBootloaderClasses.PIC | EBootloaderClasses.PIC_HSBUS | EBootloaderClasses.LD_HSBUS__STM8;
            }
        }

        /// <summary>
        /// GetVersion reads this when mapping a power-supply ID to a product type. GetVersion's
        /// bIsCANDevice parameter separately decides CANDevice and BusType.
        /// </summary>
        public bool IsCANDevice
        {
            get;
            set;
        }

        public EBUSType BusType
        {
            get;
            set;
        }

        /// <summary>
        /// Setting this also pushes the value to the port, which can throw. IsAlive(EControlTypeID)
        /// catches that and reports the unit as not alive.
        /// </summary>
        internal int ReadTimeout
        {
            get
            {
                return iTimeoutRead;
            }
            set
            {
                iTimeoutRead = value;
                oSerial.ReadTimeout = iTimeoutRead;
            }
        }

        /// <summary>
        /// Like ReadTimeout, the new value reaches the port at once.
        /// </summary>
        internal int WriteTimeout
        {
            get
            {
                return iTimeoutWrite;
            }
            set
            {
                iTimeoutWrite = value;
                oSerial.WriteTimeout = iTimeoutWrite;
            }
        }

        /// <summary>
        /// Instance property over a static field, so setting it on one unit changes the raw retry
        /// count for all units.
        /// </summary>
        internal int TransferRetriesRawPacket
        {
            get
            {
                return iTransferRetriesRawPacket;
            }
            set
            {
                iTransferRetriesRawPacket = value;
            }
        }

        /// <summary>
        /// Also backed by a static field, so it is shared the same way.
        /// </summary>
        internal int TransferRetriesData
        {
            get
            {
                return iTransferRetriesData;
            }
            set
            {
                iTransferRetriesData = value;
            }
        }

        #endregion


        #region Debug Output

        /// <summary>
        /// Forwards to the static logger with this instance's Serial as the port. The compiler
        /// attributes fill in the caller's file, member and line.
        /// </summary>
        private void ShowAndLogDebugMessage(
                    string s,
                    EDebugLevel iDebugLevel, Exception e = null,
                    [CallerFilePath] string filePath = "",
                    [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Wraps the finished string in a Lazy so that all overloads share one path.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(
                        string s,
                        EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
                        [CallerFilePath] string filePath = "",
                        [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => s),iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// The source name and thread ID are both lazy, so neither is built unless the central
        /// logger evaluates it.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(
                        Lazy<string> s,
                        EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null,
                        [CallerFilePath] string filePath = "",
                        [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        { 
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => C_DEBUG_NAME), new Lazy<string>(() => Communication.GetThreadID()), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        /// <summary>
        /// Appends the bytes as dash-separated hex (for example, {0x93,0x05,0x01} becomes
        /// "93-05-01"), or "null|empty". The whole string is built only if the Lazy is read.
        /// </summary>
        private void ShowAndLogDebugMessage(
                        string s,
                        EDebugLevel iDebugLevel,
                        byte[] data,
                        [CallerFilePath] string filePath = "",
                        [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => 
                                                s + " : " + ((data != null && (data.Length > 0)) ? BitConverter.ToString(data) : "null|empty")),
                                                iDebugLevel, Serial, filePath : filePath, memberName : memberName, callingLineNum : callingLineNum);
        }

        #endregion


        #region Connection Handling

        /// <summary>
        /// Left to derived classes. The protected GetVersion overload below fills a
        /// StructVersionInfo for one channel.
        /// </summary>
        public abstract override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo);

        /// <summary>
        /// Clears both buffers and disables DTR before applying the fixed line settings, then lets
        /// subclasses add steps through InitSerialInterfaceInternal. Any exception from the port
        /// becomes PORT_COMMUNICATION_ERROR instead of propagating.
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            try
            {
                oSerial.DiscardOutBuffer();
                oSerial.DiscardInBuffer();
                oSerial.DtrEnable = false;

                // This device family is fixed to 115.2 kBaud, 8E1.
                oSerial.BaudRate = 115200;
                oSerial.Parity = Parity.Even;
                oSerial.DataBits = 8;
                oSerial.StopBits = StopBits.One;
                oSerial.ReadTimeout = iTimeoutRead;
                oSerial.WriteTimeout = iTimeoutWrite;

                // The subclass hook runs last, so it sees the base settings already applied.
                return InitSerialInterfaceInternal();

            }
            catch (Exception e)
            {
                ShowAndLogDebugMessage("InitSerialInterface()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.PORT_COMMUNICATION_ERROR, e);
            }
        }

        /// <summary>
        /// The default hook does nothing and reports success.
        /// </summary>
        protected virtual SCommunicationError InitSerialInterfaceInternal()
        {
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Succeeds only when port setup works and IsAlive confirms the expected device. A silent
        /// unit or a different one yields UNKNOWN_CONTROLLER.
        /// </summary>
        public override SCommunicationError Connect()
        {
            SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            // Initialize port with device's default settings
            oErr = InitSerialInterface();
            if (oErr.IsError)
            {
                return oErr;
            }

            if (!IsAlive())
            {
                oErr = new SCommunicationError(ECommunicationError.UNKNOWN_CONTROLLER);
                return oErr;
            }

            return oErr;
        }


        /// <summary>
        /// Only logs; the port stays open and no telegram is sent.
        /// </summary>
        public override SCommunicationError Disconnect()
        {
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// When identification is supported, sends the identify telegram and compares the decoded
        /// EDevice with DeviceType, so a unit that responds but is of another type counts as not
        /// alive. Without identify support, this override returns false.
        /// </summary>
        public override bool IsAlive()
        {
            if (SupportIdentifyCommand)
            { 
                ShowAndLogDebugMessage("IsAlive: IdentifySupported", EDebugLevel.INFORMATION);

                Version oVersion;
                var dev = IdentifyConnectedDevice(oSerial, out oVersion);

                if (dev != DeviceType)
                {
                    ShowAndLogDebugMessage("Wrong device type! Response: " + dev.ToString() + " != " + DeviceType.ToString(), EDebugLevel.ERROR);
                    return false;
                }
                else
                { 
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Tells IsAlive() whether the identify telegram can be used for the liveness check.
        /// </summary>
        internal abstract bool SupportIdentifyCommand
        {
            get;
        }

        /// <summary>
        /// Probes one channel in order: port setup, temporary timeout and retry values, a
        /// three-digit version query, an optional two-digit fallback, then restoration of the saved
        /// values. The unit counts as alive when some version string came back.
        /// </summary>
        protected virtual bool IsAlive(EControlTypeID oControlyTypeID, bool bCheck2DigitsVersion = false)
        {
            string sVersion = null;
            int iReadTimeoutSave, iTransferRetriesRawPacketSave, iTransferRetriesDataSave;

            try
            {
                InitSerialInterface();
            }
            catch (Exception)
            {
                return false;
            }

            // Reduce read timeout and retransfer count on raw data level to speed up the identification ping-pong-game
            iReadTimeoutSave = ReadTimeout;
            // The saved values are restored after probing. Meanwhile the static retry counts
            // affect every instance.
            iTransferRetriesRawPacketSave = TransferRetriesRawPacket;
            iTransferRetriesDataSave = TransferRetriesData;

            try
            {
                // If the port rejects the timeout, the probe fails before any telegram is sent.
                ReadTimeout = TIMEOUT_CONNECTION_CHECK;
            }
            catch (Exception)
            {
                return false;
            }
            // While probing, raw-packet retries become 2 and data-level retries become 0.
            // TransferData therefore makes one attempt, whose raw exchange may run three times.
            TransferRetriesRawPacket = TRANSFER_RETRIES_DATA;
            TransferRetriesData = TRANSFER_RETRIES_RAW_PACKET;

            // Null means no valid three-digit reply came on this channel.
            sVersion = GetVersionSimple(oControlyTypeID);
            if (bCheck2DigitsVersion && (sVersion == null))
            {
                // Falls back to the two-digit query only when the caller asked for it and the
                // three-digit query failed.
                sVersion = GetVersionSimpleOld2Digits(oControlyTypeID);
                // Problem: New module-board responds with 2-digits version to GET VERSION on HSTOUCH (!!!). So we test two additional channels...
                if ((oControlyTypeID == EControlTypeID.HSTOUCH) && (sVersion != null))
                    if ((GetVersionSimple(EControlTypeID.HSTOUCH2) != null) && (GetVersionSimple(EControlTypeID.HSTOUCHGD) != null))
                            sVersion = null;
            }


            // Restore parameter
            try
            {
                // The saved timeout is put back before returning, so later transfers run with the
                // caller's settings again.
                ReadTimeout = iReadTimeoutSave;
            }
            catch (Exception)
            {
                return false;
            }
            TransferRetriesRawPacket = iTransferRetriesRawPacketSave;
            TransferRetriesData = iTransferRetriesDataSave;

            return (sVersion != null);
        }


        /// <summary>
        /// Online and alive are the same check here.
        /// </summary>
        public override bool IsOnline()
        {
            return IsAlive();
        }

        /// <summary>
        /// Builds the version record for one channel: three-digit query, optional two-digit
        /// fallback, parsing, mapping the ID to product line, platform, config version and product
        /// type, and finally storing the result in ControlboxVersionInfo. Only a full success
        /// stores anything. Early returns leave the out struct at its initial default.
        /// </summary>
        protected SCommunicationError GetVersion(EControlTypeID oControlyTypeID, out StructVersionInfo SVersionInfo, bool bIsCANDevice = false, bool bCheck2DigitsVersion = false)
        {
            // Initialize user parameter
            string sVersion, sDisplayName;
            GarroVik.FlashTool.DataTypes.EProductLine oProductLine = GarroVik.FlashTool.DataTypes.EProductLine.UNKNOWN;
            GarroVik.FlashTool.DataTypes.EFWPlatformType oFWPlatformType = GarroVik.FlashTool.DataTypes.EFWPlatformType.UNKNOWN;

            // The out parameter gets a default record first, so every early return still hands
            // back a defined struct.
            SVersionInfo = new StructVersionInfo(true);
            sDisplayName = GetDeviceTypeName();

            sVersion = GetVersionSimple(oControlyTypeID);

            if (sVersion == null)
            {
                if (bCheck2DigitsVersion)
                {
                    sVersion = GetVersionSimpleOld2Digits(oControlyTypeID);
                    // Problem: New module-board responds with 2-digits version to GET VERSION on HSTOUCH (!!!). So we test two additional channels and return error to upper layer...
                    if ((oControlyTypeID == EControlTypeID.HSTOUCH) && (sVersion != null))
                        if ((GetVersionSimple(EControlTypeID.HSTOUCH2) != null) && (GetVersionSimple(EControlTypeID.HSTOUCHGD) != null))
                                return (new SCommunicationError(ECommunicationError.UNKNOWN_CONTROLLER_OR_CONTROLLER_TYPE_DETECTION_IMPOSSIBLE));// No error but no detection possible
                }

                // Still null after any fallback means no query answered. This is reported as
                // detection impossible rather than as a port error.
                if (sVersion == null)
                {
                    return (new SCommunicationError(ECommunicationError.UNKNOWN_CONTROLLER_OR_CONTROLLER_TYPE_DETECTION_IMPOSSIBLE));// No error but no detection possible
                }
            }

            // Parse version
            Version uFirmwareVersion;
            // A two-digit reply such as "1.7" also parses, giving Build −1. The config version
            // below uses only Major and Minor.
            if (!Version.TryParse(sVersion, out uFirmwareVersion))
            {
                return (new SCommunicationError(ECommunicationError.DATA_MISSING));
            }

            // Only the handset IDs get a product line and platform. WIFI and POWERSUPPLY keep
            // UNKNOWN for both, and HSCLAZ alone gets the home care platform.
            switch (oControlyTypeID)
            {
                case EControlTypeID.HSTOUCH:
                    oProductLine = GarroVik.FlashTool.DataTypes.EProductLine.HANDSET;
                    oFWPlatformType = GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM;
                    break;
                case EControlTypeID.HSCLAZ:
                    oProductLine = GarroVik.FlashTool.DataTypes.EProductLine.HANDSET;
                    oFWPlatformType = GarroVik.FlashTool.DataTypes.EFWPlatformType.HOME_CARE_PLATFORM;
                    break;
                case EControlTypeID.OTHER:
                case EControlTypeID.HSTOUCH2:
                case EControlTypeID.HSTOUCHGD:
                case EControlTypeID.HSPaddleGD:
                    oProductLine = GarroVik.FlashTool.DataTypes.EProductLine.HANDSET;
                    oFWPlatformType = GarroVik.FlashTool.DataTypes.EFWPlatformType.OFFICE_PLATFORM;
                    break;
                default:
                    break;
            }

            // Config: USER says "FW: 0.17.0", but that's not plausible. The reason is that we are mapping 3-digit legacy versions to 2-digits. In this case third digit = 0.
            // If the new HST and HSTGD support GET_CONFIG_VERSION (we have to check this besides all the known sub-versions), then the version will be read-out from there...
            // Otherwise we are using the mapping to 2-digits. However FW from REX2 to REX3 will create a mismatch in this case.
            Version oConfigVersion = new Version(uFirmwareVersion.Major, uFirmwareVersion.Minor, 0);
            // Only the two newer touch IDs try the config query. Every other ID keeps firmware
            // Major.Minor.0; for example, firmware 1.4.9 gives config 1.4.0.
            if ((oControlyTypeID == EControlTypeID.HSTOUCH2) || (oControlyTypeID == EControlTypeID.HSTOUCHGD))
            {
                // Null when ReadID fails or returns anything other than four bytes.
                string configVersion = GetConfigRevision();
                // With no config reply, the firmware-derived value is mapped by range. Examples:
                // firmware 0.18.3 → 0.18.0 → 1.5.0; 1.2.0 → 1.6.0; 2.0.7 → 2.0.0 → 1.7.0. Version
                // 2.1.0 and above stay unchanged.
                if (configVersion != null)
                {
                    try
                    {
                        // An unparsable string is ignored, keeping Major.Minor.0.
                        oConfigVersion = new Version(configVersion);
                    }
                    catch (Exception)
                    { }
                }
                else
                {
                    // Config versions are aligned design-wise to their FW. Except that the third digit is always zero!
                    if ((oConfigVersion >= new Version("2.0.0")) && (oConfigVersion < new Version("2.1.0")))
                        oConfigVersion = new Version("1.7.0");
                    else if ((oConfigVersion >= new Version("0.19.0")) && (oConfigVersion < new Version("2.0.0")))
                        oConfigVersion = new Version("1.6.0");
                    else if (oConfigVersion < new Version("0.19.0"))
                        oConfigVersion = new Version("1.5.0");
                }
            }


            // A power supply counts as a known product only when IsCANDevice is set on this
            // instance.
            EProductType oProductType = EProductType.UNKNOWN;
            switch (oControlyTypeID)
            {
                case EControlTypeID.HSCLAZ:
                    oProductType = EProductType.HSC_LAZ_P010;
                    break;
                case EControlTypeID.HSTOUCH:
                case EControlTypeID.HSTOUCH2:
                    oProductType = EProductType.HSTOUCH;
                    break;
                case EControlTypeID.HSTOUCHGD:
                    oProductType = EProductType.HS_TOUCH_FX_GD32_UART;
                    break;
                case EControlTypeID.POWERSUPPLY:
                    if (IsCANDevice)
                    {
                        oProductType = EProductType.LOGICDRIVE_PWR_SUPPLY;
                    }
                    else
                    {
                        oProductType = EProductType.UNKNOWN;
                    }
                    break;
                case EControlTypeID.WIFI:
                    oProductType = EProductType.UNKNOWN;
                    break;
                default:
                    oProductType = EProductType.UNKNOWN;
                    break;
            }

            // Copy-constructs from the default record and overrides fields. FirmwareVersion is
            // rebuilt from a string that TryParse already accepted. BusType follows the
            // bIsCANDevice argument: CAN when true, LIN otherwise.
            SVersionInfo = new StructVersionInfo(SVersionInfo)
            {
                FactoryConfigVersion = new Version(0, 0, 0, 0), // N/A
                AdaptiveConfigVersion = new Version(0, 0, 0, 0), // N/A
                UserCMDProtocolVersion = new Version(0, 0), // N/A
                BootloaderVersion = new Version(0, 0, 0, 0), // N/A
                DiagVersion = new Version(0, 0, 0, 0), // N/A
                SendAddress = new byte[] { }, // N/A
                ReceiveAddress = new byte[] { }, // N/A
                NetworkNodeIdentification = new SNetworkNodeIdentification(), // N/A
                CANDevice = bIsCANDevice,
                BusType = (bIsCANDevice ? EBUSType.CAN : EBUSType.LIN),
                DongleSupport = false, // Should not be supported
                ShowSecretLevel = false, // Should not be supported
                DeviceClass = EDeviceClasses.DORTERIOHandsetDevices,
                FirmwareVersion = new Version(sVersion),
                SecretLevel = 0, // Better don't do anything hidden
                ConfigVersion = oConfigVersion,

                DeviceName = sDisplayName,
                DisplayName = sDisplayName,
                CustomStationID = "",
                DeviceType = "Handset-Unit",
                ProductType = oProductType,
                ProductVariant = EInternalProductVariant.STANDARD,
                ProductLine = oProductLine,
                FirmwarePlatformType = oFWPlatformType,
                AdditionalInfo = "", // N/A
                MFChannels = 0, // N/A
                PWMChannels = 0, // N/A
                SensorEnabled = false, // N/A
                ModuleSupport = false,// N/A
                BLEFirmwareVersion = new Version(0, 0, 0, 0),// N/A
                WIFIFirmwareVersion = new Version(0, 0, 0, 0),// N/A
                ExternalDeviceList = new List<SExtDeviceItem>(),// N/A
            };

            // Set ProductType from control type ID
            switch (oControlyTypeID)
            {
                case EControlTypeID.HSTOUCH: // This is an unofficial alias name. Set in FinishProgramming-method.
                    SVersionInfo.ProductType = EProductType.HSTOUCH;
                    break;

                case EControlTypeID.HSCLAZ: // This is an unofficial alias name. Set in FinishProgramming-method.
                    SVersionInfo.ProductType = EProductType.HSC_LAZ_P010;
                    break;

                case EControlTypeID.POWERSUPPLY:
                    if (IsCANDevice)
                    {
                        SVersionInfo.ProductType = EProductType.LOGICDRIVE_PWR_SUPPLY;
                    }
                    else
                    {
                        SVersionInfo.ProductType = EProductType.UNKNOWN;
                    }
                    break;
                case EControlTypeID.HSTOUCH2:  // This is an unofficial alias name. Set in FinishProgramming-method.
                    SVersionInfo.ProductType = EProductType.HSTOUCH;
                    break;

                case EControlTypeID.HSTOUCHGD:  // This is an unofficial alias name. Set in FinishProgramming-method.
                    SVersionInfo.ProductType = EProductType.HS_TOUCH_FX_GD32_UART;
                    break;
                // OTHER, WIFI and HSPaddleGD fall through to UNKNOWN here.
                default:
                    SVersionInfo.ProductType = EProductType.UNKNOWN;
                    break;
            }

            // The display name is adjusted after ProductType is final, and the finished record is
            // kept in ControlboxVersionInfo.
            SetDeviceDisplayName(this, ref SVersionInfo);
            // Store identification result in internal class member
            ControlboxVersionInfo = SVersionInfo;
            return (new SCommunicationError(ECommunicationError.NO_ERROR));
        }

        /// <summary>
        /// Reads four bytes at CONFIG_VERSION through the tunnel and formats them as
        /// major.minor.build. The build is a 16-bit value from bytes 2 and 3 in host byte order, so
        /// on a little-endian host {1,7,0x05,0x00} gives "1.7.5". Returns null on any error or
        /// short read.
        /// </summary>
        protected string GetConfigRevision()
        {
            // Only HST's and HSTGD's may support this command
            byte[] data = new byte[5];
            string version = null;

            // The CB protocol is a little bit tricky... The 5th byte seems to be an addition from the USB-protocol. However it's functional and should always work / be existant !?
            SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            // ReadID replaces data through its out parameter, so the initial size of five does not
            // matter.
            oErr = ReadID(out data, ECBIDData.CONFIG_VERSION, 4);

            if (!(oErr.IsError))
            {
                if (oErr.AffectedDataBytesOrElements == 4)
                {
                    version = data[0].ToString() + "." + data[1].ToString() + "." + BitConverter.ToInt16(data, 2).ToString();
                }
            }

            return version;
        }

        /// <summary>
        /// Sends the 3-byte request plus checksum and expects six bytes on the wire. TransferData
        /// returns the four after the head byte: 0x01, the channel ID, major and minor; for
        /// example, {0x01,0x04,0x02,0x05} on HSCLAZ yields "2.5". A channel without an entry, or
        /// any mismatch, yields null.
        /// </summary>
        protected string GetVersionSimpleOld2Digits(EControlTypeID oControlyTypeID)
        {
            // Version length is 2 digits
            var oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aValue = new byte[CMD_ANSWER_GET_ID_2DIGITS_LENGTH - 1];
            byte[] aCommandBytes;
            string sVersion = null;

            if (CMD_GET_ID_2DIGITS.ContainsKey(oControlyTypeID))
            {
                // Send command with one byte header (address: device type)
                aCommandBytes = CMD_GET_ID_2DIGITS[oControlyTypeID];

                oErr = TransferData(aCommandBytes, CMD_GET_ID_2DIGITS_LENGTH,
                                    out aValue, (CMD_ANSWER_GET_ID_2DIGITS_LENGTH - 1), false);

                // The reply must echo the requested channel, so an answer for another channel type
                // is rejected.
                if ((!oErr.IsError) &&
                    (oErr.AffectedDataBytesOrElements == 4) && (aValue[0] == 0x01) && (aValue[1] == (byte)oControlyTypeID))
                {
                    sVersion = aValue[2].ToString() + "." + aValue[3].ToString();
                }
            }

            return sVersion;
        }

        /// <summary>
        /// For a channel in CMD_GET_ID, sends the 4-byte request plus checksum and expects seven
        /// bytes back, keeping five: 0x01, the expected response ID, then major, minor and build.
        /// HSTOUCH2 and HSTOUCHGD send sub-byte 0x02 or 0x03 on channel 0x01 and must be answered
        /// with the HSTOUCH ID. Other channels, such as HSPaddleGD, fall back to the identify
        /// telegram.
        /// </summary>
        protected string GetVersionSimple(EControlTypeID oControlyTypeID)
        {
            // Version length is 3 digits
            var oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aValue = new byte[CMD_ANSWER_GET_ID_LENGTH - 1];
            byte[] aCommandBytes;
            string sVersion = null;

            if (CMD_GET_ID.ContainsKey(oControlyTypeID))
            {
                // Send command with one byte header (address: device type)
                aCommandBytes = CMD_GET_ID[oControlyTypeID].Item1;

                oErr = TransferData(aCommandBytes, CMD_GET_ID_LENGTH,
                                    out aValue, (CMD_ANSWER_GET_ID_LENGTH - 1), false);

                // For example, reply bytes {0x01,0x01,0x02,0x03,0x04} for HSTOUCH give "2.3.4".
                if ((!oErr.IsError) &&
                    (oErr.AffectedDataBytesOrElements == 5) && (aValue[0] == 0x01) && (aValue[1] == (byte)CMD_GET_ID[oControlyTypeID].Item2))
                {
                    sVersion = aValue[2].ToString() + "." + aValue[3].ToString() + "." + aValue[4].ToString();
                }
            }
            else
            {
                // Not all device support raw commands like the GET_VERSION.
                // For these devices we have to use the IDENTIFY command to see if they are available. However, this does not provide a version...
                Version oVersion = new Version(1,0);
                
                if(IdentifyConnectedDevice(oSerial, out oVersion) == GetDeviceTypeEnum())
                {
                    sVersion = oVersion.ToString(4);
                }
                else
                {
                    return sVersion;
                }
            }

            return sVersion;
        }

        #endregion

        #region Device Programming

        /// <summary>
        /// Sends the default bootloader-entry request. Success needs exactly three returned bytes
        /// equal to CMD_ANSWER_ENTER_BOOTLOADER; otherwise the result is UNKNOWN_RESPONSE_CONTENT
        /// or NOT_ALL_TRANSFERRED. On success the returned byte count, 3, is passed on.
        /// </summary>
        public override SCommunicationError EnterBootloader()
        {
            SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aCommandToSend = new byte[CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH];
            byte[] aValueReceived = new byte[CMD_ANSWER_ENTER_BOOTLOADER_LENGTH];
            int iReceivedBytes = -1;
            
            // Only normal bootloader-entry is supported
            aCommandToSend= CMD_ENTER_BOOTLOADER_DEFAULT;

            // On the wire, 3 request bytes plus a checksum go out and 4 bytes come in, whose first
            // byte must have low nibble 3. The head is kept, so it can be compared.
            oErr = TransferData(aCommandToSend, CMD_ENTER_BOOTLOADER_DEFAULT_LENGTH, out aValueReceived, CMD_ANSWER_ENTER_BOOTLOADER_LENGTH, true);
            iReceivedBytes = oErr.AffectedDataBytesOrElements;

            if (oErr.IsError)
            {
                return (oErr);
            }

            if (!oErr.IsError)
            {
                if (oErr.AffectedDataBytesOrElements == CMD_ANSWER_ENTER_BOOTLOADER_LENGTH)
                {
                    for (int iPos = 0; iPos <= (CMD_ANSWER_ENTER_BOOTLOADER_LENGTH - 1); iPos++)
                    {
                        if (aValueReceived[iPos] != CMD_ANSWER_ENTER_BOOTLOADER[iPos])
                        {
                            return new SCommunicationError(ECommunicationError.UNKNOWN_RESPONSE_CONTENT);
                        }
                    }
                }
                else
                {
                    return new SCommunicationError(ECommunicationError.NOT_ALL_TRANSFERRED);
                }
            }

            if (oErr.IsError)
            {
                return (oErr);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, iReceivedBytes);
            }
        }

        #endregion

        #region Elementary Data Transfers to Device




        /// <summary>
        /// Reads in requests of up to 4 bytes, each carrying a count and the low 16 bits of the
        /// address, and copies the data that follows each reply's two head bytes into aReadData.
        /// For example, 10 bytes from 0x10 become requests at 0x10, 0x14 and 0x18 for 4, 4 and 2
        /// bytes. A count of zero sends nothing and returns success with 0.
        /// </summary>
        public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            var oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            long i;
            byte[] aCommandBytes = new byte[CMD_READ_LENGTH];
            byte[] aResponesBytes = new byte[CMD_ANSWER_READ_OK_LENGTH];
            int iBytesToReadInternal;
            int iReadBytes = 0;
            int iBytesReadTemp = 4;

            // aReadData is sized before the loop, so on an early error the caller gets a partly
            // filled array.
            aReadData = new byte[iBytesToRead];
            for (i = lAddress; i <= (lAddress + iBytesToRead - 1); i += 4)
            {// Relative Server Adress

                iBytesToReadInternal = iBytesToRead - iReadBytes;

                // Send command with address of next (max 4) bytes to read
                aCommandBytes = CMD_READ; // These have byte-length s= 2
                // Array.Resize copies CMD_READ into a new 5-byte array, so the writes below do not
                // modify the shared header.
                Array.Resize(ref aCommandBytes, CMD_READ_LENGTH);

                if (iBytesToReadInternal < 4)
                {
                    iBytesReadTemp = iBytesToReadInternal;
                }
                else
                {
                    iBytesReadTemp = 4;
                }

                aCommandBytes[2] = (byte)iBytesReadTemp;

                // BitConverter.GetBytes follows host byte order. On a little-endian host, index 1
                // holds bits 8–15 and index 0 holds bits 0–7, so the address goes high byte first
                // and bits above 16 are not sent.
                aCommandBytes[3] = BitConverter.GetBytes(i)[1];
                aCommandBytes[4] = BitConverter.GetBytes(i)[0];

                // Each request sends 5 bytes plus a checksum and receives 7 bytes. TransferData
                // keeps the head, so six bytes come back: 0x96 0x05 followed by 4 data slots.
                oErr = TransferData(aCommandBytes, CMD_READ_LENGTH,
                                    out aResponesBytes, CMD_ANSWER_READ_OK_LENGTH, true);
                if (oErr.IsError)
                {
                    return (oErr);
                }

                if (!oErr.IsError)
                {
                    if (oErr.AffectedDataBytesOrElements == CMD_ANSWER_READ_OK_LENGTH)
                    {
                        if ((aResponesBytes[0] == CMD_ANSWER_READ_OK[0]) & (aResponesBytes[1] == CMD_ANSWER_READ_OK[1]))
                        {
                            // Only the requested count is copied (for example, 2 bytes on the last
                            // chunk), so the spare reply slots are ignored.
                            for (int iPos = 0; iPos <= (iBytesReadTemp - 1); iPos++)
                            {
                                aReadData[iReadBytes] = aResponesBytes[iPos + 2];
                                iReadBytes += 1;
                            }
                        }
                        else
                        {
                            return new SCommunicationError(ECommunicationError.UNKNOWN_RESPONSE_CONTENT);
                        }
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.NOT_ALL_TRANSFERRED);
                    }
                }
            }

            if (iReadBytes != iBytesToRead)
            {
                return new SCommunicationError(ECommunicationError.NOT_ALL_TRANSFERRED);
            }

            if (oErr.IsError)
            {
                return (oErr);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, iReadBytes);
            }
        }


        /// <summary>
        /// DORTERIO needs a writen 0xCA as response, when reading IDs from OEM-area
        /// </summary>
        /// <param name="aReadData"></param>
        /// <param name="lAddress"></param>
        /// <param name="iBytesToRead"></param>
        /// <returns></returns>
        public override SCommunicationError ReadID(out byte[] aReadData, Enum lAddress, int iBytesToRead)
        {
            // Casts the generic enum to ECBIDData and delegates to the tunnel read below.
            return ReadID(out aReadData, (ECBIDData)lAddress, iBytesToRead);
        }


        /// <summary>
        /// DORTERIO needs a writen 0xCA as response, when reading IDs from OEM-area (based on HS Connect Infos)
        /// 
        /// [HS Connect Infos - USR300 - v0.8.pdf] 
        /// Example 2: Read 16 bytes with the 
        /// start address of the data in the process image equal to 0 
        /// and the target address = 0x00B730
        /// 0x99 0xB7 0x02 0x00 0x00 0xB7 0x30 0x10 0XB2
        /// with
        /// Byte 0 :Command
        /// Byte 1-2 :Access Command
        /// Byte 3-6: Target address
        /// Byte 7 : Start address of data
        /// Byte 8 : Number of bytes to be read
        /// 
        /// Response frame for Example 2 looks like 
        /// 0x92 0x29s 0xCA Value of Byte0 … Value of Byte15 CS  .
        /// with
        /// byte 0: response
        /// byte 1: response status
        /// byte 2: check sum
        /// byte 3-18: DATA – BSU serial number)
        /// 
        /// </summary>
        /// <param name="aReadData"></param>
        /// <param name="enAddress"></param>
        /// <param name="iBytesToRead"></param>
        /// <returns></returns>
        private SCommunicationError ReadID(out byte[] aReadData, ECBIDData enAddress, int iBytesToRead)
        {
            // Splits the read into tunnel requests of at most 12 bytes, because 3 fixed reply
            // bytes plus 12 reach the 15-byte limit that TransferData accepts; for example, 16
            // bytes become requests at offsets 0 and 12 for 12 and 4 bytes. Each reply is checked
            // against a separate XOR over request bytes 2 to 8 before its data from index 3 is
            // copied.
            SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);

            int iBytesRead = 0;
            aReadData = new byte[iBytesToRead];

            // Test params
            if (iBytesToRead > 255) // max data array size
            {
                // With at most 255 bytes, the largest start offset is 252, which still fits the
                // one-byte offset field.
                return new SCommunicationError(ECommunicationError.BYTES_TO_TRANSFER_OVERFLOW);
            }

            // Configure command bytes
            aReadData = new byte[iBytesToRead];

            // HSTOUCH is the only CB-type, that supports the new ReadBSU command since WiFi-board version 12
            // All other CBs're treated like legacy modules, that use a slim raw protocol.
            for (int j = 0; j <= (iBytesToRead - 1) / 12; j++)
            {
                // k is the chunk size: 12 for each full chunk and the remainder for the last one.
                // With iBytesToRead of 0, (0 − 1) / 12 truncates to 0, so one request with a count
                // of 0 is still made.
                int k = (iBytesToRead - (j * 12) > 12 ? 12 : iBytesToRead - (j * 12));

                // Nine bytes: tunnel header, four address bytes, start offset and count.
                byte[] SendBytes = new byte[CMD_READ_TUNNEL_LENGTH];

                // ResponseLength: One byte length, x bytes response
                byte[] RecBytes = new byte[(CMD_READ_RECEIVE_DATA.Length + k)+1];

                byte CS = 0x00;

                // The header goes first, then the address from the enum's integer value, whose
                // lower three bytes fill positions 4 to 6, high byte first.
                Array.Copy(CMD_READ_TUNNEL, 0, SendBytes, 0, CMD_READ_TUNNEL.Length);
                SendBytes[3] = (byte)(((long)(int)enAddress & 0xff000000) >> 32);
                SendBytes[4] = (byte)(((int)enAddress & 0x00ff0000) >> 16);
                SendBytes[5] = (byte)(((int)enAddress & 0x0000ff00) >> 8);
                SendBytes[6] = (byte)(((int)enAddress & 0x000000ff));

                // Start offset into the data and byte count for this chunk, for example 12 and 4
                // for the second chunk of a 16-byte read.
                SendBytes[7] = (byte)(j * 12);
                SendBytes[8] = (byte)k;

                // Calc Checksum (without sending byte 0,1)
                for (int l = 2; l <= 8; l++)
                {
                    // The device echoes this XOR over bytes 2 to 8 at reply byte 2. TransferData
                    // adds its own checksum over all nine bytes when sending.
                    CS ^= SendBytes[l];
                }

                // Expecting 3 + k bytes with the head kept means 4 + k bytes on the wire and a
                // first byte whose low nibble is 3 + k, which is 15 for a 12-byte chunk.
                oErr = TransferData(SendBytes, CMD_READ_TUNNEL_LENGTH,
                                    out RecBytes, (CMD_READ_RECEIVE_DATA.Length + k), true);
                if (oErr.IsError)
                {
                    ShowAndLogDebugMessage("ReadID Failed: "+ oErr.ToString(), EDebugLevel.ERROR);
                    return oErr;
                }

                // Check response[2] --> CS
                if (RecBytes[2] != CS)
                {
                    ShowAndLogDebugMessage("ReadID Failed: " + "XOR CS doesn't match!", EDebugLevel.ERROR);
                    return new SCommunicationError(ECommunicationError.CHECKSUM_RECEIVED_INVALID);
                }

                // Check for error packet (0x94 0x2A)
                if ((RecBytes[0] == 0x94) && (RecBytes[1] == 0x2A))
                {
                    // An error reply carries its code in byte 3. The code is logged through
                    // ControlBoxXCP's code enum and returned negated; for example, code 0x20
                    // becomes −32.
                    ShowAndLogDebugMessage("ReadID Failed: " + ((ControlBoxXCP.EXCPErrorPacketCode)RecBytes[3]).ToString("X"), EDebugLevel.ERROR);
                    return new SCommunicationError(ECommunicationError.CONTROLLER_ANSWER_ERROR, new SCommunicationError.SErrorSpecifier<int>(RecBytes[3] * -1));
                }

                // Copy byte 
                Array.Copy(RecBytes, 3, aReadData, (j * 12), k);
                
                // The data follows the three fixed bytes and lands at this chunk's offset in
                // aReadData.
                iBytesRead += k;
            }

            if (iBytesRead != iBytesToRead)
            {
                return new SCommunicationError(ECommunicationError.NOT_ALL_TRANSFERRED);
            }

            if (oErr.IsError)
            {
                return (oErr);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, iBytesRead);
            }
        }


        /// <summary>
        /// Mirrors Read: each request of up to 4 bytes carries a count, a 16-bit address and four
        /// data slots, with short chunks padded with 0xFF, and each three-byte reply must be 0x93
        /// 0x06 0x00. A reply ending in 0xFF aborts with CONTROLLER_ANSWER_ERROR carrying the reply
        /// bytes. A count of zero sends nothing and reports 0 written.
        /// </summary>
        public override SCommunicationError Write(byte[] aWriteData, long lAddress, int iBytesToWrite)
        {
            var oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aCommandBytes = new byte[CMD_WRITE_LENGTH];
            byte[] aResponseBytes = new byte[CMD_ANSWER_WRITE_OK_LENGTH];
            long i;
            int iBytesToWriteInternal;
            int iWrittenBytes = 0;
            int iPWriteBytesTemp = 4;

            for (i = lAddress; i <= (lAddress + iBytesToWrite - 1); i += 4)
            {
                iBytesToWriteInternal = iBytesToWrite - iWrittenBytes;

                // Send command with address of next (max 4) bytes to read
                aCommandBytes = CMD_WRITE;
                // Resize yields a fresh 9-byte array and leaves CMD_WRITE itself untouched.
                Array.Resize(ref aCommandBytes, CMD_WRITE_LENGTH);

                if (iBytesToWriteInternal < 4)
                {
                    iPWriteBytesTemp = iBytesToWriteInternal;
                }
                else
                {
                    iPWriteBytesTemp = 4;
                }

                aCommandBytes[2] = (byte)iPWriteBytesTemp;

                // Same 16-bit, high-byte-first address encoding as in Read.
                aCommandBytes[3] = BitConverter.GetBytes(i)[1];
                aCommandBytes[4] = BitConverter.GetBytes(i)[0];

                // For example, 6 bytes from 0x20: the first request carries data[0..3], and the
                // second carries data[4], data[5], 0xFF, 0xFF with count 2.
                for (int iPos = 0; iPos <= 3; iPos++)
                {
                    if ((iPWriteBytesTemp - iPos) > 0)
                    {
                        aCommandBytes[5 + iPos] = aWriteData[(int)(i - lAddress) + iPos];
                    }
                    else
                    {
                        aCommandBytes[5 + iPos] = 0xFF;
                    }

                }

                // Each request sends 9 bytes plus a checksum and receives 4 bytes; three are kept,
                // including the head.
                oErr = TransferData(aCommandBytes, CMD_WRITE_LENGTH,
                                    out aResponseBytes, CMD_ANSWER_WRITE_OK_LENGTH, true);
                if (oErr.IsError)
                {
                    return (oErr);
                }

                if (!oErr.IsError)
                {
                    // OK and error replies have the same length, so either one passes this check
                    // and the third byte decides.
                    if ((oErr.AffectedDataBytesOrElements == CMD_ANSWER_WRITE_OK_LENGTH) | (oErr.AffectedDataBytesOrElements == CMD_ANSWER_WRITE_ERR_LENGTH))
                    {
                        if ((aResponseBytes[0] == CMD_ANSWER_WRITE_OK[0]) & (aResponseBytes[1] == CMD_ANSWER_WRITE_OK[1]))
                        {
                            if (aResponseBytes[2] == CMD_ANSWER_WRITE_OK[2])
                            {
                                // Full 4 or true number of bytes to program at end of image OR padded remaining bytes at end of image were written. Either way is AOK.
                                iWrittenBytes += (iPWriteBytesTemp);
                            }
                            else
                            {
                                if (aResponseBytes[2] == CMD_ANSWER_WRITE_ERR[2])
                                {
                                    return new SCommunicationError(ECommunicationError.CONTROLLER_ANSWER_ERROR, new SCommunicationError.SErrorSpecifier<Byte[]>(aResponseBytes));
                                }
                                else
                                {
                                    return new SCommunicationError(ECommunicationError.UNKNOWN_RESPONSE_CONTENT);
                                }
                            }
                        }
                        else
                        {
                            return new SCommunicationError(ECommunicationError.UNKNOWN_RESPONSE_CONTENT);
                        }
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.NOT_ALL_TRANSFERRED);
                    }
                }
            }

            if (oErr.IsError)
            {
                return (oErr);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, iWrittenBytes);
            }
        }

        #endregion

        #region Protocoll Layer

        /// <summary>
        /// Sends a request telegram and receives the response of the module.
        /// </summary>
        /// <param name="aDataToSend">Request-telegram without length byte and check sum byte.</param>
        /// <param name="iDataBytesToSend">Length of telegram without length byte and check sum. Maximum is 10.</param>
        /// <param name="aDataToReceive">Buffer to store the response-telegram.</param>
        /// <param name="iDataBytesToReceive">Length of expected telegram without length byte and check sum. Maximum is 15.</param>
        /// <param name="bIncludeLengthByte">(optional, default = true) Indicates that the response-telegram includes the length byte.</param>
        internal SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive = 0, bool bIncludeLengthByte = true)
        {
            // Supplies this unit's port and read timeout to the static implementation.
            return TransferData(oSerial, aDataToSend, iDataBytesToSend, out aDataToReceive, iDataBytesToReceive, iTimeoutRead, bIncludeLengthByte);
        }

        /// <summary>
        /// Sends the first iDataBytesToSend bytes of aDataToSend plus an XOR checksum, then checks
        /// the reply: exact byte count, a first byte whose low nibble equals the count minus one,
        /// and a trailing XOR checksum. Up to iTransferRetriesData + 1 attempts are made. On
        /// success the data comes back without the checksum and, unless bIncludeLengthByte is set,
        /// without the first byte too.
        /// </summary>
        private static SCommunicationError TransferData(IPortWrapper oSerial, byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive, int iReadTimeout, bool bIncludeLengthByte = true)
        {
            SCommunicationError oErr = new SCommunicationError(ECommunicationError.NO_ERROR);
            // One extra slot for the checksum appended below.
            byte[] aSendBytes = new byte[iDataBytesToSend + 1];
            byte[] aRecBytes_Temp;
            bool bChecksumError = false;
            bool bConfirmByteError = false;
            bool bLengthError = false;
            bool bUnknownError = false;



            aDataToReceive = new byte[iDataBytesToReceive];

            // Test params
            if ((iDataBytesToSend < 0) | (iDataBytesToSend > 10))
            {
                // Limits are at most 10 bytes out and 15 in; 15 is the largest value a low nibble
                // can hold.
                return new SCommunicationError(ECommunicationError.BYTES_TO_TRANSFER_OVERFLOW);
            }
            if ((iDataBytesToReceive < 0) | (iDataBytesToReceive > 0x0F))
            {
                return new SCommunicationError(ECommunicationError.BYTES_TO_TRANSFER_OVERFLOW);
            }

            // Calculate length of receiving buffer:
            // RecLength-pararmeter is CB-dependent:
            // But for most modules 2 bytes extra: Confirm byte and length;
            // HS makes 1 byte extra for response-data: solving this with bIncludeLengthByte-parameter
            int iBytesToReceive;
            // With the length byte kept, the wire reply is the data plus a checksum; otherwise it
            // is a head byte, the data and a checksum. For example, 5 data bytes mean waiting for
            // 6 or 7 bytes.
            if (iDataBytesToReceive <= 0)
            {
                aRecBytes_Temp = new byte[1];
                iBytesToReceive = 0;
            }
            else
            {   
                if(bIncludeLengthByte)
                    aRecBytes_Temp = new byte[iDataBytesToReceive + 1];
                else
                    aRecBytes_Temp = new byte[iDataBytesToReceive + 1 + 1];
                iBytesToReceive = aRecBytes_Temp.Length;
            }


            // Prepare request-telegram by copying request-telegram and adding checksum as last byte.
            Array.Copy(aDataToSend, 0, aSendBytes, 0, iDataBytesToSend);
            // For example, {0x94,0x16,0x01,0x01} gets checksum 0x94^0x16^0x01^0x01 = 0x82, so five
            // bytes go out.
            aSendBytes[aSendBytes.Length - 1] = CalculateCheckSum(aSendBytes, aSendBytes.Length - 1);

            for (int retry = 0; retry <= iTransferRetriesData; retry++)
            {
                ShowAndLogDebugMessageStatic("TransferData(): SEND , send " + (aSendBytes.Length - 1).ToString() + ", dump", EDebugLevel.RAW_DEVICE, oSerial);
                oErr = TransferRawPacket(oSerial, aSendBytes, aSendBytes.Length, out aRecBytes_Temp, iBytesToReceive, iReadTimeout);

                // When no reply is expected, returns after the first send without checking or
                // retrying.
                if (iBytesToReceive == 0)
                    return (oErr);

                if (oErr.AffectedDataBytesOrElements == iBytesToReceive)
                {
                    bLengthError = false;

                    // A five-byte buffer starting with 0x95 0x80 is taken as the device's error
                    // reply and noted, and the loop keeps retrying.
                    if ((aRecBytes_Temp.Length == 5) && (aRecBytes_Temp[0] == 0x95) && (aRecBytes_Temp[1] == 0x80))
                    {// Error message has two data bytes.
                        ShowAndLogDebugMessageStatic("TransferData(): Error packet received: Received 0x" + string.Format("{0:X2}", aRecBytes_Temp[2]) + "." + string.Format("{0:X2}", aRecBytes_Temp[3]), EDebugLevel.WARNING, oSerial);
                        bUnknownError = true;
                    }
                    else if ((aRecBytes_Temp[0] & 0x0F) == (oErr.AffectedDataBytesOrElements - 1))
                    {// Most modules will send confirm byte containing the length of the message.
                        // The confirm byte matched; for example, 0x96 with 7 bytes received, since
                        // 6 = 7 − 1.
                        bConfirmByteError = false;

                        // The XOR over all bytes except the last must equal the last byte.
                        if (aRecBytes_Temp[aRecBytes_Temp.Length - 1] == CalculateCheckSum(aRecBytes_Temp, aRecBytes_Temp.Length - 1))
                        {
                            bChecksumError = false;

                            int iOffset = oErr.AffectedDataBytesOrElements; // default is to ignore length byte; Right? Reason: Probably incompatible commands create not the expected length byte...
                            if (bIncludeLengthByte)
                            { // HS modules: Keep length byte by including it in return value.
                                // Keeps count − 1 bytes from index 0; for example, the 4 bytes of
                                // a bootloader reply become 0x93 0x07 0x01.
                                Array.Copy(aRecBytes_Temp, 0, aDataToReceive, 0, iOffset - 1);
                                iOffset -= 1;
                            }
                            else
                            { // All touch driver modules will use thiss: Length (aRecBytes_Temp[1]) will be omitted...
                                // Drops both the head byte and the checksum, copying count − 2
                                // bytes from index 1; for example, 7 bytes received become 5.
                                Array.Copy(aRecBytes_Temp, 1, aDataToReceive, 0, iOffset - 2);
                                iOffset -= 2;
                            }

                            ShowAndLogDebugMessageStatic("TransferData(): RECEIVE , receive " + (aRecBytes_Temp.Length - 1).ToString() + ", dump", EDebugLevel.RAW_DEVICE, oSerial);

                            // The returned count is the number of bytes placed in aDataToReceive.
                            return new SCommunicationError(ECommunicationError.NO_ERROR, iOffset);
                        }
                        else
                        {
                            bChecksumError = true;
                            ShowAndLogDebugMessageStatic("TransferData(): Invalid Checksum. RECEIVE ", EDebugLevel.ERROR, oSerial);
                        }
                    }
                    else
                    {
                        bConfirmByteError = true;
                        ShowAndLogDebugMessageStatic("TransferData(): Invalid Confirm-Byte. Received 0x" + string.Format("{0:X2}", aRecBytes_Temp[0]).ToString() + ", dump", EDebugLevel.ERROR, oSerial);
                    }
                }
                else
                {
                    bLengthError = true;
                    ShowAndLogDebugMessageStatic("TransferData(): Invalid raw-data length. Expected " + (iDataBytesToReceive + 2).ToString() + ", received " + oErr.AffectedDataBytesOrElements.ToString() + ".", EDebugLevel.ERROR, oSerial);
                }

                ShowAndLogDebugMessageStatic("TransferData(): Retry " + (retry + 1).ToString(), EDebugLevel.VERBOSE, oSerial);
            }

            // Once all attempts have failed, the outcome is reported in this order of priority:
            // port error, error reply, wrong length, wrong confirm byte, bad checksum.
            if (oErr.IsError)
            {
                return (oErr);
            }

            if (bUnknownError)
            {
                // Carries the last received buffer so that callers can inspect the error codes.
                return new SCommunicationError(ECommunicationError.CONTROLLER_ANSWER_ERROR, new SCommunicationError.SErrorSpecifier<Byte[]>(aRecBytes_Temp));
            }

            if (bLengthError)
            {
                return new SCommunicationError(ECommunicationError.NOT_ALL_TRANSFERRED);
            }

            if (bConfirmByteError)
            {
                return new SCommunicationError(ECommunicationError.SEND_ANSWER_MISSMATCH);
            }

            if (bChecksumError)
            {
                return new SCommunicationError(ECommunicationError.CHECKSUM_RECEIVED_INVALID);
            }

            return new SCommunicationError(oErr, oErr.AffectedDataBytesOrElements);// Disclaimer: In this case we don't know the true number of receipted bytes (no length-byte)... So we return what we know in access layer.
        }

        /// <summary>
        /// For up to iTransferRetriesRawPacket + 1 attempts, clears both buffers, writes the
        /// packet, waits for iBytesToReceive bytes and reads them, stopping at the first full read.
        /// Reports NO_ERROR with the count from the most recent read (0 if none happened), even
        /// when that read was short or the wait timed out, and leaves the judgement to
        /// TransferData. Only exceptions become PORT_COMMUNICATION_ERROR.
        /// </summary>
        private static SCommunicationError TransferRawPacket(IPortWrapper oSerial, byte[] aPacketToSend, int iBytesToSend, out byte[] aPacketToReceive, int iBytesToReceive, int iReadTimeout)
        {
            int iReceivedBytes = 0;
            aPacketToReceive = new byte[iBytesToReceive];

            try
            {

                for (int retry = 0; retry <= (iTransferRetriesRawPacket); retry++)
                {
                    // Discarding first drops stale bytes from earlier exchanges that would
                    // otherwise be read as this reply.
                    oSerial.DiscardInBuffer();
                    oSerial.DiscardOutBuffer();

                    oSerial.Write(aPacketToSend, 0, iBytesToSend);

                    // Wait till requested bytes arrive in UART buffer
                    if (WaitForBytesReceivedIntern(oSerial, iBytesToReceive, iReadTimeout) < 0)
                    {
                        // On timeout nothing is read, and the next attempt, if any, resends the
                        // packet.
                        ShowAndLogDebugMessageStatic("TransferRawPacket(): Receive-timeout of " + iReadTimeout.ToString() + "ms exceeded.", EDebugLevel.ERROR, oSerial);
                    }
                    else
                    {
                        iReceivedBytes = oSerial.Read(out aPacketToReceive, 0, iBytesToReceive);

                        // Under Linux a thread-context switch is very slow. So we speed things up using less waiting...
                        Communication.GUIUpdate(); // Minor performance penalty on Windows

                        if (iReceivedBytes == iBytesToReceive)
                        {
                            break;
                        }
                        // else continue
                    }

                    ShowAndLogDebugMessageStatic("TransferRawPacket(): Retry " + (retry + 1).ToString(), EDebugLevel.VERBOSE, oSerial);
                }
                return new SCommunicationError(ECommunicationError.NO_ERROR, iReceivedBytes);
            }

            catch (Exception e)
            {
                ShowAndLogDebugMessageStatic("TransferRawPacket()", EDebugLevel.CRITICAL, oSerial, e);
                return new SCommunicationError(ECommunicationError.PORT_COMMUNICATION_ERROR, e);
            }
        }

        /// <summary>
        /// XOR of the first iBytes bytes; zero bytes give 0. It both builds the send checksum and
        /// checks the received one.
        /// </summary>
        internal static byte CalculateCheckSum(byte[] aData, int iBytes)
        {
            int i;
            Byte CS;
            CS = 0;

            for (i = 0; i <= iBytes - 1; i++)
            {
                CS = (byte)(CS ^ aData[i]);
            }

            return CS;

        }

        /// <summary>
        /// Uses this unit's read timeout. Returns the elapsed milliseconds, or −1 on timeout.
        /// </summary>
        public override long WaitForBytesReceived(int iBytesToReceive)
        {
            return WaitForBytesReceivedIntern(oSerial, iBytesToReceive, iTimeoutRead);
        }

        /// <summary>
        /// Polls BytesToRead every 5 ms. Ticks are 100 ns, so dividing by 10000 gives milliseconds.
        /// Returns 0 at once when enough bytes are already buffered, including a request for 0
        /// bytes, and −1 once the timeout is reached, which is checked only after each sleep.
        /// </summary>
        private static long WaitForBytesReceivedIntern(IPortWrapper oSerial, int iBytesToReceive, int iTimeoutRead)
        {
            long iTStart = DateTime.Now.Ticks;

            while (oSerial.BytesToRead < iBytesToReceive)
            {
                Thread.Sleep(RECEIVE_THREAD_SLEEP_TIME);

                if (((DateTime.Now.Ticks - iTStart) / 10000) >= iTimeoutRead)
                {
                    return -1;
                }
            }

            return ((DateTime.Now.Ticks - iTStart) / 10000);
        }

        #endregion

        #region Base handshake

        /// <summary>
        /// Sends the identify telegram 0x92 0x17 with checksum 0x85 and expects nine bytes; since
        /// the length byte is kept, eight come back. Bytes 2 and 3 form a big-endian product code
        /// (for example, 0x01 0x02 gives 0x0102), and bytes 4 to 7 are the four version parts. Only
        /// three product codes map to a device; any other code or a transfer error returns
        /// EDevice.None with oVersion left at 0.0.
        /// </summary>
        public static EDevice IdentifyConnectedDevice(IPortWrapper oSerial, out Version oVersion)
        {
            // This command is already used by the CBIHSUF where received-length-byte is not included in the response: Thus we start with the response-value.
            byte[] SEND_CMD = { 0x92, 0x17 };
            // Its initial content is irrelevant, because TransferData replaces the array through
            // the out parameter.
            byte[] RECEIVE_RESPONSE = { 0x00, 0x00, 0x00, 0x00 ,    0x00, 0x00};
            EDevice dev;


            // Clear return value
            oVersion = new Version();

            // Uses the fixed TIMEOUT_READ, since a static method has no instance timeout.
            SCommunicationError oErr = TransferData(oSerial, SEND_CMD, 2, out RECEIVE_RESPONSE, 8, TIMEOUT_READ);

            if (oErr.IsError)
                return EDevice.None;

            switch ((EProductType)((RECEIVE_RESPONSE[2] << 8) + RECEIVE_RESPONSE[3]))
            {
                case EProductType.PADDLE_GD32_UART:
                    dev = EDevice.PADDLE_GD32_UART;
                    ShowAndLogDebugMessageStatic("Paddle GD32 UART detected...", EDebugLevel.INFORMATION, oSerial);
                    break;

                case EProductType.HS_TOUCH_FX_GD32_UART:
                    dev = EDevice.TOUCH_FX_GD32_UART;
                    ShowAndLogDebugMessageStatic("TOUCH_FX_GD32_UART detected...", EDebugLevel.INFORMATION, oSerial);
                    break;

                case EProductType.CBI_HSUF_GD32:
                    dev = EDevice.CBI_HSUF_GD32;
                    ShowAndLogDebugMessageStatic("CBI_HSUF_GD32 detected...", EDebugLevel.INFORMATION, oSerial);
                    break;

                default:
                    ShowAndLogDebugMessageStatic("nothing detected...", EDebugLevel.INFORMATION, oSerial);
                    return EDevice.None;
            }

            // Move version to return value
            oVersion = new Version(RECEIVE_RESPONSE[4], RECEIVE_RESPONSE[5], RECEIVE_RESPONSE[6], RECEIVE_RESPONSE[7]);

            // .. return enumerator from version
            return dev;
        }

        /// <summary>
        /// Creates a concrete unit only for the paddle and HSUF results. Any other outcome,
        /// TOUCH_FX_GD32_UART included, returns null, while oVersion keeps whatever
        /// IdentifyConnectedDevice set.
        /// </summary>
        public static UnknownDORTERIOControlUnit GetIdentifiedDevice(IPortWrapper oSerial, out Version oVersion)
        {
            switch (IdentifyConnectedDevice(oSerial, out oVersion))
            {
                case EDevice.PADDLE_GD32_UART:
                    ShowAndLogDebugMessageStatic("Return PaddleGD32", EDebugLevel.INFORMATION, oSerial);
                    return new PaddleGD32_UART(oSerial);

                case EDevice.CBI_HSUF_GD32:
                    ShowAndLogDebugMessageStatic("Return CBIHSUFGD32", EDebugLevel.INFORMATION, oSerial);
                    return new HSUFGD32_UART(oSerial);

                default:
                    return null;
            }
        }

        #endregion

        /// <summary>
        /// Values up to 0x05 are sent as the third byte of the version requests and echoed in
        /// replies. Values 0x81 to 0x83 serve only as dictionary keys and switch cases; for
        /// example, HSTOUCH2 is queried on channel 0x01 with sub-byte 0x02.
        /// </summary>
        public enum EControlTypeID : byte
        {
            HSTOUCH = 0x01,
            WIFI = 0x02,
            OTHER = 0x03,
            HSCLAZ = 0x04,
            POWERSUPPLY = 0x05,
            HSTOUCH2=0x81,
            HSTOUCHGD = 0x82,
            HSPaddleGD = 0x83,
        }
    }
}
