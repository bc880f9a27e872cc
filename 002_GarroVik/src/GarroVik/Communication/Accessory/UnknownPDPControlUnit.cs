/*
 * Talks to a PDP device on a LIN bus through a shared port wrapper, carrying six-byte PDP packets
 * inside eight-byte LIN frames. Commands go out through PDPCommand as a request byte plus a
 * command code. ID and memory reads and writes first send a memory transfer address through
 * SetMTA, whose CRC6 then tags every data packet and the closing status packet in PDPUpload and
 * PDPDownload. All bus traffic runs through TransferData, which forwards only when the constructor
 * recognised the port as LIN. IsAlive and GetVersion probe the device and set the shared bRev17Fix
 * and BigEndian flags, which change CRC coverage, parameter location codes, parameter download
 * splitting and version decoding, so one of them should run before reads or writes.
 */
using System;
using System.Collections.Generic;
using GarroVik.Communication.Wrapper.LIN;
using GarroVik.Communication.Wrapper.LIN.DataTypes;
using GarroVik.FlashTool.DataTypes;
using System.Runtime.CompilerServices;
using GarroVik.Communication.Wrapper.Interfaces;
using System.ComponentModel;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Wrapper.Base.DataTypes;
using static GarroVik.Communication.Base.CB.ControlBoxXCP;

namespace GarroVik.Communication.Accessory
{
    /// <summary>
    /// <para>Advanced: Base PDP Control Unit</para>
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class UnknownPDPControlUnit : Base.CB.ControlBox
    {
        #region Constants and Enums

        protected const int WAIT_THREAD_SLEEP_TIME = 10; // ms
        protected const int RECEIVE_THREAD_SLEEP_TIME = 5; // ms
        /// <summary>
        /// Defaults in milliseconds for iTimeoutRead and iTimeoutWrite and for the optional
        /// parameters of the static InitSerialInterface, which applies them to the port.
        /// </summary>
        protected const int TIMEOUT_READ = 40; // ms
        protected const int TIMEOUT_WRITE = 40; // ms
        protected const int TIMEOUT_CONNECTION_CHECK = 100; // ms
        protected const int TIMEOUT_PARAMETER_COMMIT = 1000; // ms - hint: if EEPROM is deleted this commit could run very(!! really very) long 1000 hints observed in software 551.0.13.4

        /// <summary>
        /// TransferLINData runs its loop iTransferRetriesData + 1 times, so 0 means a single
        /// attempt; IsAlive forces TRANSFER_RETRIES_DATA while it probes and then restores the
        /// caller's value.
        /// </summary>
        protected const int TRANSFER_RETRIES_DATA = 0;
        protected const int TRANSFER_RETRIES_RAW_PACKET = 0;
        protected const int TRANSFER_RETRIES_CONNECTION_CHECK = 5;
        internal const int DISCONNECT_DELAY = 500; // ms

        public const int C_OVERALL_PARAMETER_IMAGE_SIZE = 254;

        #region PDP protocol bytes

        /// <summary>
        /// The first byte of each PDP packet gives its kind: ID read request, the two halves of a
        /// memory transfer address, an uploaded data packet, a downloaded data packet, a status
        /// response whose third byte equals READ_WRITE_RESPONSE_OK on success, an authentication
        /// challenge, and command request and response.
        /// </summary>
        internal const byte
            C_MAGICNUMBER = 0xCA,
            ID_READ_REQUEST = 0xE0,
            ADDRESS_READ_WRITE_1 = 0xE1,
            ADDRESS_READ_WRITE_2 = 0xE2,
            READ_DATA = 0xE3,
            WRITE_DATA = 0xE4,
            READ_WRITE_RESPONSE = 0xE5,
            READ_WRITE_RESPONSE_OK = 0x00,
            AUTHENTIFY_RESPONSE = 0xE6,
            REQUEST_CMD = 0xEE,
            RESPONSE_CMD = 0xEF;
        /// <summary>
        /// A PDP packet is a type byte, a command or sequence byte and four payload bytes;
        /// TransferLINData puts it at offset 2 of an eight-byte LIN frame and copies replies back
        /// from the same offset.
        /// </summary>
        internal const int PDP_LIN_PAYLOAD_SIZE = 4, PDP_LIN_PACKAGE_SIZE = 6, LIN_PACKAGE_SIZE = 8;

        /// <summary>
        /// bIsLIN is fixed in the constructor and gates TransferData; bRev17Fix is rewritten by
        /// IsAlive and GetVersion, and it is true when the version and identification command
        /// failed.
        /// </summary>
        internal bool
            bIsLIN,
            bRev17Fix = false;

        /// <summary>
        /// Taken from bit 0 of the third byte of the version and identification reply; it selects
        /// how GetConfigVersion, GetVersionSimple and GetFirmwareInfo order the bytes they read.
        /// </summary>
        protected bool
            BigEndian;

        /// <summary>
        /// Both start at 0; only iTransferRetriesData is read by the shown transfer code.
        /// </summary>
        protected int
            iTransferRetriesData,
            iTransferRetriesRawPacket;
        
        #endregion

        /// <summary>
        /// Globally used CB command codes
        /// </summary>
        protected enum ECommandRequest : byte
        {
            /// <summary>
            /// Each value is sent as the second byte of a REQUEST_CMD packet; PDPCommand maps the
            /// request to the response code it must find, and SLAVE_DETECTION falls to the default
            /// of ACK.
            /// </summary>
            PDPVersionAndIdentification = 0x21,
            BeginParameterDownload = 0x00,
            CommmitParameterDownload = 0x01,
            GoToBootloader = 0xD2,
            IsAlive = 0x7F,
            DUT = 0x10,
            SLAVE_DETECTION = 0xD3,
        };

        /// <summary>
        /// Globally used CB command response codes
        /// </summary>
        private enum ECommandResponse : byte
        {
            /// <summary>
            /// PDPCommand compares the second byte of a RESPONSE_CMD reply with exactly one of
            /// these values, so any other code, NACK included, ends as DATA_ERROR.
            /// </summary>
            PDPVersionAndIdentification = 0x21,
            AuthentifyChallange = 0xE6,
            IsAlive = 0x7F,
            ACK = 0xFF,
            NACK = 0xFE,
            DUT = 0x10
        };

        /// <summary>
        /// Written into the search frame by Search4SlavesInternal and, through the ProductLine
        /// property, into the first parameter byte of the IsAlive probe; Broadcast is the value
        /// used when a subclass does not override ProductLine.
        /// </summary>
        protected enum EPDPProductLine : int
        {
            ControlBox = 0x00,
            Handset = 0x01,
            Powersupply = 0x02,
            Accessory = 0x03,
            Broadcast = 0xFF
        };

        #endregion

        #region Debugging

        /// <summary>
        /// Prefix passed to the shared logger so messages from this class can be told apart from
        /// other device classes.
        /// </summary>
        private static string C_DEBUG_NAME = "UNKNOWN_PDP";
        /// <summary>
        /// Instance shortcut that adds the Serial port identifier; the caller attributes are
        /// forwarded so the log names the original call site instead of this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // Wraps the already built string in a Lazy so that both static overloads end in the
            // same logger call.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s; }), iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The class name and thread id are also passed as Lazy values, so they are only
            // produced if the logger reads their Value.
            Communication.ShowAndLogDebugMessage(new Lazy<string>(() => { return C_DEBUG_NAME; }), new Lazy<string>(() => { return Communication.GetThreadID(); }), s, iDebugLevel, port, e, filePath, memberName, callingLineNum);
        }

        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            // The hex dump has the form 01-A2-FF and is built inside the Lazy, so formatting only
            // happens if the message is read; a null or empty array is shown as null|empty.
            ShowAndLogDebugMessageStatic(new Lazy<string>(() => { return s + " : " + (data != null && (data.Length > 0) ? BitConverter.ToString(data) : "null|empty"); }), iDebugLevel, Serial, null, filePath, memberName, callingLineNum);
        }

        #endregion Debugging

        #region Control-Handle-Functions

        /// <summary>
        /// Handle LIN slave nodes and their PIDs
        /// </summary>
        private static byte[] SEND_ADDRESS = { 35 }, RECEIVE_ADDRESS = { 34 };        
        /// <summary>
        /// TransferLINData writes every frame with SendAddressPID and reads every reply with
        /// ReceiveAddressPID; subclasses override these to address a different slave node.
        /// </summary>
        protected virtual byte[] SendAddressPID { get { return SEND_ADDRESS; } }
        protected virtual byte[] ReceiveAddressPID { get { return RECEIVE_ADDRESS; } }

        /// <summary>
        /// Product line addressed by the connection check
        /// </summary>
        protected virtual EPDPProductLine ProductLine { get { return EPDPProductLine.Broadcast; } }

        /// <summary>
        /// Read-only view of bRev17Fix used by the location and CRC choices below.
        /// </summary>
        private bool Rev17Fix { get { return bRev17Fix; } }

        /// <summary>
        /// Overall data size of a PDP package
        /// </summary>
        protected static int LINPackageSize = LIN_PACKAGE_SIZE;
        /// <summary>
        /// Instance copies of the packet constants; every PDP buffer, the packet count in PDPUpload
        /// and PDPDownload and the chunk offsets are sized from these.
        /// </summary>
        protected int PDPPackageSize = PDP_LIN_PACKAGE_SIZE, PDPPayloadSize = PDP_LIN_PAYLOAD_SIZE;

        /// <summary>
        /// LIN Timeout
        /// </summary>
        protected int iTimeoutRead = TIMEOUT_READ;
        /// <summary>
        /// Changing the timeouts through ReadTimeout and WriteTimeout also pushes them to the port,
        /// while InitSerialInterface reapplies the current field values on every call.
        /// </summary>
        protected int iTimeoutWrite = TIMEOUT_WRITE;

        /// <summary>
        /// Default constructor to initialize an empty/new object
        /// This constructor is not allowed to perform any call to internal functions!!!
        /// </summary>
        protected UnknownPDPControlUnit(IPortWrapper oSerialInterfaceInstance, EDeviceClasses oDeviceClass, EDevice oCBType, string sCBName) : base(oDeviceClass, oCBType, sCBName)
        {
            // The port is stored first because bIsLIN and every later transfer depend on it.
            oSerial = oSerialInterfaceInstance;
            // Only these four port types are treated as LIN; for any other type TransferData
            // returns BUS_NOT_SUPPORTED and no PDP traffic is sent.
            bIsLIN = (oSerialInterfaceInstance.PortType == EPortType.BABYLIN_II_DIRECTMODE_WRAPPER) | (oSerialInterfaceInstance.PortType == EPortType.LOGICLINK_TUNNELING_LIN_WRAPPER) | (oSerialInterfaceInstance.PortType == EPortType.CHANTAL) | (oSerialInterfaceInstance.PortType == EPortType.USNIFF);
        }

        /// <summary>
        /// Returns the list of supported devices
        /// </summary>
        public static List<SDeviceClassification> SupportedDevices
        {
            get
            {
                // A new list with one classification is built on each access, so callers may
                // change it freely.
                List<SDeviceClassification> lDevList = new List<SDeviceClassification>();
                lDevList.Add(new SDeviceClassification(EDeviceClasses.PDPHandsetDevices, EInternalProductType.NotDefined, EDevice.DMUI_C, EProductLine.OFFICE, EFWPlatformType.OFFICE_PLATFORM, false));
                return lDevList;
            }
        }

        /// <summary>
        /// Returns all hardware types supported by this instance incl. childs
        /// </summary>
        /// <returns>supported HW types</returns>
        public override EBootloaderClasses SupportedBootloader
        {
            get
            {
                // Delegates to another class's static value, so both classes report the same
                // bootloader class.
                return Base.Accessory.UnknownDORTERIOControlUnit.SupportedBootloaderStatic;
            }
        }

        /// <summary>
        /// Returns all hardware types supported by this instance
        /// </summary>
        /// <returns>supported HW types</returns>
        public static EBootloaderClasses SupportedBootloaderStatic
        {
            get
            {
                return EBootloaderClasses.LD_CYPRESS;
            }
        }

        /// <summary>
        /// Setter stores the value and applies it to the port at once, so the new timeout affects
        /// the next read without a reinitialisation.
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
        /// Same pattern as ReadTimeout for the write side of the port.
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
        /// TransferLINData reads this on every call to decide how many passes its loop runs.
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
        
        /// <summary>
        /// Only the low 16 bits are used; EnterBootloader splits them into the third and fourth
        /// parameter bytes.
        /// </summary>
        internal int BootloaderCmd
        {
            get;set;             
        }

        /// <summary>
        /// Closes and opens the PDP serial interface
        /// </summary>
        public override SCommunicationError InitSerialInterface()
        {
            // Reconfigures the port with this instance's current read and write timeouts.
            return InitSerialInterface(oSerial, iTimeoutRead, iTimeoutWrite);
        }
        
        /// <summary>
        /// Configures the port and switches it into LIN master mode
        /// </summary>
        protected static SCommunicationError InitSerialInterface(IPortWrapper oSerialPort, int iReadTimeout = TIMEOUT_READ, int iWriteTimeout = TIMEOUT_WRITE)
        {
            try
            {
                
                #region

                // Release and configure the serial port
                oSerialPort.DiscardOutBuffer();
                // Both buffers are cleared before reconfiguring so leftover bytes from an earlier
                // exchange are not taken as a reply.
                oSerialPort.DiscardInBuffer();
                
                // Baud rate and timeouts are set on every call, including when the port is already
                // in LIN mode, because the mode check comes after them.
                oSerialPort.BaudRate = 20000;
                oSerialPort.ReadTimeout = iReadTimeout;
                oSerialPort.WriteTimeout = iWriteTimeout;

                // ActivePortMode is kept on the port, so once any user has switched it to
                // SHARED_LIN_MCD the mode switch is skipped.
                if (oSerialPort.ActivePortMode == EPortMode.SHARED_LIN_MCD)
                {
                    // if already in LIN, returning immediately        
                    return new SCommunicationError(ECommunicationError.NO_ERROR);
                }

                // The cast requires a LIN-capable wrapper; any other port throws
                // InvalidCastException, which the catch below turns into LOW_LEVEL_ERROR.
                if (((ISharedPortWrapperLIN)oSerialPort).SwitchMode(ELINType.LIN_Master).IsError)
                    return new SCommunicationError( ECommunicationError.PORT_MODE_ERROR);

                // Marked only after the switch succeeded, so a failed switch is retried on the
                // next call.
                oSerialPort.ActivePortMode = EPortMode.SHARED_LIN_MCD;
               
                #endregion

            }
            catch (Exception ex)
            {
                // Exceptions are logged as CRITICAL with the port identifier and returned as
                // LOW_LEVEL_ERROR instead of being rethrown.
                ShowAndLogDebugMessageStatic("InitSerialInterface()", EDebugLevel.CRITICAL, oSerialPort, ex);
                return new SCommunicationError(ECommunicationError.LOW_LEVEL_ERROR, ex);
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }
        #endregion

        #region Interface Implementation

        /// <summary>
        /// Releases and opens the connection to the control unit, should reinitialize all required UnknownPDPControlUnit if device status changed to online
        /// </summary>
        public override SCommunicationError Connect()
        {
            // Connect reinitialises the port, then requires the device to answer the IsAlive
            // probe; a silent device gives DEVICE_ERROR even though the port is configured.
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            // Followed sequence does exactly the same that's been done by OpenPI()
            oResult = InitSerialInterface();

            if (oResult.IsError)
            {
                return oResult;
            }

            // IsAlive also refreshes bRev17Fix and BigEndian, so after a successful Connect those
            // flags match the answering device.
            if (!IsAlive())
            {
                oResult = new SCommunicationError(ECommunicationError.DEVICE_ERROR);
            }
            return oResult;
        }

        /// <summary>
        /// Closes the connection to the control unit, releases all connections
        /// </summary>
        public override SCommunicationError Disconnect()
        {
            // Only logs; the port is neither closed nor switched out of LIN mode.
            ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Returns true if the control unit is online and might be communicated with
        /// </summary>
        public override bool IsOnline()
        {
            // Each call runs a full probe, which reinitialises the port and rewrites bRev17Fix and
            // BigEndian.
            return IsAlive();
        }

        /// <summary>
        /// Returns the version information of a CB
        /// </summary>
        public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            // Assigned first so the out parameter holds a default record on every early return
            // below.
            SVersionInfo = new StructVersionInfo(true);

            byte[] aRead_Data = new byte[3];
            // Unlike IsAlive, this sends 0xFF in both parameter bytes whatever ProductLine
            // returns; the three reply bytes come from offset 2 of the response packet.
            SCommunicationError oResult = PDPCommand(ECommandRequest.PDPVersionAndIdentification, new byte[2] { 0xFF, 0xFF }, aRead_Data.Length, out aRead_Data);

            // A failed version command is not fatal: it selects the alternate CRC and location
            // handling and leaves BigEndian as it was.
            if (oResult.IsError)
            {
                // in rev 21 we dont have this capabilities
                bRev17Fix = true;
            }
            else
            {
                bRev17Fix = false;
                // Bit 0 of the third reply byte selects big-endian decoding for the ID reads that
                // follow.
                BigEndian = (aRead_Data[2] & 0x01) == 0x01;
            }

            EProductLine oProductLine;
            EFWPlatformType oFirmwarePlatformType;
            EProductType oProductType;
            EInternalProductVariant oProductVariant;

            // Get firmware version
            string sFirmwareVersion;
            string sConfigVersion;
            string sDeviceType;

            // Get product info
            GetFirmwareInfo(out oProductLine, out oFirmwarePlatformType, out oProductType, out oProductVariant);

            // Get device identification    
            sDeviceType = GetDeviceTypeName();


            // Read version string
            sFirmwareVersion = GetVersionSimple();              // Hint: as PDPs are optional, no exception must arise with "internal fallback" and "external fallback" in mind
            // GetVersionSimple substitutes "0.0.0" when its ID read fails, so a failed read passes
            // this check and ends up as version 0.0.0.
            if (sFirmwareVersion == null || string.IsNullOrEmpty(sFirmwareVersion))
            {
                return new SCommunicationError(ECommunicationError.NO_DATA_READ);
            }

            try
            {
                // Parsed only to validate; a string like 1.2.-1, produced by GetVersionSimple when
                // the little-endian build field is at least 0x8000, throws and is returned as
                // LOW_LEVEL_ERROR.
                new System.Version(sFirmwareVersion).ToString();
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.LOW_LEVEL_ERROR, e);
            }
            // Read config version string
            sConfigVersion = GetConfigVersion();                // Hint: as PDPs are optional, no exception must arise with "internal fallback" and "external fallback" in mind
            // Same check and same "0.0.0" fallback as for the firmware version, applied to the
            // configuration version.
            if (sConfigVersion == null || string.IsNullOrEmpty(sConfigVersion))
            {
                return new SCommunicationError(ECommunicationError.NO_DATA_READ);
            }

            try
            {
                new System.Version(sConfigVersion).ToString();
            }
            catch (Exception e)
            {
                return new SCommunicationError(ECommunicationError.LOW_LEVEL_ERROR, e);
            }

            // Starts from the placeholder and overwrites the fields; everything this device cannot
            // report is set to zero versions, empty arrays or false, and the endianness follows
            // BigEndian.
            SVersionInfo = new StructVersionInfo(SVersionInfo)
            {
                FactoryConfigVersion = new System.Version(0, 0, 0, 0),
                AdaptiveConfigVersion = new System.Version(0, 0, 0, 0),
                UserCMDProtocolVersion = new System.Version(0, 0),
                BootloaderVersion = new System.Version(0,0,0,0),
                DiagVersion = new System.Version(0, 0, 0, 0),
                SendAddress = new byte[0],
                ReceiveAddress = new byte[0],
                NetworkNodeIdentification = new SNetworkNodeIdentification(),
                CANDevice = false,
                BusType = EBUSType.LIN,
                DongleSupport = false,
                ShowSecretLevel = false,
                Endianess = BigEndian ? EEndian.Big : EEndian.Little,
                DeviceClass = EDeviceClasses.PDPHandsetDevices,
                FirmwareVersion = new System.Version(sFirmwareVersion),
                SecretLevel = 0,
                ConfigVersion = new System.Version(sConfigVersion),
                DeviceName = sDeviceType,
                DisplayName = sDeviceType,
                CustomStationID = "",
                DeviceType = "Handset-Unit",
                ProductVariant = oProductVariant,
                ProductType = oProductType,
                ProductLine = oProductLine,
                FirmwarePlatformType = oFirmwarePlatformType,
                AdditionalInfo = "",
                MFChannels = 0,
                PWMChannels = 0,
                SensorEnabled = false,
                ModuleSupport = false,
                BLEFirmwareVersion = new System.Version(0,0,0,0),
                WIFIFirmwareVersion = new System.Version(0,0,0,0),
                ExternalDeviceList = new List<SExtDeviceItem>() 
            };

            // Passed by ref, so the record cached and returned below is whatever this call leaves
            // in it.
            SetDeviceDisplayName(this, ref SVersionInfo);

            // Cache VersionInfo
            ControlboxVersionInfo = SVersionInfo;

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Returns the configuration version of the pdp
        /// </summary>
        protected string GetConfigVersion()
        {
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aReadHWInfo = new byte[4];
            string sVersion = null;
            // Four bytes are read: major, minor and a 16-bit build number in the last two bytes.
            oResult = ReadID(out aReadHWInfo, ECBIDData.CONFIG_VERSION, 4);
            if (oResult.IsError)
            {
                // A fallback string is used instead of an error, so callers always get a parseable
                // version.
                sVersion = "0.0.0";
            }
            else
            {
                // Bytes 01 02 00 0A give 1.2.10 in big-endian mode; in little-endian mode
                // BitConverter reads the last two bytes in host order, which on a little-endian
                // host gives 1.2.2560.
                if (BigEndian)
                    sVersion = aReadHWInfo[0].ToString() + "." + aReadHWInfo[1].ToString() + "." + ((aReadHWInfo[2] << 8) + aReadHWInfo[3]).ToString();
                else
                    sVersion = aReadHWInfo[0].ToString() + "." + aReadHWInfo[1].ToString() + "." + BitConverter.ToInt16(aReadHWInfo, 2).ToString();

            }
            return sVersion;
        }

        /// <summary>
        /// Returns the version of the pdp software
        /// </summary>
        protected string GetVersionSimple()
        {
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aReadHWInfo = new byte[4];
            string sVersion = null;
            // Same four-byte layout and decoding as GetConfigVersion, read from the application
            // version ID.
            oResult = ReadID(out aReadHWInfo, ECBIDData.APP_VERSION, 4);
            if (oResult.IsError)
            {
                sVersion = "0.0.0";
            }
            else
            {
                if (BigEndian)
                    sVersion = aReadHWInfo[0].ToString() + "." + aReadHWInfo[1].ToString() + "." + ((aReadHWInfo[2] << 8) + aReadHWInfo[3]).ToString();
                else
                    sVersion = aReadHWInfo[0].ToString() + "." + aReadHWInfo[1].ToString() + "." + BitConverter.ToInt16(aReadHWInfo, 2).ToString();

            }
            return sVersion;
        }

        /// <summary>
        /// Reads a four-byte firmware identity and unpacks product line, platform, product type and
        /// variant from it; the outputs are set to defaults before the status check, so a failed
        /// read still leaves them defined.
        /// </summary>
        protected SCommunicationError GetFirmwareInfo(out EProductLine oProductLine, out EFWPlatformType oFirmwarePlatformType, out EProductType oProductType, out EInternalProductVariant oProductVariant)
        {
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Get 4-Byte Product identification
            byte[] aReadHWInfo = new byte[4];
            oResult = ReadID(out aReadHWInfo, ECBIDData.FIRMWARE_IDENTITY, 4);
            oProductLine = EProductLine.UNKNOWN;
            oFirmwarePlatformType = EFWPlatformType.UNKNOWN;
            oProductType = EProductType.UNKNOWN;
            oProductVariant = EInternalProductVariant.STANDARD;
            if (oResult.IsError)
            {
                return oResult;
            }
            else
            {
                if (BigEndian)
                {
                    // Reversing for big-endian devices puts the least significant byte at index 0
                    // in both modes, so the unpacking below needs no second branch.
                    Array.Reverse(aReadHWInfo);
                }

                if (aReadHWInfo.Length >= 4)
                {
                    // Return EProductLine enum
                    oProductLine = (EProductLine)(aReadHWInfo[3] & 0x0F);

                    oFirmwarePlatformType = (EFWPlatformType)(aReadHWInfo[2]);

                    // Identify product type
                    oProductType = (EProductType)((aReadHWInfo[1] << 4) + (aReadHWInfo[0] >> 4));

                    int iVariant = (aReadHWInfo[0] & 0x0F);
                    oProductVariant = (EInternalProductVariant)iVariant;
                }
            }

            return oResult;
        }

        /// <summary>
        /// Reboots the CB into bootloader mode, sets the PDP serial interface to boot mode speed
        /// </summary>
        public override SCommunicationError EnterBootloader()
        {
            // The first two parameter bytes stay zero; BootloaderCmd 0x1234 gives parameters 00 00
            // 12 34, and the call succeeds when the device answers with ACK.
            byte[] aParameters = new byte[4];

            aParameters[2] = (byte)((BootloaderCmd & 0xFF00) >> 8);
            aParameters[3] = (byte)(BootloaderCmd & 0xFF);
            return PDPCommand(ECommandRequest.GoToBootloader, aParameters);
        }

        /// <summary>
        /// Reads an ID from the control unit identified with the XCP ID code
        /// </summary>
        /// <param name="aReadData"></param>
        /// <param name="iBytesToRead"></param>
        /// <returns></returns>
        public override SCommunicationError ReadID(out byte[] aReadData, Enum lAddress, int iBytesToRead)
        {
            // Unboxing the Enum to ECBIDData throws InvalidCastException when a value of another
            // enum type is passed.
            return ReadID(out aReadData, (ECBIDData)lAddress, iBytesToRead);
        }

        /// <summary>
        /// Sends an ID read request through the ID variant of SetMTA, then collects the data with
        /// PDPUpload, which checks every packet against the CRC of that request.
        /// </summary>
        private SCommunicationError ReadID(out byte[] aReadData, ECBIDData enAddress, int iBytesToRead)
        {
            byte bRequestCRC6;
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            // Assigned before validation so the out array exists even on a PARAMETER_ERROR return;
            // PDPUpload replaces it on the normal path.
            aReadData = new byte[iBytesToRead];

            // The upper bound is Int16.MaxValue, but the ID request carries the count in a single
            // byte, so only the low eight bits reach the device.
            if (iBytesToRead > Int16.MaxValue)
            {
                return new SCommunicationError(ECommunicationError.PARAMETER_ERROR);
            }

            // The request CRC returned here must be passed unchanged to PDPUpload, which expects
            // it in every data and status packet.
            oResult = SetMTA(enAddress, iBytesToRead, 0, out bRequestCRC6);
            if (oResult.IsError) return oResult;

            oResult = PDPUpload(out aReadData, iBytesToRead, bRequestCRC6);
            if (oResult.IsError) return oResult;

            // A short upload is reported as INCOMPLETE rather than returning partial data as
            // success.
            if (oResult.AffectedDataBytesOrElements != iBytesToRead)
            {
                return new SCommunicationError(ECommunicationError.INCOMPLETE);
            }
            if (oResult.IsError)
            {
                return oResult;
            }

            // On success the result carries the number of bytes read.
            return new SCommunicationError(ECommunicationError.NO_ERROR, oResult.AffectedDataBytesOrElements);
        }

        /// <summary>
        /// Reads data from a specific location (address) in the control unit
        /// </summary>
        /// <param name="aReadData">Location where the read data are transferred to</param>
        /// <param name="iAddress">Address to read from</param>
        /// <param name="iBytesToRead">Number of bytes to read</param>
        public override SCommunicationError Read(out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            // Plain reads always target the global parameter location.
            return Read(EDataLocation.PARAMETER_GLOBAL, out aReadData, lAddress, iBytesToRead);
        }

        /// <summary>
        /// Same flow as ReadID but uses the two-packet address variant of SetMTA with the write
        /// flag cleared.
        /// </summary>
        private SCommunicationError Read(EDataLocation EDataLocation, out byte[] aReadData, long lAddress, int iBytesToRead)
        {
            byte bRequestCRC6;
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            aReadData = new byte[iBytesToRead];

            if (iBytesToRead > Int16.MaxValue)
            {
                return new SCommunicationError(ECommunicationError.PARAMETER_ERROR);
            }

            // The offset argument is only used by SetMTA for the ID location.
            oResult = SetMTA(EDataLocation, lAddress, iBytesToRead, false, out bRequestCRC6, 0);
            if (oResult.IsError) return oResult;

            oResult = PDPUpload(out aReadData, iBytesToRead, bRequestCRC6);
            if (oResult.IsError) return oResult;

            if (oResult.AffectedDataBytesOrElements != iBytesToRead)
            {
                return new SCommunicationError(ECommunicationError.INCOMPLETE);
            }
            if (oResult.IsError)
            {
                return oResult;
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR, oResult.AffectedDataBytesOrElements);
        }

        /// <summary>
        /// Writes data to a specific location in the memory (address) of the control unit
        /// </summary>
        /// <param name="aWriteData">Data to write to the specified address</param>
        /// <param name="iAddress">Address to write to</param>
        /// <param name="iBytesToWrite">Number of bytes to write</param>
        public override SCommunicationError Write(
        byte[] aWriteData,
        long lAddress,
        int iBytesToWrite)
        {
            // Plain writes always go to the global parameter location.
            return Write(EDataLocation.PARAMETER_GLOBAL, aWriteData, lAddress, iBytesToWrite);
        }

        public override SCommunicationError Write(
        EDataLocation enDataLocation,
        byte[] aWriteData,
        long lAddress,
        int iBytesToWrite)
        {
            // Only the global parameter location can be written; any other location returns
            // INVALID_ARGUMENT without bus traffic.
            if (enDataLocation == EDataLocation.PARAMETER_GLOBAL)
            {
                return
                    DownloadParameterGlobal(
                        aWriteData,
                        lAddress,
                        iBytesToWrite);
            }

            return new SCommunicationError(ECommunicationError.INVALID_ARGUMENT);
        }

        /// <summary>
        /// Each block goes through the same four steps: announce the download, set the transfer
        /// address with the write flag, send the packets, then commit; a failing step stops the
        /// block and is logged with its step name.
        /// </summary>
        private SCommunicationError DownloadParameterGlobal(
        byte[] aWriteData,
        long lAddress,
        int iBytesToWrite)
        {
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte bRequestCRC6;

            // In alternate mode the image is sent in 256-byte halves, each with its own announce
            // and commit; otherwise the whole array is sent in one block.
            if (bRev17Fix)
            {
                // At least 256 bytes must be both present and requested; otherwise nothing is sent
                // and INVALID_DATA is returned.
                if (aWriteData != null && aWriteData.Length >= 256 && iBytesToWrite >= 256)
                {
                    byte[] aWriteDataTemp = new byte[256];
                    // The first half is the first 256 bytes, written at address 0.
                    Array.Copy(aWriteData, aWriteDataTemp, 256);                    //Part 1

                    oResult = BeginParameterDownload(EParameterTypes.PARAMETER_GLOBAL);
                    if (!oResult.IsError)
                    {
                        oResult =
                            SetMTA(
                                EDataLocation.PARAMETER_GLOBAL,
                                0,
                                aWriteDataTemp.Length,
                                true,
                                out bRequestCRC6);
                        if (!oResult.IsError)
                        {
                            oResult =
                                PDPDownload(
                                    aWriteDataTemp,
                                    aWriteDataTemp.Length,
                                    bRequestCRC6);
                            if (!oResult.IsError)
                            {
                                oResult =
                                    ParameterCommit(
                                        EParameterTypes.PARAMETER_GLOBAL, false);
                                if (oResult.IsError)
                                {
                                    ShowAndLogDebugMessage("DownloadParameterGlobal: ParameterCommit (1) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                                }
                            }
                            else
                            {
                                ShowAndLogDebugMessage("DownloadParameterGlobal: PDPDownload (1) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                            }
                        }
                        else
                        {
                            ShowAndLogDebugMessage("DownloadParameterGlobal: SetMTA (1) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                        }
                    }
                    else
                    {
                        ShowAndLogDebugMessage("DownloadParameterGlobal: BeginParameterDownload (1) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                    }

                    // A failed first half returns before the second half is tried.
                    if (oResult.IsError)
                    {
                        return oResult;
                    }

                    // The second half is sent only when exactly 512 bytes are requested; for 300
                    // bytes only the first 256 are sent and the result of the first commit is
                    // returned.
                    if (
                        aWriteData != null &&
                        aWriteData.Length >= 512 &&
                        iBytesToWrite == 512)
                    {
                        aWriteDataTemp = new byte[256];
                        // Bytes 256 to 511 of the input are written at address 256.
                        Array.Copy(aWriteData, 256, aWriteDataTemp, 0, 256);  // Part 2

                        oResult = BeginParameterDownload(EParameterTypes.PARAMETER_GLOBAL);
                        if (!oResult.IsError)
                        {
                            oResult =
                                SetMTA(
                                    EDataLocation.PARAMETER_GLOBAL,
                                    256,
                                    aWriteDataTemp.Length,
                                    true,
                                    out bRequestCRC6);
                            if (!oResult.IsError)
                            {
                                oResult =
                                    PDPDownload(
                                        aWriteDataTemp,
                                        aWriteDataTemp.Length,
                                        bRequestCRC6);
                                if (!oResult.IsError)
                                {
                                    oResult =
                                        ParameterCommit(
                                            EParameterTypes.PARAMETER_GLOBAL, false);
                                    if (oResult.IsError)
                                    {
                                        ShowAndLogDebugMessage("DownloadParameterGlobal: ParameterCommit (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                                    }
                                }
                                else
                                {
                                    ShowAndLogDebugMessage("DownloadParameterGlobal: PDPDownload (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                                }
                            }
                            else
                            {
                                ShowAndLogDebugMessage("DownloadParameterGlobal: SetMTA (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                            }
                        }
                        else
                        {
                            ShowAndLogDebugMessage("DownloadParameterGlobal: BeginParameterDownload (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                        }
                    }
                }
                else
                {
                    // Null or too short input is rejected before any bus traffic.
                    oResult = new SCommunicationError(ECommunicationError.INVALID_DATA);
                    ShowAndLogDebugMessage("DownloadParameterGlobal: invalid data", EDebugLevel.ERROR);
                }
            }
            else
            {
                // The normal path sends the full array at address 0, sized by aWriteData.Length; a
                // 254-byte image becomes 64 packets of four payload bytes.
                oResult = BeginParameterDownload(EParameterTypes.PARAMETER_GLOBAL);
                if (!oResult.IsError)
                {
                    oResult =
                        SetMTA(
                            EDataLocation.PARAMETER_GLOBAL,
                            0,
                            aWriteData.Length,
                            true,
                            out bRequestCRC6);
                    if (!oResult.IsError)
                    {
                        oResult =
                            PDPDownload(
                                aWriteData,
                                aWriteData.Length,
                                bRequestCRC6);
                        if (!oResult.IsError)
                        {
                            oResult =
                                ParameterCommit(
                                    EParameterTypes.PARAMETER_GLOBAL, false);
                            if (oResult.IsError)
                            {
                                ShowAndLogDebugMessage("DownloadParameterGlobal: ParameterCommit (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                            }
                        }
                        else
                        {
                            ShowAndLogDebugMessage("DownloadParameterGlobal: PDPDownload (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                        }
                    }
                    else
                    {
                        ShowAndLogDebugMessage("DownloadParameterGlobal: SetMTA (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                    }
                }
                else
                {
                    ShowAndLogDebugMessage("DownloadParameterGlobal: BeginParameterDownload (2) returned error: " + oResult.ToString(), EDebugLevel.ERROR);
                }
            }

            // The result of the last step run is returned; a failure has already been logged at
            // its step.
            return oResult;
        }
        
        /// <summary>
        /// Requests the control unit for a specific parameter download
        /// </summary>
        /// <param name="EParameterType">Parameter type announced for download</param>
        public override SCommunicationError BeginParameterDownload(EParameterTypes EParameterType)
        {
            // Maps the parameter type to the one-byte location sent with the command;
            // ParameterCommit uses the same mapping, and the two must agree for a download to be
            // committed where it was announced.
            byte bLocationPID;

            switch (EParameterType)
            {
                case EParameterTypes.PARAMETER_GLOBAL:
                   // In alternate mode the global parameters use location 1, the same code as the
                   // adaptive parameters; otherwise they use 0.
                   if (Rev17Fix)
                    {
                        bLocationPID = 1;
                    }
                    else
                    {
                        bLocationPID = 0;
                    }
                    break;

                case EParameterTypes.PARAMETER_ADAPTIVE:
                    bLocationPID = 1;
                    break;

                case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION:
                    bLocationPID = 2;
                    break;

                default:
                    return new SCommunicationError(ECommunicationError.INVALID_ARGUMENT);
            }
            // The location byte is the only parameter, and the device must answer with ACK.
            return PDPCommand(ECommandRequest.BeginParameterDownload, new byte[] { bLocationPID });

        }

        /// <summary>
        /// Notifies the control unit that the parameter download ended
        /// </summary>
        /// <param name="EParameterType">Parameter type to commit</param>
        public override SCommunicationError ParameterCommit(EParameterTypes EParameterType, bool bAvoidS0)
        {
            // Location mapping identical to BeginParameterDownload.
            byte bLocationPID;

            switch (EParameterType)
            {
                case EParameterTypes.PARAMETER_GLOBAL:
                    if (Rev17Fix)
                    {
                        bLocationPID = 1;
                    }
                    else
                    {
                        bLocationPID = 0;
                    }
                    break;

                case EParameterTypes.PARAMETER_ADAPTIVE:
                    bLocationPID = 1;
                    break;

                case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION:
                    bLocationPID = 2;
                    break;

                default:
                    return new SCommunicationError(ECommunicationError.INVALID_ARGUMENT);
            }

            // The commit is a single command that must be acknowledged with ACK.
            return PDPCommand(ECommandRequest.CommmitParameterDownload, new byte[] { bLocationPID });

        }
        #endregion

        #region Connected Device Functions
        /// <summary>
        /// Sets the Memory Transfer Address: Indicates the target location for a data transfer.
        /// </summary>
        private SCommunicationError SetMTA(ECBIDData enAddress, int iBytesToRead, int iOffset, out byte bCRC6Request)
        {
            // Builds one ID read request: the 16-bit ID, a 16-bit offset and the byte count, all
            // high byte first, followed by a single reply packet.
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aSendData = new byte[PDPPackageSize];
            byte[] aReceiveData = new byte[PDPPackageSize];
            byte[] aCRC6Data;

            aSendData[0] = ID_READ_REQUEST;
            aSendData[1] = (byte)(((int)enAddress & 0xFF00) >>8);
            aSendData[2] = (byte)((int)enAddress & 0x00FF);
            aSendData[3] = (byte)((iOffset & 0xFF00) >> 8);
            aSendData[4] = (byte)(iOffset & 0xFF);
            aSendData[5] = (byte)(iBytesToRead);

            // In alternate mode the CRC covers the five bytes after the type byte (40 bits);
            // otherwise it covers all six bytes (48 bits).
            if (Rev17Fix)
            {
                aCRC6Data = new byte[aSendData.Length - 1];
                Array.Copy(aSendData, 1, aCRC6Data, 0, aSendData.Length - 1);
                bCRC6Request = CRC6_CDMA2000_A(aCRC6Data, aCRC6Data.Length * 8);
            }
            else
            {
                aCRC6Data = new byte[aSendData.Length];
                Array.Copy(aSendData, 0, aCRC6Data, 0, aSendData.Length);
                bCRC6Request = CRC6_CDMA2000_A(aCRC6Data, aCRC6Data.Length * 8);
            }

            // Waits for one reply packet, which is either a challenge or a status response.
            oResult = TransferData(aSendData, PDPPackageSize, out aReceiveData, PDPPackageSize);
            if (oResult.IsError) return oResult;

            // A challenge is answered through UnlockProtectedRessource; when that succeeds, the
            // request counts as accepted without a status check.
            if (aReceiveData[0] == AUTHENTIFY_RESPONSE)
            {
                oResult = UnlockProtectedRessource(aReceiveData);
                if (oResult.IsError) return oResult;
            }
            else if (aReceiveData[0] == READ_WRITE_RESPONSE)
            {
                // Only the low six bits are compared, since the CRC is six bits wide.
                if ((byte)(aReceiveData[1] & 0x3F) != bCRC6Request)
                {
                    return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
                }
                if (aReceiveData[2] != READ_WRITE_RESPONSE_OK)
                {
                    return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
                }
            }
            // A reply of any other type leaves oResult unchanged, so the request counts as
            // accepted.
            if (oResult.IsError) return oResult;

            return new SCommunicationError(ECommunicationError.NO_ERROR);

        }

        /// <summary>
        /// Sets the Memory Transfer Address: Indicates the target location for a data transfer.
        /// </summary>
        private SCommunicationError SetMTA(EDataLocation enLocation, long lAddress, int iBytesToReadWrite, bool bWrite, out byte bCRC6Request, int iOffset = 0)
        {
            // Builds the two-packet transfer address: the first packet carries the location and
            // address, the second the CRC, the direction flag, a 16-bit byte count and a zero
            // byte; the device answers only after the second.
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aSendData1 = new byte[PDPPackageSize];
            byte[] aSendData2 = new byte[PDPPackageSize];
            byte[] aReceiveData = new byte[PDPPackageSize];
            byte[] aReceiveDataTransfer;
            byte[] aCRC6Data;

            aSendData1[0] = ADDRESS_READ_WRITE_1;
            aSendData1[1] = (byte)enLocation;

            // The ID location takes a 16-bit ID and a 16-bit offset instead of a memory address.
            if (enLocation == EDataLocation.ID)
            {
                aSendData1[2] = (byte)((lAddress & 0xFF00) >> 8);
                aSendData1[3] = (byte)(lAddress & 0xFF);
                aSendData1[4] = (byte)((iOffset & 0xFF00) >> 8);
                aSendData1[5] = (byte)(iOffset & 0xFF);
            }
            else
            {

                aSendData1[2] = (byte)((lAddress & 0xFF000000) >> 32);
                aSendData1[3] = (byte)((lAddress & 0xFF0000)  >> 16);
                aSendData1[4] = (byte)((lAddress & 0xFF00)   >> 8);
                aSendData1[5] = (byte)((lAddress & 0xFF));                
            }

            // In alternate mode the CRC covers bytes 1 to 5 of the first packet only, so it is
            // final here and is both sent in the second packet and expected back.
            if (Rev17Fix)
            {
                aCRC6Data = new byte[aSendData1.Length + aSendData2.Length - 3];
                Array.Copy(aSendData1, 1, aCRC6Data, 0, aSendData1.Length - 1);
                bCRC6Request = CRC6_CDMA2000_A(aCRC6Data, (aSendData1.Length - 1) * 8);
            }
            else
            {
                // In normal mode this CRC over the whole first packet is only an intermediate
                // value placed in the second packet; it is recalculated below over eleven bytes.
                aCRC6Data = new byte[aSendData1.Length + aSendData2.Length - 1];
                Array.Copy(aSendData1, 0, aCRC6Data, 0, aSendData1.Length);
                bCRC6Request = CRC6_CDMA2000_A(aCRC6Data, aSendData1.Length * 8);
            }

            // Second message
            aSendData2[0] = ADDRESS_READ_WRITE_2;
            // The second packet carries the CRC already computed, which ties it to the first
            // packet.
            aSendData2[1] = bCRC6Request;
            aSendData2[2] = (byte)((bWrite) ? 1 : 0);
            aSendData2[3] = (byte)((iBytesToReadWrite & 0xFF00) >> 8);
            aSendData2[4] = (byte)(iBytesToReadWrite & 0xFF);
            aSendData2[5] = (byte)(0);

            // The eleven-byte buffer holds the first packet, then the type byte of the second,
            // then its bytes 2 to 5; the CRC byte itself is left out. The result over 88 bits is
            // what the reply and every data packet must carry.
            if (!Rev17Fix)
            {
                aCRC6Data[6] = aSendData2[0];
                Array.Copy(aSendData2, 2, aCRC6Data, 7, 4);
                bCRC6Request = CRC6_CDMA2000_A(aCRC6Data, aCRC6Data.Length * 8);
            }

            // The first packet is sent with no reply expected; only the second one is answered.
            oResult = TransferData(aSendData1, PDPPackageSize, out aReceiveDataTransfer, 0); //Send MTA0 without response
            oResult = TransferData(aSendData2, PDPPackageSize, out aReceiveData, PDPPackageSize);
            if (oResult.IsError) return oResult;

            if (aReceiveData[0] == AUTHENTIFY_RESPONSE)
            {
                oResult = UnlockProtectedRessource(aReceiveData);
                if (oResult.IsError) return oResult;
            }
            else if (aReceiveData[0] == READ_WRITE_RESPONSE)
            {
                // A CRC mismatch is reported here as DATA_ERROR, unlike the ID variant, which uses
                // READ_WRITE_RESPONSE_ERROR.
                if ((byte)(aReceiveData[1] & 0x3F) != bCRC6Request)
                {
                    return new SCommunicationError(ECommunicationError.DATA_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
                }
                if (aReceiveData[2] != READ_WRITE_RESPONSE_OK)
                {
                    // The error byte is logged both as an EXCPErrorPacketCode name and in hex.
                    ShowAndLogDebugMessage("Receive ReadWrite-Response with ErrorCode: " + ((EXCPErrorPacketCode)aReceiveData[2]).ToString("") + " (" + aReceiveData[2].ToString("X2") + ")", EDebugLevel.ERROR);
                    return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
                }
            }
            if (oResult.IsError) return oResult;

            return new SCommunicationError(ECommunicationError.NO_ERROR);

        }

        /// <summary>
        /// Answers an authentification challenge of a protected resource
        /// </summary>
        private SCommunicationError UnlockProtectedRessource(byte[] aAuthentifyPackage)
        {
            // The second byte must equal READ_WRITE_RESPONSE_OK; bytes 2 to 5 carry the challenge
            // high byte first, and they are reversed so that on a little-endian host 12 34 56 78
            // becomes 0x12345678.
            if (aAuthentifyPackage[1] == READ_WRITE_RESPONSE_OK)
            {
                byte[] aCRC = new byte[4];
                Array.Copy(aAuthentifyPackage, 2, aCRC, 0, 4);
                Array.Reverse(aCRC);

                UInt32 iCRC = BitConverter.ToUInt32(aCRC, 0);

                return UnlockProtectedRessource(iCRC);
            }

            return new SCommunicationError(ECommunicationError.AUTHENTIFICATION_ERROR);
        }

        /// <summary>
        /// The base class cannot answer challenges and returns NOT_SUPPORTED, so protected
        /// resources fail unless a subclass overrides this.
        /// </summary>
        protected virtual SCommunicationError UnlockProtectedRessource(UInt32 iChallenge)
        {
            return new SCommunicationError(ECommunicationError.NOT_SUPPORTED);
        }

        #region Data Transfer

        /// <summary>
        /// Upload data packages from the PDP
        /// </summary>
        private SCommunicationError PDPUpload(out byte[] aReadData, int iBytesToRead, byte bRequestCRC6)
        {
            // Polls the device once per data packet without sending anything, checks the sequence
            // tag of each packet, and then reads one closing status packet.
            byte[] aReceiveData = new byte[PDPPackageSize];
            byte bPositionId;

            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            aReadData = new byte[iBytesToRead];

            // Read the data packages
            for (int i = 0; i < Math.Ceiling((double)(iBytesToRead) / (double)(PDPPayloadSize)); i++)
            {
                // Each pass reads one packet; the count is the byte count divided by four, rounded
                // up, so 10 bytes give three packets carrying 4, 4 and 2 bytes.
                oResult = TransferData(new byte[0], 0, out aReceiveData, PDPPackageSize);
                if (oResult.IsError) break;

                // The top two bits count packets modulo 4 and the low six bits are the request
                // CRC; with CRC 0x15 the sixth packet (i = 5) must carry 0x40 + 0x15 = 0x55.
                bPositionId = (byte)(((i % 4) << 6) + bRequestCRC6);

                // A status packet arriving in place of data means the device ended the transfer
                // early; its error code is logged and returned as DATA_ERROR.
                if (aReceiveData[0] == READ_WRITE_RESPONSE)
                {
                    ShowAndLogDebugMessage("Receive ReadWrite-Response with ErrorCode: " + ((EXCPErrorPacketCode)aReceiveData[2]).ToString("") + " (" + aReceiveData[2].ToString("X2") + ")", EDebugLevel.ERROR);
                    return new SCommunicationError(ECommunicationError.DATA_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
                }
                else if (aReceiveData[0] == READ_DATA)
                {
                    if (aReceiveData[1] == bPositionId)
                    {   // Compare seq.-id
                        // The last packet copies only the bytes still missing, so aReadData is
                        // never written past its length.
                        Array.Copy(aReceiveData, 2, aReadData, i * PDPPayloadSize, (i * PDPPayloadSize + PDPPayloadSize) < iBytesToRead ? PDPPayloadSize : iBytesToRead - (i * PDPPayloadSize));
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
                    }
                }
                else
                {
                    // Packets of other types are logged and skipped; that packet's slot is used up
                    // and its bytes in aReadData stay zero.
                    ShowAndLogDebugMessage("Shouldn't receive this pdp-cmd: " + aReceiveData[0].ToString("X2"), EDebugLevel.WARNING);
                }
            }

            if (oResult.IsError) return oResult;

            // The closing status packet must carry the exact request CRC with no sequence bits and
            // an OK code.
            oResult = TransferData(new byte[0], 0, out aReceiveData, PDPPackageSize);
            if (oResult.IsError) return oResult;

            if (aReceiveData[0] != READ_WRITE_RESPONSE)
            {
                return new SCommunicationError(ECommunicationError.DATA_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
            }

            if (aReceiveData[1] != bRequestCRC6)
            {
                return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
            }
            if (aReceiveData[2] != READ_WRITE_RESPONSE_OK)
            {
                ShowAndLogDebugMessage("Receive ReadWrite-Response with ErrorCode: " + ((EXCPErrorPacketCode)aReceiveData[2]).ToString("") + " (" + aReceiveData[2].ToString("X2") + ")", EDebugLevel.ERROR);
                return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
            }

            // On success the result reports the requested length.
            return new SCommunicationError(ECommunicationError.NO_ERROR, aReadData.Length);
        }

        /// <summary>
        /// Download data packages to the PDP
        /// </summary>
        private SCommunicationError PDPDownload(byte[] aWriteData, int iBytesToWrite, byte bRequestCRC6)
        {
            // Sends every data packet without waiting for a reply, then reads one status packet
            // that must echo the request CRC with an OK code.
            byte[] aSendData = new byte[PDPPackageSize];
            byte[] aEchoData;
            byte[] aReceiveData = new byte[PDPPackageSize];
            byte bPositionId;

            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            // This uses the same packet count and round-up rule as PDPUpload. Data packets
            // are sent without waiting for a reply, and only one status frame is read after the
            // last one.
            for (int i = 0; i < Math.Ceiling((double)(iBytesToWrite) / (double)(PDPPayloadSize)); i++)
            {
                // A new buffer each pass means the unused payload bytes of the last packet go out
                // as zero; 254 bytes leave two zero bytes in packet 64.
                aSendData = new byte[PDPPackageSize];
                // Same sequence tag as in PDPUpload: packet index modulo 4 in the top two bits,
                // request CRC in the low six.
                bPositionId = (Byte)(((i % 4) << 6) + bRequestCRC6);
                aSendData[0] = WRITE_DATA;
                aSendData[1] = bPositionId;

                // Each packet takes PDPPayloadSize bytes starting at i * PDPPayloadSize.
                // The last packet takes only the bytes that remain.
                Array.Copy(aWriteData, i * PDPPayloadSize, aSendData, 2, ((i * PDPPayloadSize + PDPPayloadSize) <= iBytesToWrite ? PDPPayloadSize : iBytesToWrite - (i * PDPPayloadSize)));

                oResult = TransferData(aSendData, PDPPackageSize, out aEchoData, 0);      //Send only
                if (oResult.IsError) break;

            }
            // The status packet is read with zero bytes sent, as a pure poll.
            oResult = TransferData(new byte[0], 0, out aReceiveData, PDPPackageSize);
            if (oResult.IsError) return oResult;

            if (aReceiveData[0] != READ_WRITE_RESPONSE)
            {
                return new SCommunicationError(ECommunicationError.DATA_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
            }

            if (aReceiveData[1] != bRequestCRC6)
            {
                return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
            }
            if (aReceiveData[2] != READ_WRITE_RESPONSE_OK)
            {
                return new SCommunicationError(ECommunicationError.READ_WRITE_RESPONSE_ERROR, new SCommunicationError.SErrorSpecifier<byte[]>(aReceiveData));
            }

            // On success the result reports iBytesToWrite, not the array length.
            return new SCommunicationError(ECommunicationError.NO_ERROR, iBytesToWrite);
        }
        
        /// <summary>
        /// Searches for PDPs on the LIN bus
        /// </summary>
        /// <param name="EProductLine"></param>
        /// <param name="aSendPID"></param>
        /// <param name="aReceivePID"></param>
        /// <param name="iPDPCount"></param>
        /// <param name="oSerial"></param>
        /// <param name="oResult"></param>
        /// <returns></returns>
        protected static SCommunicationError Search4SlavesInternal(EPDPProductLine EProductLine, byte[] aSendPID, byte[] aReceivePID, out int iPDPCount, IPortWrapper oSerial, out EMultiDeviceErrors oResult)
        {
            // Static so it can run before an instance exists: it writes one identification request
            // straight to the LIN port with the given PIDs, bypassing TransferData, and counts at
            // most one matching reply.
            oResult = EMultiDeviceErrors.NONE;
            int oErr;
            byte[] receivedDatas = new byte[0];

            byte[] aSendData = new byte[LINPackageSize];
            iPDPCount = 0;

            // Needs the LIN interface for PID-based reads, collision detection and writes.
            if (!(oSerial is ISharedPortWrapperLIN))
            {
                return new SCommunicationError(ECommunicationError.PORT_NOT_SUPPORTED);
            }

            ISharedPortWrapperLIN oSerialLIN = (ISharedPortWrapperLIN)oSerial;

            // Prepare package to send
            Random oRnd = new Random();
            // Frame layout: a random byte from 0 to 254, a zero, REQUEST_CMD, the same command
            // code as PDPVersionAndIdentification, the product line and 0xFF; the last two bytes
            // stay zero.
            aSendData[0] = (byte)oRnd.Next(255);
            aSendData[1] = 0x00;
            aSendData[2] = REQUEST_CMD;
            aSendData[3] = 0x21;
            aSendData[4] = (byte)EProductLine;
            aSendData[5] = 0xFF;

            // Write command
            oErr = oSerialLIN.Write(aSendPID, aSendData, 0, LINPackageSize);
            // A negative return from the port signals a failed write.
            if (oErr < 0) return new SCommunicationError(ECommunicationError.READ_WRITE_ERROR);

            // Read frame
            oErr = oSerialLIN.Read(aReceivePID, out receivedDatas, 0, LIN_PACKAGE_SIZE);

            // Collision is checked before the read result, since two nodes answering on the same
            // PID is reported as a duplicate node address.
            if (oSerialLIN.BusCollisionDetected)
            {
                oResult = EMultiDeviceErrors.DUPLICATE_NODE_ADDRESS_ERROR;
                return new SCommunicationError(ECommunicationError.LIN_COLLISION_ERROR);
            }

            if (oErr < 0) return new SCommunicationError(ECommunicationError.READ_WRITE_ERROR);

            // Fewer than eight bytes is INCOMPLETE and carries the count received; a full frame of
            // another kind returns NO_ERROR with a count of zero.
            if (receivedDatas.Length < 8)
            {
                return new SCommunicationError(ECommunicationError.INCOMPLETE, receivedDatas.Length);
            }
            else if (receivedDatas[2] == RESPONSE_CMD && receivedDatas[3] == 0x21)
            {
                // A frame counts as a found device only when it is a command response to the
                // identification code.
                iPDPCount++;
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR, iPDPCount);
        }

        #endregion

        #region Connected Device Functions

        /// <summary>
        /// Send a PDP command (request) and read the internal pdp status (response)
        /// </summary>
        /// <param name="enCommand">Command to send</param>
        /// <returns>Contains the commands status information</returns>
        protected SCommunicationError PDPCommand(ECommandRequest enCommand)
        {
            // Convenience overloads that fill in empty parameters or no expected reply data and
            // pass on to the four-argument PDPCommand.
            byte[] aEmptyData;
            return PDPCommand(enCommand, 0, out aEmptyData);
        }

        /// <summary>
        /// Send a PDP command (request) and read the internal pdp status (response)
        /// </summary>
        /// <param name="enCommand">Command to send</param>
        /// <param name="aSubCmds">Sub commands ether to send or to receive</param>
        /// <returns>Contains the commands status information</returns>
        protected SCommunicationError PDPCommand(ECommandRequest enCommand, byte[] aSubCmds)
        {
            byte[] aEmptyData;
            return PDPCommand(enCommand, aSubCmds, 0, out aEmptyData);
        }

        /// <summary>
        /// Send a PDP command (request) and read the internal pdp status (response)
        /// </summary>
        /// <param name="enCommand">Command to send</param>
        /// <param name="iSubBytesToReceive">Count/size of subcommands to receive</param>
        /// <param name="aReceivedData">Received subcommands or commands to receive</param>
        /// <returns>Contains the commands status information</returns>
        protected SCommunicationError PDPCommand(ECommandRequest enCommand, int iSubBytesToReceive, out byte[] aReceivedData)
        {
            return PDPCommand(enCommand, new byte[0], iSubBytesToReceive, out aReceivedData);
        }

        /// <summary>
        /// Send a PDP command (request) and read the internal pdp status (response)
        /// </summary>
        /// <param name="enCommand">Command to send</param>
        /// <param name="aSubCmds">Sub commands ether to send or to receive</param>
        /// <param name="iSubBytesToReceive">Count/size of subcommands to receive</param>
        /// <param name="aReceivedData">Received subcommands or commands to receive</param>
        /// <returns>Contains the commands status information</returns>
        protected SCommunicationError PDPCommand(ECommandRequest enCommand, byte[] aSubCmds, int iSubBytesToReceive, out byte[] aReceivedData)
        {
            // Sends one request packet and checks the single reply packet against the response
            // code expected for the command.
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);

            byte[] aSendData = new byte[PDPPackageSize];
            byte[] aReceiveData = new byte[PDPPackageSize]; // 6 byte pro LIN Packet (Data 4 + 2 Header)
            aReceivedData = new byte[0];

            // At most four parameter bytes fit behind the two header bytes; unused bytes go out as
            // zero.
            if (aSubCmds.Length > (PDPPackageSize - 2)) return new SCommunicationError(ECommunicationError.PARAMETER_ERROR);

            aSendData[0] = REQUEST_CMD;
            aSendData[1] = (byte)enCommand;

            if (aSubCmds.Length > 0)
            {
                Array.Copy(aSubCmds, 0, aSendData, 2, aSubCmds.Length);
            }
            // Each command is one exchange: six bytes sent and six bytes expected back.
            oResult = TransferData(aSendData, PDPPackageSize, out aReceiveData, PDPPackageSize);
            if (oResult.IsError) return oResult;

            ECommandResponse expectedResponse;

            // The expected code is derived from the request; commands without their own response
            // code expect ACK.
            switch (enCommand)
            {                
                case ECommandRequest.IsAlive: expectedResponse = ECommandResponse.IsAlive; break;
                case ECommandRequest.BeginParameterDownload: expectedResponse = ECommandResponse.ACK; break;
                case ECommandRequest.CommmitParameterDownload: expectedResponse = ECommandResponse.ACK; break;
                case ECommandRequest.GoToBootloader: expectedResponse = ECommandResponse.ACK; break;
                case ECommandRequest.PDPVersionAndIdentification: expectedResponse = ECommandResponse.PDPVersionAndIdentification; break;
                case ECommandRequest.DUT: expectedResponse = ECommandResponse.DUT; break;
                default: expectedResponse = ECommandResponse.ACK; break;
            }

            // Only the response type and the echoed code are checked; iSubBytesToReceive must not
            // exceed four, because the data is copied from offset 2 of the six-byte reply.
            if (aReceiveData[0] == RESPONSE_CMD)
            {
                // HINT: we just peek into the subcommand for response, we dont check the commands' status response
                if (aReceiveData[1] == (byte)expectedResponse)
                {
                    if (iSubBytesToReceive > 0)
                    {
                        aReceivedData = new byte[iSubBytesToReceive];
                        Array.Copy(aReceiveData, 2, aReceivedData, 0, iSubBytesToReceive);
                    }

                    return new SCommunicationError(ECommunicationError.NO_ERROR);
                }
                else
                {
                    ShowAndLogDebugMessage("PDP command response received with sub-cmd: " + aReceiveData[1].ToString("X2") + " Excpected: " + ((byte)expectedResponse).ToString("X2"), EDebugLevel.WARNING);
                }
            }

            // Any other reply type, or a wrong code, gives DATA_ERROR with no data.
            return new SCommunicationError(ECommunicationError.DATA_ERROR);
        }

        /// <summary>
        /// Initiates a diagnostic request via dll
        /// </summary>
        /// <param name="aDataToSend">Data to send</param>
        /// <param name="iDataBytesToSend">Count/size of bytes to send</param>
        /// <param name="aDataToReceive">Data to read back</param>
        /// <param name="iDataBytesToReceive">Count/size of bytes to read back</param>
        /// <returns>Contains the status information regarding the transmission</returns>
        internal SCommunicationError TransferData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive)
        {
            // Allocated first so the out parameter is set even when the bus is not supported.
            aDataToReceive = new byte[iDataBytesToReceive];

            if (bIsLIN)
            {
                return TransferLINData(aDataToSend, iDataBytesToSend, out aDataToReceive, iDataBytesToReceive);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.BUS_NOT_SUPPORTED);
            }
        }

        /// <summary>
        /// Initiates a diagnostic request via dll
        /// </summary>
        /// <param name="aDataToSend">Data to send</param>
        /// <param name="iDataBytesToSend">Count/size of bytes to send</param>
        /// <param name="aDataToReceive">Data to read back</param>
        /// <param name="iDataBytesToReceive">Count/size of bytes to read back</param>
        /// <returns>Contains the status information regarding the transmission</returns>
        internal SCommunicationError TransferLINData(byte[] aDataToSend, int iDataBytesToSend, out byte[] aDataToReceive, int iDataBytesToReceive)
        {
            // Wraps a PDP packet in a LIN frame, writes it with the send PID and reads the reply
            // with the receive PID; sending zero bytes skips the write, which lets PDPUpload poll
            // for further packets.
            byte[] aSendData = new byte[1], aReceiveData = new byte[1];
            int iWritten = 0, iRead = 0;
            int iRetryData;
            bool bTransferError = false;

            aDataToReceive = new byte[iDataBytesToReceive];
            // The loop has no early exit on success, so each pass writes and reads again; with the
            // default of 0 it runs once.
            for (iRetryData = 0; iRetryData <= iTransferRetriesData; iRetryData++)
            {
                ShowAndLogDebugMessage("TransferData(): SEND , send " + (aDataToSend.Length - 1).ToString() + ", dump", EDebugLevel.RAW_DEVICE, aDataToSend);

                if (iDataBytesToSend != 0)  // In case of empty content to send -> do not invoke write: this prevents null in aSendData
                {
                    // Prepare package to send
                    Random oRnd = new Random();
                    // The frame is a random byte from 0 to 254, a zero and then the packet, so
                    // iDataBytesToSend may be at most six.
                    aSendData = new byte[LINPackageSize];
                    aSendData[0] = (byte)oRnd.Next(255);
                    aSendData[1] = 0x00;

                    Array.Copy(aDataToSend, 0, aSendData, 2, iDataBytesToSend);

                    // A negative count from the port means the write failed, and the read below is
                    // then skipped.
                    iWritten = oSerial.Write(SendAddressPID, aSendData, 0, LINPackageSize);
                }
                else
                {
                    iWritten = 0;
                }

                // No read is made when no reply is expected, as for the first address packet and
                // the data packets of PDPDownload.
                if (iWritten >= 0 && iDataBytesToReceive != 0)   // No need to expect data        
                {
                    iRead = oSerial.Read(ReceiveAddressPID, out aReceiveData, 0, LINPackageSize);

                    if (iRead > 0)
                    {
                        // The reply payload starts after the two LIN header bytes; six requested
                        // bytes are frame bytes 2 to 7.
                        Array.Copy(aReceiveData, 2, aDataToReceive, 0, iDataBytesToReceive);
                    }
                }

                if (iRead > 0)
                {
                    // Only a full eight-byte frame counts; iRead is then set to the payload size,
                    // which becomes the count in the result.
                    if (iRead == LINPackageSize)
                    {
                        bTransferError = false;
                        iRead = iDataBytesToReceive;

                        ShowAndLogDebugMessage("TransferData(): RECEIVE , receive " + (aReceiveData.Length - 1).ToString() + ", dump", EDebugLevel.RAW_DEVICE, aDataToReceive);
                    }
                    else
                    {
                        bTransferError = true;
                        ShowAndLogDebugMessage("TransferData(): Invalid data request", EDebugLevel.ERROR);
                    }
                }
                else
                {
                    // When nothing was read, the error flag keeps its earlier value and
                    // aDataToReceive stays zero-filled.
                    ShowAndLogDebugMessage("TransferData(): Transfer without return data to read", EDebugLevel.VERBOSE);
                }

                ShowAndLogDebugMessage("TransferData(): Retry " + (iRetryData + 1).ToString(), EDebugLevel.VERBOSE);
            }

            // Only an incomplete frame is reported as DATA_ERROR_NO_RESPONSE; otherwise the result
            // carries iRead.
            if (bTransferError)
            {
                return new SCommunicationError(ECommunicationError.DATA_ERROR_NO_RESPONSE);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR, iRead);
            }
        }



        /// <summary>
        /// Calculates the 6-Bit CRC sum of a data array
        /// </summary>
        /// <param name="aCRCArray">Array to calculate the sum from</param>
        /// <param name="iBits">Array size in bits</param>
        /// <returns>Returns the CRC sum</returns>
        private static byte CRC6_CDMA2000_A(byte[] aCRCArray, int iBits)
        {
            // Bitwise CRC over iBits bits: the register starts at 0xFC, a new data byte is XORed
            // in every eighth step, and on each step it shifts left, XORing 0x9C when the top bit
            // was set; iBits must not exceed eight times the array length.
            byte bStageCounter = 0, bDataCounter = 0, bVal = 0xFC;

            while (iBits > 0)
            {
                if (bStageCounter == 0)
                {
                    bStageCounter = 7;
                    bVal ^= aCRCArray[bDataCounter];
                    bDataCounter++;
                }
                else
                {
                    bStageCounter--;
                }

                if ((bVal & 0x80) != 0)
                    bVal = (byte)((bVal << 1) ^ 0x9C);
                else
                    bVal = (byte)(bVal << 1);

                iBits--;
            }
            // The six result bits are register bits 7 to 2, giving 0 to 63, which fits the low six
            // bits of the sequence tags.
            return (byte)((bVal >> 2) & 0x3F);
        }
        #endregion

        /// <summary>
        /// Pings the PDP
        /// </summary>
        /// <returns></returns>
        public override bool IsAlive()
        {
            // Probes the device with the version and identification command and falls back to the
            // plain IsAlive command; as a side effect it sets bRev17Fix and, on the first path,
            // BigEndian.
            SCommunicationError oResult = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] aRead_Data = new byte[3];

            // Prepare CB for return to normal serial speed
            try
            {
                // Only exceptions are caught here; an error status returned by InitSerialInterface
                // does not stop the probe.
                InitSerialInterface();
            }
            catch (Exception ex)
            {
                ShowAndLogDebugMessage("IsAlive()", EDebugLevel.CRITICAL, ex);
                return false;
            }

            // Saved and restored in the finally block, so the probe makes a single attempt while
            // the caller's retry setting survives any return or exception.
            int iOldTransferRetriesData = iTransferRetriesData;
            try
            {
                iTransferRetriesData = TRANSFER_RETRIES_DATA;

                // Sets the LIN port's communication timeout before probing; the finally block
                // restores only the retry count.
                if (oSerial is ISharedPortWrapperLIN)
                    ((ISharedPortWrapperLIN)oSerial).SetCommunicationTimeout(25);

                // The first parameter byte carries ProductLine, which subclasses can override to
                // address their own product line.
                oResult = PDPCommand(ECommandRequest.PDPVersionAndIdentification, new byte[2] { (byte)ProductLine, 0xFF }, aRead_Data.Length, out aRead_Data);

                // A failed version command marks the alternate mode, and the plain IsAlive command
                // then decides whether the device counts as present.
                if (oResult.IsError)
                {
                    // in PDP rev21 we dont have this capabilities
                    bRev17Fix = true;
                    oResult = PDPCommand(ECommandRequest.IsAlive);
                    if (oResult.IsError) return false;
                }
                else
                {
                    bRev17Fix = false;
                    // The same bit as in GetVersion selects big-endian decoding.
                    BigEndian = (aRead_Data[2] & 0x01) == 0x01;
                }

                return true;
            }
            finally
            {
                iTransferRetriesData = iOldTransferRetriesData;
            }
        }
        #endregion
    }
}
