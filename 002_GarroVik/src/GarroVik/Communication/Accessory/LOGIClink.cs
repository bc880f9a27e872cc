/*
 * Drives a LOGIClink unit behind the ControlBox, IBootloader and IDevice contracts by forwarding
 * calls to the object returned by LOGIClinkAPI.GetInstance and reading version and address data
 * from the LOGIClink_PortWrapper held in oSerial. Connect prepares the link: it checks the port
 * type, opens the port if needed, connects on a worker thread and then probes the uptime.
 * Parameter reads, writes, unsets and layer clears map the caller's layer or parameter type onto
 * an API access level, can reload parameters from the device first, and record the outcome in
 * ErrorPacketInfo. Slow API calls run on background threads while the caller keeps calling
 * Communication.GUIUpdate.
 */
using GarroVik.Communication.Base.BL.DataTypes;
using GarroVik.Communication.Base.CB;
using GarroVik.Communication.Base.CB.DataTypes;
using GarroVik.Communication.Base.DataTypes;
using GarroVik.Communication.Base.DataTypes.Debug;
using GarroVik.Communication.Utilities;
using GarroVik.Communication.Wrapper.Interfaces;
using GarroVik.Communication.Wrapper.LogicLink;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using GarroVik.Communication.Base;
using GarroVik.Communication.Base.BL;
using GarroVik.FlashTool.DataTypes;

namespace GarroVik.Communication.Accessory
{
    /// <summary>
    /// All device calls go through the static LOGIClinkDevice property, and the key is kept in the
    /// static ControlBox.ConnectEncr, so constructing a second instance replaces the key for both;
    /// per-instance state is the port wrapper, ErrorPacketInfo, BootloaderVersionInfo, the last
    /// progress percentage and the two update delegates.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Always)]
    public class LOGIClink : ControlBox, IBootloader, IDevice
    {
        /// <summary>
        /// Source label passed with every log line this class writes; it is static rather than
        /// const, but nothing here changes it.
        /// </summary>
        private static string C_DEBUG_NAME = "LOGICLINK";

        /// <summary>
        /// Name handed to the base constructor by both public constructors.
        /// </summary>
        internal const string C_CONTROLBOX_IDENTIFIER = "LOGIClink";

        /// <summary>
        /// Device and class identifiers that match what the public constructors pass to the base
        /// class, although those constructors use the enum members directly.
        /// </summary>
        internal const EDevice C_CONTROLBOX_ENUM = EDevice.LOGIClink;
        internal const EDeviceClasses C_DEVICECLASS_TYPE = EDeviceClasses.LOGIClink;

        /// <summary>
        /// Sixteen bytes serve two checks: the production serial buffer size, and the exact key
        /// length ConnectLOGIClink requires before it tries an encrypted connect; a key of any
        /// other length falls back to the plain connect.
        /// </summary>
        private const int C_PRODUCTION_DATA_LENGTH = 16;

        /// <summary>
        /// Instance entry point for logging: it adds the port from Serial so the line names the
        /// device, and forwards the caller attributes explicitly so the recorded file, member and
        /// line are those of the original caller rather than of this helper.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, System.Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            LOGIClink.ShowAndLogDebugMessageStatic(s, iDebugLevel, Serial, e, filePath, memberName, callingLineNum); // always use static function instead of on objects
        }
        /// <summary>
        /// Wraps the already built text in a Lazy so the string and Lazy overloads share one path
        /// into the shared logger.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(string s, EDebugLevel iDebugLevel, IPortIdentifier port, System.Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            LOGIClink.ShowAndLogDebugMessageStatic(new Lazy<string>(() => s), iDebugLevel, port, e, filePath, memberName, callingLineNum); // always use static function instead of on objects
        }
        /// <summary>
        /// Last hop to the shared logger; the debug name and thread ID are wrapped in Lazy so
        /// GetThreadID runs only if the logger reads the value.
        /// </summary>
        private static void ShowAndLogDebugMessageStatic(Lazy<string> s, EDebugLevel iDebugLevel, IPortIdentifier port, System.Exception e = null, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            GarroVik.Communication.Communication.ShowAndLogDebugMessage(
                new Lazy<string>(() => C_DEBUG_NAME), 
                new Lazy<string>(() => GarroVik.Communication.Communication.GetThreadID()),
                s, iDebugLevel, port, e, filePath, memberName, callingLineNum); // always use static function instead of on objects
        }
        /// <summary>
        /// Appends a hex dump in BitConverter format, so {0x0A, 0xFF} logs as "text : 0A-FF", while
        /// null or zero-length input logs "text : null|empty"; the whole string is built only when
        /// the Lazy value is read, and no exception is passed on.
        /// </summary>
        private void ShowAndLogDebugMessage(string s, EDebugLevel iDebugLevel, byte[] data, [CallerFilePath] string filePath = "", [CallerMemberName] string memberName = "", [CallerLineNumber] int callingLineNum = -1)
        {
            ShowAndLogDebugMessageStatic(
                new Lazy<string>(() => s + " : "  + ((data != null && data.Length > 0) ? BitConverter.ToString(data) : "null|empty")), iDebugLevel,
                Serial, filePath: filePath, memberName: memberName, callingLineNum: callingLineNum);
        }

        #region Get
        /// <summary>
        /// Timeouts for Firmwareflash
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN = 5000;
        /// <summary>
        /// Timeout maximum
        /// </summary>
        public const int C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX = 7000;

        /// <summary>
        /// Min. overall timeout after FW flash
        /// </summary>
        public override int ReconnectAfterFirmwareFlashTimeoutMin
        {
            // Fixed value taken from the constant above, independent of the device or its state.
            get { return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN; }
        }

        /// <summary>
        /// Max. overall timeout after FW flash
        /// </summary>
        public override int ReconnectAfterFirmwareFlashTimeoutMax
        {
            get { return C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MAX; }
        }

        /// <summary>
        /// Reset to an empty packet at the start of every read, write, unset, layer clear and
        /// commit, then, on paths that get an answer from the API, replaced with a packet carrying
        /// the API status and its description.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Always)]
        public SPacketInfo ErrorPacketInfo { get; protected set; }

        #endregion

        #region Constructor

        /// <summary>
        /// The protected constructor has already copied Communication.oConnectEncr into the static
        /// ConnectEncr, and this body assigns the same source again, so ConnectEncr holds whatever
        /// that field held at construction.
        /// </summary>
        public LOGIClink(IPortWrapper oSerialInterfaceInstance) : this(oSerialInterfaceInstance,
            EDeviceClasses.LOGIClink, EDevice.LOGIClink, C_CONTROLBOX_IDENTIFIER)
        {
            ControlBox.ConnectEncr = Communication.oConnectEncr;
        }

        /// <summary>
        /// The protected constructor's assignment from Communication.oConnectEncr runs first and is
        /// then overwritten by oEncr; because ConnectEncr is static, the new value applies to every
        /// instance from here on.
        /// </summary>
        public LOGIClink(IPortWrapper oSerialInterfaceInstance, byte[] oEncr) : this(oSerialInterfaceInstance,
            EDeviceClasses.LOGIClink, EDevice.LOGIClink, C_CONTROLBOX_IDENTIFIER)
        {
            ControlBox.ConnectEncr = oEncr;
        }

        /// <summary>
        /// Both address arrays start empty rather than null, so readers need no null check.
        /// </summary>
        public byte[] SendAddressPPPMulticast { get; set; } = new byte[0];

        public byte[] ReceiveAddressPPPMulticast { get; set; } = new byte[0];

        public int MaxDataSize { get; set; } = 255;
        /// <summary>
        /// Starts as default-built info and is replaced each time GetVersion(out Version) runs,
        /// even when that call throws, because the assignment sits in a finally block.
        /// </summary>
        public StructBootloaderInfo BootloaderVersionInfo { get; set; } = new StructBootloaderInfo(true);

        /// <summary>
        /// Stores the port wrapper without checking its type; InitSerialInterface does that check
        /// later, and the LOGIClinkPortWrapper cast throws InvalidCastException for any other
        /// wrapper type.
        /// </summary>
        protected LOGIClink(IPortWrapper oSerialInterfaceInstance, EDeviceClasses oDeviceClass, EDevice oCBType, string sCBName)
            : base(oDeviceClass, oCBType, sCBName)
        {
            this.oSerial = oSerialInterfaceInstance;
            ControlBox.ConnectEncr = Communication.oConnectEncr;
        }

        /// <summary>
        /// Same as the overload above, but assigns the caller's key to the static ConnectEncr and
        /// so replaces any key an earlier instance set.
        /// </summary>
        protected LOGIClink(IPortWrapper oSerialInterfaceInstance, EDeviceClasses oDeviceClass, EDevice oCBType,
            string sCBName, byte[] oEncr) : base(oDeviceClass, oCBType, sCBName)
        {
            this.oSerial = oSerialInterfaceInstance;
            ControlBox.ConnectEncr = oEncr;
        }

        #endregion

        #region GetSupportedDevices

        /// <summary>
        /// Gets a list with all supported devices.
        /// </summary>
        public static List<SDeviceClassification> SupportedDevices
        {
            // Builds a fresh one-element list on every read, so callers may change it without
            // affecting later reads; the single entry classifies the unit as an office-line device
            // with no defined internal product type.
            get
            {
                return new List<SDeviceClassification>
                {
                    new SDeviceClassification(
                        EDeviceClasses.LOGIClink,
                        EInternalProductType.NotDefined,
                        EDevice.LOGIClink,
                        EProductLine.OFFICE,
                        EFWPlatformType.OFFICE_PLATFORM,
                        false)
                };
            }
        }

        #endregion

        #region Supported Bootloader
        /// <summary>
        /// Returns the supported bootloader
        /// </summary>
        public override EBootloaderClasses SupportedBootloader
        {
            // Forwards to the static property so the bootloader class can also be learned without
            // constructing a device.
            get { return SupportedBootloaderStatic; }
        }

        /// <summary>
        /// Returns the supported bootloader: LOGIClink API flasher
        /// </summary>
        public static EBootloaderClasses SupportedBootloaderStatic
        {
            get
            {
                return EBootloaderClasses.LOGICLINK_API_FLASHER;
            }
        }

        #endregion

        #region Port/Wrapper

        /// <summary>
        /// Hard cast of the port given to the constructor; it throws InvalidCastException for any
        /// other wrapper type, which is why Connect runs InitSerialInterface before touching this
        /// property.
        /// </summary>
        protected LOGIClink_PortWrapper LOGIClinkPortWrapper
        {
            get { return (LOGIClink_PortWrapper) this.oSerial; }
        }

        /// <summary>
        /// Every API call in this class goes through this static property, so instances do not get
        /// an API object of their own.
        /// </summary>
        protected static LOGIClinkAPI LOGIClinkDevice
        {
            get { return LOGIClinkAPI.GetInstance; }
        }

        #endregion

        #region InitSerialInterface

        /// <summary>
        /// Initializes the serial interface for communication.
        /// </summary>
        /// <returns>Communication error.</returns>
        public override SCommunicationError InitSerialInterface()
        {
            // Rejects any port that is not a LOGIClink_PortWrapper with ERROR_PORT_NOT_SUPPORTED
            // before anything is discarded; exceptions from the discard calls or the subclass hook
            // are logged as critical and returned as ERROR_UNKNOWN instead of being thrown.
            try
            {
                if (!(this.oSerial is LOGIClink_PortWrapper port))
                {
                    return new SCommunicationError(ECommunicationError.ERROR_PORT_NOT_SUPPORTED);
                }

                // Clear all data in the serial buffers
                this.oSerial.DiscardOutBuffer();
                // Both buffers are emptied before the subclass hook runs, so a derived
                // InitSerialInterfaceInternal starts with no stale bytes.
                this.oSerial.DiscardInBuffer();

                return InitSerialInterfaceInternal();
            }
            catch (System.Exception e)
            {
                ShowAndLogDebugMessage("InitSerialInterface()", 
                    EDebugLevel.CRITICAL,
                    e);
                return new SCommunicationError(ECommunicationError.ERROR_UNKNOWN, e);
            }
        }

        /// <summary>
        /// Hook for derived classes; this version does nothing and reports success.
        /// </summary>
        protected virtual SCommunicationError InitSerialInterfaceInternal()
        {
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }


        #endregion

        #region Connect/Disconnect/IsAlive

        /// <summary>
        /// Order matters: the port type check must pass before the LOGIClinkPortWrapper cast below,
        /// the connect must succeed before the uptime probe, and parameters are loaded only once
        /// the probe has answered.
        /// </summary>
        public override SCommunicationError Connect()
        {
            var cerror = new SCommunicationError(ECommunicationError.NO_ERROR);
            this.ShowAndLogDebugMessage("Connect()", EDebugLevel.INFORMATION);

            cerror = this.InitSerialInterface();

            if (cerror.IsError)
            {
                return cerror;
            }

            bool firstResult;
            try
            {
                // The port is opened only when it is closed and no interface has been found.
                if (!this.LOGIClinkPortWrapper.InterfaceFound && !this.LOGIClinkPortWrapper.IsOpen)
                {
                    this.LOGIClinkPortWrapper.Open();
                }
                // Runs ConnectLOGIClink on a worker thread while this thread keeps the GUI
                // updating; any error it returns, such as ERROR_COM_FAILED when no interface was
                // found, is passed back unchanged.
                cerror = this.ConnectLOGIClinkThreading();
                if (cerror.IsError)
                {
                    return cerror;
                }

                // A successful connect status is not enough on its own: an uptime request must
                // also succeed, otherwise ERROR_DEVICE_NOT_FOUND is returned after the try block.
                firstResult = this.IsAlive();
            }
            catch (System.Exception e)
            {
                this.ShowAndLogDebugMessage("Connect()", EDebugLevel.CRITICAL, e);
                return new SCommunicationError(ECommunicationError.ERROR_UNKNOWN, e);
            }

            if (!firstResult)
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_NOT_FOUND);
            }

            // Loads the device parameters into the API once the link is confirmed; its status is
            // not checked, so Connect reports the result of the connect step.
            LOGIClinkDevice.LoadParametersFromLLEx();
            return cerror;
        }



        private SCommunicationError ConnectLOGIClink()
        {   
            LOGIClinkAPINet.ll_status_t status = LOGIClinkAPINet.ll_status_t.Ok;
            this.ShowAndLogDebugMessage("ConnectLOGIClink()", EDebugLevel.INFORMATION);

            // Needs an interface the port wrapper has already found; without one, nothing is sent
            // and ERROR_COM_FAILED is returned.
            if (this.LOGIClinkPortWrapper.InterfaceFound)
            {
                // Takes the encrypted connect only when ControlBox.oConnectEncr is a byte array of
                // exactly C_PRODUCTION_DATA_LENGTH (16) bytes; a null value or one of 15 or 17
                // bytes uses the plain connect to the same interface and address.
                if(GarroVik.Communication.Base.CB.ControlBox.oConnectEncr != null && GarroVik.Communication.Base.CB.ControlBox.oConnectEncr.GetType() == typeof(Byte[]) && GarroVik.Communication.Base.CB.ControlBox.oConnectEncr.Length == C_PRODUCTION_DATA_LENGTH)
                {
                    status = LOGIClinkDevice.Connect_Encrypted(this.LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Inferface, this.LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Address, GarroVik.Communication.Base.CB.ControlBox.oConnectEncr);
                }
                else
                {
                    status = LOGIClinkDevice.Connect(this.LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Inferface, this.LOGIClinkPortWrapper.LOGIClinkDeviceAddress.LL_Address);
                }

                // A device that reports it is already connected is treated the same as Ok.
                if ((status != LOGIClinkAPINet.ll_status_t.Ok) && (status != LOGIClinkAPINet.ll_status_t.ComDeviceAlreadyConnected))
                {
                    if (status == LOGIClinkAPINet.ll_status_t.ComNotOperational) // May be address changed - automatically rescan!
                    {
                        // This attempt still fails after the rescan, with
                        // ERROR_DEVICE_MULTIPLE_DEVICES, and every other failure status maps to
                        // ERROR_DEVICE_CONNECTION_FAILED.
                        LOGIClinkPortWrapper.ScanNew();
                        return new SCommunicationError(ECommunicationError.ERROR_DEVICE_MULTIPLE_DEVICES);
                    }

                    return new SCommunicationError(ECommunicationError.ERROR_DEVICE_CONNECTION_FAILED);
                }
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_COM_FAILED);
            }

            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// The calling thread polls a flag every 25 ms and calls Communication.GUIUpdate between
        /// polls instead of blocking, then joins the worker, so iRetVal is read only after the
        /// thread has ended.
        /// </summary>
        private SCommunicationError ConnectLOGIClinkThreading()
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.NO_ERROR);
            bool bConnectFinished = false;
            Thread thrLOGIClinkConnect = new Thread(() =>
            {
                iRetVal = ConnectLOGIClink();
                bConnectFinished = true;
            });
            // Marked as background so a connect that never returns does not keep the process alive
            // on exit.
            thrLOGIClinkConnect.IsBackground = true;
            thrLOGIClinkConnect.Start();
            while (bConnectFinished == false)
            {
                Communication.GUIUpdate();
                Thread.Sleep(25);
            }
            thrLOGIClinkConnect.Join();
            return iRetVal;
        }


        /// <summary>
        /// Disconnects the communication to the device.
        /// </summary>
        /// <returns>Communication error.</returns>
        public override SCommunicationError Disconnect()
        {
            this.ShowAndLogDebugMessage("Disconnect()", EDebugLevel.INFORMATION);

            // Any exception from the API disconnect is swallowed, so Disconnect always reports
            // NO_ERROR; FlashFirmwareThreading calls it after every flash.
            try
            {
                LOGIClinkDevice.Disconnect();
            }
            catch (Exception) { }
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Checks whether the device answers an uptime request.
        /// </summary>
        public override bool IsAlive()
        {
            // The uptime value is read back but not used, so only the returned status matters
            // here.
            uint loopme = 0;

            // Any status other than Ok makes the device count as not alive; IsOnline uses the same
            // test.
            return LOGIClinkDevice.GetUptime(out loopme) == LOGIClinkAPINet.ll_status_t.Ok;
        }

        public override bool IsOnline()
        {
            return IsAlive();
        }

        #endregion

        #region Version

        public override SCommunicationError GetVersion(out StructVersionInfo SVersionInfo)
        {
            string sBLEVersion;
            string sWIFIVersion;
            EProductLine Productline = EProductLine.UNKNOWN;
            EFWPlatformType PlatformTyp = EFWPlatformType.UNKNOWN;
            EInternalProductVariant iProductVariant = EInternalProductVariant.STANDARD;
            string sDeviceType = this.GetDeviceTypeName();
            string sLOGIClinkVersion = this.LOGIClinkPortWrapper.GetLOGIClinkVersion.ToString();
            sBLEVersion = this.LOGIClinkPortWrapper.GetBLEVersion.ToString();
            sWIFIVersion = this.LOGIClinkPortWrapper.GetWIFIVersion.ToString();

            iProductVariant = this.LOGIClinkPortWrapper.GetProductVariant;
            Productline = EProductLine.OFFICE; // From beginning on oOffice or oCompact with oOffice Setting
            PlatformTyp = EFWPlatformType.OFFICE_PLATFORM; // From beginning on oOffice or oCompact with oOffice Setting
            string sDeviceName = sDeviceType;
            // new Version(string) throws for text that is not two to four dot-separated numbers,
            // and nothing in this method catches it, so a malformed version from the wrapper,
            // including the BLE and WIFI versions below, reaches the caller as an exception.
            var sFWVersion = new Version(sLOGIClinkVersion);

            // Picks the display suffix from the product variant: for a device type name X,
            // STANDARD gives "X-Pers", COMPACT_ECO gives "X-Corp", and any other variant leaves X
            // unchanged.
            if (iProductVariant == EInternalProductVariant.STANDARD)
            {
                sDeviceName = sDeviceType + "-Pers";
            }
            else if (iProductVariant == EInternalProductVariant.COMPACT_ECO)
            {
                sDeviceName = sDeviceType + "-Corp";
            }
            else
            {
                sDeviceName = sDeviceType;
            }

            SVersionInfo = new StructVersionInfo(true)
            {
                FactoryConfigVersion = new Version(0, 0, 0, 0),  //No Access to factory config
                AdaptiveConfigVersion = new Version(0, 0, 0, 0),
                UserCMDProtocolVersion = new Version(0, 0),
                BootloaderVersion = new Version(0, 0, 0, 0),
                DiagVersion = new Version(0, 0, 0, 0),
                SendAddress = Array.Empty<byte>(),
                ReceiveAddress = Array.Empty<byte>(),
                NetworkNodeIdentification = new SNetworkNodeIdentification(),
                CANDevice = false,
                BusType = EBUSType.LL,
                DongleSupport = false,
                ShowSecretLevel = true,
                DeviceClass = EDeviceClasses.LOGIClink,
                FirmwareVersion = sFWVersion,
                SecretLevel = sFWVersion.Revision == 0 ? 0 : sFWVersion.Revision,
                ConfigVersion = new Version(sFWVersion.Major, sFWVersion.Minor, 0),
                DeviceName = sDeviceType,
                DisplayName = sDeviceName,
                CustomStationID = "",
                DeviceType = "LOGIClink-Unit",
                ProductVariant = iProductVariant,
                ProductLine = Productline,
                FirmwarePlatformType = PlatformTyp,
                Endianess = EEndian.LittleEndian,
                SingleParameterParameterization = ESingleParameterParameterizations.NATIVE,
                AdditionalInfo = "",
                ModuleSupport = true,
                BLEFirmwareVersion = new Version(sBLEVersion),
                WIFIFirmwareVersion = new Version(sWIFIVersion),
                ExternalDeviceList = new List<SExtDeviceItem>()
            };
            // Keeps a copy in ControlboxVersionInfo in addition to the out parameter.
            this.ControlboxVersionInfo = SVersionInfo;
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Static, so it can inspect a firmware file before any LOGIClink instance exists.
        /// </summary>
        public static SCommunicationError GetFWFileInfo(string sFlashFilePath, out EInterface deviceType, out uint iVersion, out byte localChanges, out byte minHWRev, out byte maxHWRev, out Version appVersion)
        {
            LOGIClinkAPINet.ll_status_t status = LOGIClinkAPINet.ll_status_t.Ok;
            LOGIClinkAPINet.ll_fw_file_info_t LLfirmwareFileInfo = new LOGIClinkAPINet.ll_fw_file_info_t();

            status = GarroVik.Communication.Wrapper.LogicLink.LOGIClinkAPI.GetInstance.GetFWFileInfo(sFlashFilePath, out LLfirmwareFileInfo);

            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                iVersion = LLfirmwareFileInfo.internalVersion;
                localChanges = LLfirmwareFileInfo.localChanges;
                minHWRev = LLfirmwareFileInfo.minHwRev;
                maxHWRev = LLfirmwareFileInfo.maxHwRev;
                appVersion = new Version(LLfirmwareFileInfo.app_ver_major, LLfirmwareFileInfo.app_ver_minor, LLfirmwareFileInfo.app_patch_level);
                // The raw device number is cast without a range check, so a value outside the
                // listed members becomes an unnamed EInterface value rather than an error.
                deviceType = (EInterface)LLfirmwareFileInfo.deviceToFlash;
            }
            else
            {
                // On failure every numeric output is zero and deviceType is LOGIClink_Core, which
                // is also a valid result, so callers must check the returned error before trusting
                // deviceType.
                iVersion = 0;
                localChanges = 0;
                minHWRev = 0;
                maxHWRev = 0;
                appVersion = new Version(0, 0, 0);
                deviceType = EInterface.LOGIClink_Core;
            }


            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                // Non-Ok statuses become ERROR_DEVICE_SPECIFIC with the raw API status attached,
                // the same mapping used throughout this class.
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }
        }

        /// <summary>
        /// Asks the API for the text of a status; this text fills ErrorPacketInfo and the debug
        /// messages.
        /// </summary>
        public string GetErrorDescription(LOGIClinkAPINet.ll_status_t statuscode)
        {

            return LOGIClinkDevice.GetErrorDescription(statuscode);
        }
        #endregion

        #region ClearLayers/Read/Write
        /// <summary>
        /// Clears parameter messages for different layers.
        /// </summary>
        /// <param name="EParameterLayer">Parameter Layer</param>
        /// <returns>Communication error.</returns>
        public SCommunicationError ClearLayers(EParameterLayers EParameterLayer)
        {
            // Uses bAllLayerAbove true and bClearActiveLayer false: for PRODUCTION_PARAMETER the
            // runtime and system layers are cleared but the production layer is left alone, and
            // for RUNTIME_PARAMETER only the parameter reload happens.
            return ClearLayers(EParameterLayer, true, false);
        }

        /// <summary>
        /// Clears parameter messages for different layers.
        /// </summary>
        /// <param name="EParameterLayer">The target LOGIClink Parameter Layer of parameters to be cleared</param>
        /// <param name="bAllLayerAbove">Are the LOGIClink Parameter Layers above also to be cleared</param>
        /// <param name="bClearActiveLayer">Are active LOGIClink Parameter Layers to be cleared, otherwise they will be discarded (invalidated)</param>
        /// <returns>Communication error.</returns>
        public SCommunicationError ClearLayers(EParameterLayers EParameterLayer, bool bAllLayerAbove, bool bClearActiveLayer)
        {
            LOGIClinkAPINet.ll_status_t status;

            status = LOGIClinkAPINet.ll_status_t.Ok;

            // Passes on ClearLayersInternal's status; anything but Ok, including ComCanNotSend for
            // an unsupported layer, becomes ERROR_DEVICE_SPECIFIC.
            status = ClearLayersInternal(EParameterLayer, bAllLayerAbove, bClearActiveLayer);
            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }
        }

        /// <summary>
        /// Clears layers by recursion: PRODUCTION_PARAMETER calls into SYSTEM_PARAMETER, which
        /// calls into RUNTIME_PARAMETER, so runtime is cleared first, then system, then production.
        /// Each layer is invalidated and then stored, and a failing status skips all remaining
        /// steps.
        /// </summary>
        private LOGIClinkAPINet.ll_status_t ClearLayersInternal(LOGIClink.EParameterLayers EParameterLayer, bool bAllLayerAbove, bool bClearActiveLayer, bool bFirstAccess = true)
        {
            LOGIClinkAPINet.ll_status_t status;

            status = LOGIClinkAPINet.ll_status_t.Ok;
            this.ErrorPacketInfo = new SPacketInfo(this.DeviceClassType); //Resets Error Packet
            // Only the outermost call reloads parameters; recursive calls pass false, so the
            // device is read once per clear rather than once per layer.
            if (bFirstAccess)
            {
                status = LOGIClinkDevice.LoadParametersFromLLEx(); // Loads all parameters from LOGIClink layer
            }

            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                switch (EParameterLayer)
                {
                    case LOGIClink.EParameterLayers.SYSTEM_PARAMETER:
                        if (bAllLayerAbove == true)
                        {
                            // Layers above are always cleared with bClearActiveLayer true,
                            // whatever the caller passed, and without a reload.
                            status = ClearLayersInternal(LOGIClink.EParameterLayers.RUNTIME_PARAMETER, true, true, false);
                        }

                        if ((status == LOGIClinkAPINet.ll_status_t.Ok) && (bClearActiveLayer == true))
                        {
                            // Clear storage layer ll_parameter_access_level_t.OemRWE
                            status = LOGIClinkDevice.InvalidateParametersOnLayer(LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE); // removes all stored "!!!ONLY OEM" parameters from volatile settings                            
                            // The store runs only after a successful invalidate; otherwise the
                            // invalidate status is what the caller gets.
                            if (status == LOGIClinkAPINet.ll_status_t.Ok)
                            {
                                status = LOGIClinkDevice.StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE);
                            }
                        }
                        break;
                    case LOGIClink.EParameterLayers.PRODUCTION_PARAMETER:

                        if (bAllLayerAbove == true)
                        {
                            // With bAllLayerAbove, the system clear, and through it the runtime
                            // clear, must finish with Ok before the production layer is touched.
                            status = ClearLayersInternal(LOGIClink.EParameterLayers.SYSTEM_PARAMETER, true, true, false);
                        }

                        if ((status == LOGIClinkAPINet.ll_status_t.Ok) && (bClearActiveLayer == true))
                        {
                            // Clear storage layer ll_parameter_access_level_t.ProductProtected
                            status = LOGIClinkDevice.InvalidateParametersOnLayer(LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected); // removes all stored production parameters from volatile settings                         
                            if (status == LOGIClinkAPINet.ll_status_t.Ok)
                            {
                                status = LOGIClinkDevice.StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected);
                            }
                        }
                        break;
                    default:
                        // EParameterLayers is a flags enum, but the switch matches exact values,
                        // so a combination such as SYSTEM_PARAMETER | RUNTIME_PARAMETER, as well
                        // as UNKNOWN, HARDCODED_PARAMETER and RUNTIME_ACL, lands here and is
                        // refused.
                        if (EParameterLayer == LOGIClink.EParameterLayers.RUNTIME_PARAMETER)
                        {
                            // Clear storage layer ll_parameter_access_level_t.AppRW
                            if ((status == LOGIClinkAPINet.ll_status_t.Ok) && (bClearActiveLayer == true))
                            {
                                status = LOGIClinkDevice.InvalidateParametersOnLayer(LOGIClinkAPINet.ll_parameter_access_level_t.AppRW); // removes all stored parameters from volatile settings                            
                                if (status == LOGIClinkAPINet.ll_status_t.Ok)
                                {
                                    status = LOGIClinkDevice.StoreParametersToLLEx(LOGIClinkAPINet.ll_parameter_access_level_t.AppRW);
                                }
                            }

                        }
                        else
                        {
                            // Returns before the error packet is filled, so ErrorPacketInfo stays
                            // in its reset state for an unsupported layer.
                            return LOGIClinkAPINet.ll_status_t.ComCanNotSend;
                        }
                        break;

                }
            }
            // A failure at any depth is recorded here; each recursive call resets the packet on
            // entry, and the outer call then overwrites it with the same status.
            if (status != LOGIClinkAPINet.ll_status_t.Ok)
            {
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
            }

            return status;
        }

        #endregion

        #region Restart Device
        /// <summary>
        /// Restarts the LOGIClink device
        /// </summary>
        /// <returns>Error code.</returns>
        public override SCommunicationError RestartDevice()
        {
            LOGIClinkAPINet.ll_status_t status;

            status = LOGIClinkAPINet.ll_status_t.Ok;

            // Only the Core interface is reset, and no reconnect is attempted here.
            status = LOGIClinkDevice.ResetDevice(LOGIClinkAPINet.ll_intf.Core);
            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR); // No Error
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }
        }
        #endregion

        #region UnsetParameter

        public SCommunicationError UnsetParameter(LOGIClink.EParameterLayers EParameterLayer, int iParameterID, bool bFirstWrite)
        {
            LOGIClinkAPINet.ll_status_t status = LOGIClinkAPINet.ll_status_t.Ok;

            this.ErrorPacketInfo = new SPacketInfo(this.DeviceClassType);
            // bFirstWrite reloads parameters from the device before the invalidate; if the reload
            // fails, the method returns at once and ErrorPacketInfo stays in its reset state.
            if (bFirstWrite == true)
            {
                status = LoadParameterFromLL();
                if (status != LOGIClinkAPINet.ll_status_t.Ok)
                {
                    return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
                }
            }

            switch (EParameterLayer)
            {
                case LOGIClink.EParameterLayers.SYSTEM_PARAMETER:
                    // The system and runtime layers use InvalidateParameterContainingField while
                    // the production layer uses the Ex variant, matching the Get and Set calls
                    // that Read and Write use for each layer.
                    status = LOGIClinkDevice.InvalidateParameterContainingField((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE);
                    break;
                case LOGIClink.EParameterLayers.PRODUCTION_PARAMETER:
                    status = LOGIClinkDevice.InvalidateParameterContainingFieldEx((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected);
                    break;
                default:
                    if (EParameterLayer == LOGIClink.EParameterLayers.RUNTIME_PARAMETER)
                    {
                        status = LOGIClinkDevice.InvalidateParameterContainingField((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.AppRW);
                    }
                    else
                    {
                        // Any other layer value, combined flags included, is refused before the
                        // API is called.
                        return new SCommunicationError(ECommunicationError.ERROR_INVALID_ARGUMENT);
                    }
                    break;
            }
            if (status != LOGIClinkAPINet.ll_status_t.Ok)
            {
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
            }
            else
            {
                // Unlike ClearLayers, success here also replaces the packet, with a success packet
                // carrying Ok and its description.
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.SUCCESS_MESSAGE, status, GetErrorDescription(status));
            }
            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }
        }

        #endregion

        #region Read Production Data

        public override SCommunicationError ReadProductionData(out string sData)
        {

            SCommunicationError cBusError = new SCommunicationError(ECommunicationError.NO_ERROR);
            byte[] oData = new byte[C_PRODUCTION_DATA_LENGTH - 1];
            sData = "";

            cBusError = this.GetProductionSerial(out oData);
            if (!cBusError.IsError)
            {
                sData = "";
                // Each byte becomes one character; a zero terminator returned by the API stays in
                // the string because nothing here trims it, and bytes above 0x7F decode as '?'.
                sData = Encoding.ASCII.GetString(oData);
                return cBusError;
            }
            else
            {
                return cBusError;
            }
        }

        /// <summary>
        /// Same serial as ReadProductionData, but returned as raw bytes without decoding.
        /// </summary>
        public override SCommunicationError ReadProductionDataRaw(out byte[] aData)
        {
            return GetProductionSerial(out aData);
        }

        public SCommunicationError GetProductionSerial(out byte[] productionSerialData)
        {

            LOGIClinkAPINet.ll_status_t status;

            status = LOGIClinkAPINet.ll_status_t.Ok;
            productionSerialData = new byte[C_PRODUCTION_DATA_LENGTH]; // 16 byte -> 15byte + '\0' termination

            // The out call replaces the preallocated array with whatever the API returns, so
            // callers see the API's length, which need not be 16.
            status = LOGIClinkDevice.GetProductionSerial(out productionSerialData);
            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }

        }

        #endregion

        #region GetParameterStructureJSON

        /// <summary>
        /// Runs the API call on the calling thread, so no GUIUpdate happens until it returns.
        /// </summary>
        public SCommunicationError GetParametersStructureJSON(out string sJSONString)
        {
            LOGIClinkAPINet.ll_status_t status;

            status = LOGIClinkAPINet.ll_status_t.Ok;

            status = LOGIClinkDevice.GetParametersStructureJSON(out sJSONString);
            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }

        }

        // Same as GetParametersStructureJSON but using threading for processing
        public SCommunicationError GetParametersStructureJSONThreading(out string sJSONString)
        {
            LOGIClinkAPINet.ll_status_t status = LOGIClinkAPINet.ll_status_t.Ok;
            bool bUploadJSONFinished = false;
            string sTempJSONString = "";
            // Results go to locals captured by the lambda and are copied to the out parameter
            // after Join, because a lambda cannot capture an out parameter.
            Thread thrUploadJson = new Thread(() =>
            {
                status = LOGIClinkDevice.GetParametersStructureJSON(out sTempJSONString);
                bUploadJSONFinished = true;
            });
            thrUploadJson.IsBackground = true;
            thrUploadJson.Start();
            // Polls every 200 ms, slower than the 25 ms used while connecting.
            while (bUploadJSONFinished == false)
            {
                Communication.GUIUpdate();
                Thread.Sleep(200);
            }
            thrUploadJson.Join();
            sJSONString = sTempJSONString;

            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }

        }

        #endregion

        #region DownloadKeySetEncrypted
        /// <summary>
        /// Explicit interface member: this unit has no encrypted key set download and always
        /// answers ERROR_PROPERTY_NOT_SUPPORTED.
        /// </summary>
        SCommunicationError IBootloader.DownloadKeySetEncrytped(Byte[] bArray)
        {
            return new SCommunicationError(ECommunicationError.ERROR_PROPERTY_NOT_SUPPORTED); //only for Quark!
        }

        #endregion

        #region Read Implemented Function
        /// <summary>
        /// Reads the parameter from the PARAMETER_FACTORY_OR_PRODUCTION layer!
        /// </summary>
        /// <param name="lAddress">ID of parameter</param>
        /// <param name="aReadData">Byte Array</param>
        /// <param name="iBytesToRead">Length Byte Array</param>
        public override SCommunicationError ReadID(out byte[] aReadData, System.Enum lAddress, int iBytesToRead)
        {
            // The out buffer is allocated before validation, so callers get a zeroed array of the
            // requested length even with ERROR_INVALID_ADDRESS; a negative iBytesToRead throws
            // OverflowException here.
            aReadData = new byte[iBytesToRead];
            // Accepts only an EParameterID whose value is a declared member, so a plain int or a
            // cast such as (EParameterID)5 is refused.
            if ((lAddress is EParameterID) && (Enum.IsDefined(typeof(EParameterID), lAddress)))
            {
                return this.ReadID(out aReadData, (EParameterID)lAddress, iBytesToRead);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_INVALID_ADDRESS);
            }
        }


        public SCommunicationError ReadID(out byte[] aReadData, EParameterID lAddress, int iBytesToRead)
        {
            aReadData = new byte[iBytesToRead];
            if (!Enum.IsDefined(typeof(EParameterID), lAddress))
            {
                return new SCommunicationError(ECommunicationError.ERROR_INVALID_ADDRESS);
            }
            // IDs are always read from the production layer, without a parameter reload
            // beforehand.
            return this.Read(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION, (int)lAddress, out aReadData, iBytesToRead, false);
        }


        public SCommunicationError Read(int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            // Shortcut for the runtime layer.
            return this.Read(EParameterTypes.PARAMETER_RUNTIME, iParameterID, out aReadData, iBytesToRead, bFirstRead);
        }



        public override SCommunicationError Read(EParameterTypes EParameterType, int iParameterID, out byte[] aReadData, int iBytesToRead, bool bFirstRead)
        {
            LOGIClinkAPINet.ll_status_t status;

            status = LOGIClinkAPINet.ll_status_t.Ok;
            this.ErrorPacketInfo = new SPacketInfo(this.DeviceClassType); //Resets Error Packet
            aReadData = new byte[iBytesToRead];
            if (iParameterID > Int32.MaxValue) return new SCommunicationError(ECommunicationError.ERROR_READ_PARAMETER);

            // bFirstRead reloads parameters from the device on a worker thread before the field is
            // read, so a batch can reload once and then read its other fields with false.
            if (bFirstRead == true)
            {
                status = LoadParameterFromLL();
                if (status != LOGIClinkAPINet.ll_status_t.Ok)
                {
                    this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
                    return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
                }
            }

            // Maps the parameter type onto an access level: runtime to AppRW, system to OemRWE,
            // factory or production to ProductProtected, hard-coded to HardCoded, and the runtime
            // ACL type reads AppRW through the Ex call; any other value is refused.
            switch (EParameterType)
            {
                case EParameterTypes.PARAMETER_RUNTIME:
                    // Negative IDs wrap when cast to UInt32 rather than being rejected, for
                    // example -1 becomes 4294967295.
                    status = LOGIClinkDevice.GetField((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.AppRW, out aReadData);
                    break;
                case EParameterTypes.PARAMETER_SYSTEM:
                    status = LOGIClinkDevice.GetField((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE, out aReadData);
                    break;
                case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION:
                    status = LOGIClinkDevice.GetFieldEx((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected, out aReadData);
                    break;
                case EParameterTypes.PARAMETER_HARDCODED:
                    status = LOGIClinkDevice.GetFieldEx((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.HardCoded, out aReadData);
                    break;
                case EParameterTypes.PARAMETER_RUNTIME_ACL:
                    status = LOGIClinkDevice.GetFieldEx((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.AppRW, out aReadData);
                    break;
                default:
                    return new SCommunicationError(ECommunicationError.ERROR_INVALID_ARGUMENT);
            }
            // A field that was never set is not treated as a device error: the buffer is replaced
            // by zeros of the requested length, the packet is marked as success, and the call
            // returns ERROR_QUERY_NO_RESPONSE so callers can tell an unset field from real data.
            if (status == LOGIClinkAPINet.ll_status_t.ParUninitialized)
            {
                ShowAndLogDebugMessage("Read(): Error in LOGIClink Read function (0x30002): Field not set! Override value with null", EDebugLevel.WARNING);
                aReadData = new byte[iBytesToRead]; //// Override value with null
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.SUCCESS_MESSAGE, status, GetErrorDescription(status));
                return new SCommunicationError(ECommunicationError.ERROR_QUERY_NO_RESPONSE, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }

            if (status != LOGIClinkAPINet.ll_status_t.Ok)
            {
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
            }
            else
            {
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.SUCCESS_MESSAGE, status, GetErrorDescription(status));
            }
            ShowAndLogDebugMessage("Read(): GetErrorDescription():-> Error in LOGIClink Read function: -> " + GetErrorDescription(status), EDebugLevel.ERROR);

            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }

        }

        /// <summary>
        /// Writes the operative parameter to the PARAMETER_RUNTIME layer!
        /// </summary>
        /// <param name="aWriteData">Byte Array</param>
        /// <param name="iParameterID">ID of parameter</param>
        public SCommunicationError Write(int iParameterID, Byte[] aWriteData, bool bFirstWrite)
        {
            return this.Write(EParameterTypes.PARAMETER_RUNTIME, iParameterID, aWriteData, bFirstWrite);
        }

        public override SCommunicationError Write(EParameterTypes EParameterType, int iParameterID, Byte[] aWriteData, bool bFirstWrite)
        {
            LOGIClinkAPINet.ll_status_t status;

            this.ErrorPacketInfo = new SPacketInfo(this.DeviceClassType); //Resets Error Packet

            status = LOGIClinkAPINet.ll_status_t.Ok;
            // As in Read, bFirstWrite reloads parameters first, and a reload failure is recorded
            // in ErrorPacketInfo and returned before anything is written.
            if (bFirstWrite == true)
            {
                status = LoadParameterFromLL();
                if (status != LOGIClinkAPINet.ll_status_t.Ok)
                {
                    this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
                    return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
                }
            }


            // Only the system, production and runtime layers can be written; the hard-coded and
            // runtime ACL types that Read accepts are refused with ERROR_INVALID_ARGUMENT. This
            // method makes no store call; SingleParameterCommit is where StoreParametersToLLEx
            // runs for a layer.
            switch (EParameterType)
            {
                case EParameterTypes.PARAMETER_SYSTEM:
                    status = LOGIClinkDevice.SetField((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE, aWriteData);
                    break;
                case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION:
                    status = LOGIClinkDevice.SetFieldEx((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected, aWriteData);
                    break;
                default:
                    if (EParameterType == EParameterTypes.PARAMETER_RUNTIME)
                    {
                        status = LOGIClinkDevice.SetField((UInt32)iParameterID, LOGIClinkAPINet.ll_parameter_access_level_t.AppRW, aWriteData);
                    }
                    else
                    {
                        return new SCommunicationError(ECommunicationError.ERROR_INVALID_ARGUMENT);
                    }
                    break;
            }

            if (status != LOGIClinkAPINet.ll_status_t.Ok)
            {
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
            }
            else
            {
                this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.SUCCESS_MESSAGE, status, GetErrorDescription(status));
            }
            if (status == LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }

        }

        #endregion

        #region SingleParameterCommit (deprecated soon)

        /// <summary>
        /// The commit error detail is dropped; only the communication error is returned.
        /// </summary>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType)
        {
            ControlBoxXCP.EXCPCommitErrors xcpReqExit = ControlBoxXCP.EXCPCommitErrors.NONE;
            return SingleParameterCommit(EParameterType, out xcpReqExit);
        }

        /// <summary>
        /// Stores and commits the configurations to the non-volatile memory
        /// </summary>
        /// <param name="EParameterType">Parameter Type, hardcoded parameter are always unused</param>
        /// <returns>Communication error and LL status.</returns>
        public override SCommunicationError SingleParameterCommit(EParameterTypes EParameterType, out ControlBoxXCP.EXCPCommitErrors oCommitError)
        {
            int iCommitResult = 0;
            ErrorPacketInfo = new SPacketInfo(DeviceClassType); //Resets Error Packet
            // oCommitError is never changed after this, so callers always get NONE.
            oCommitError = ControlBoxXCP.EXCPCommitErrors.NONE;
            LOGIClinkAPINet.ll_status_t status = LOGIClinkAPINet.ll_status_t.Ok;
            LOGIClinkAPINet.ll_parameter_access_level_t readFilter = LOGIClinkAPINet.ll_parameter_access_level_t.AppRW;

            // The flag test rejects values that carry none of the three writable flags before
            // anything is logged; the exact-value switch below then refuses any remaining value
            // that is not exactly one of them.
            if ((!EParameterType.HasFlag(EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION))
                && (!EParameterType.HasFlag(EParameterTypes.PARAMETER_SYSTEM))
                && (!EParameterType.HasFlag(EParameterTypes.PARAMETER_RUNTIME)))
            {
                return new SCommunicationError(ECommunicationError.ERROR_INVALID_ARGUMENT);
            }

            {
                ShowAndLogDebugMessage("SingleParameterCommit(): Error in LOGIClink SingleParameterCommit function for writing ParameterizationInfo: -> " + iCommitResult.ToString(), EDebugLevel.ERROR);
                // The chosen access level decides which layer StoreParametersToLLEx stores, and
                // ErrorPacketInfo gets a success or error packet either way.
                switch (EParameterType)
                {
                    case EParameterTypes.PARAMETER_SYSTEM:
                        readFilter = LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE;
                        break;
                    case EParameterTypes.PARAMETER_FACTORY_OR_PRODUCTION:
                        readFilter = LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected;
                        break;
                    default:
                        if (EParameterType == EParameterTypes.PARAMETER_RUNTIME)
                        {
                            readFilter = LOGIClinkAPINet.ll_parameter_access_level_t.AppRW;
                        }
                        else
                        {
                            return new SCommunicationError(ECommunicationError.ERROR_INVALID_ARGUMENT);
                        }
                        break;
                }
                // APP_RW - LOGIClinkAPINet.ll_parameter_access_level_t.AppRW 
                // OEM_RWE - LOGIClinkAPINet.ll_parameter_access_level_t.OemRWE 
                // PROD_RO - LOGIClinkAPINet.ll_parameter_access_level_t.ProductProtected
                status = LOGIClinkDevice.StoreParametersToLLEx(readFilter);
                if (status == LOGIClinkAPINet.ll_status_t.Ok)
                {
                    this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.SUCCESS_MESSAGE, status, GetErrorDescription(status));
                    return new SCommunicationError(ECommunicationError.NO_ERROR);
                }
                else
                {
                    this.ErrorPacketInfo = new SPacketInfo(GarroVik.Communication.Base.DataTypes.EDeviceClasses.LOGIClink, EPacketType.ERROR_MESSAGE, status, GetErrorDescription(status));
                    return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
                }
            }
        }

        /// <summary>
        /// Uses the same worker-thread pattern as connecting, polling every 200 ms; Read, Write and
        /// UnsetParameter use it for their first-access reload, while ClearLayersInternal calls
        /// LoadParametersFromLLEx directly on the calling thread.
        /// </summary>
        private LOGIClinkAPINet.ll_status_t LoadParameterFromLL()
        {
            LOGIClinkAPINet.ll_status_t iRetVal = LOGIClinkAPINet.ll_status_t.Ok;
            bool bLoadParameterDone = false;
            Thread thrLOGIClinkLoadParam = new Thread(() =>
            {
                iRetVal = LOGIClinkDevice.LoadParametersFromLLEx();
                bLoadParameterDone = true;
            });
            thrLOGIClinkLoadParam.IsBackground = true;
            thrLOGIClinkLoadParam.Start();
            while (bLoadParameterDone == false)
            {
                Communication.GUIUpdate();
                Thread.Sleep(200);
            }
            thrLOGIClinkLoadParam.Join();
            return iRetVal;
        }

        #endregion

        #region Flash Firmware
        /// <summary>
        /// Flashes on a worker thread while the calling thread polls every 150 ms with GUI updates,
        /// then disconnects whether the flash succeeded, failed or threw.
        /// </summary>
        public SCommunicationError FlashFirmwareThreading(string sFilePath)
        {
            SCommunicationError iRetVal = new SCommunicationError(ECommunicationError.NO_ERROR);
            bool bFlashingFinished = false;
            Exception oFlashException = null;
            Thread thrLOGIClinkFirmwareFlash = new Thread(() =>
            {
                // An exception thrown here is kept and rethrown on the calling thread after the
                // polling loop below has ended.
                try
                {
                    iRetVal = FlashFirmware(sFilePath);
                }
                catch (Exception ex)
                {
                    oFlashException = ex;
                }
                finally
                {
                    bFlashingFinished = true;
                }
            });
            thrLOGIClinkFirmwareFlash.IsBackground = true;
            thrLOGIClinkFirmwareFlash.Start();
            while (bFlashingFinished == false)
            {
                Communication.GUIUpdate();
                Thread.Sleep(150);
            }
            thrLOGIClinkFirmwareFlash.Join();
            // Disconnect comes before the rethrow, so the API connection is closed even when the
            // flash threw.
            this.Disconnect(); // Closes the LOGIClink API connection
            // Rethrowing through ExceptionDispatchInfo keeps the worker's original stack trace,
            // and the success path below is skipped in that case.
            if (oFlashException != null)
                System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(oFlashException).Throw();
            if (iRetVal.IsError == false)
            {
                // Only on success; a failed flash leaves the progress display at the last value
                // the callback reported.
                this.DoInvokePercentageUpdate(100); // Fills incomplete percentage values to 100%
            }
            return iRetVal;
        }

        /// <summary>
        /// The progress callback is registered only for the update itself; the finally block
        /// removes it and then sleeps ControlBox.C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN milliseconds,
        /// the base class constant rather than the one declared here, even when the update throws.
        /// </summary>
        public SCommunicationError FlashFirmware(string sFilePath)
        {
            LOGIClinkAPINet.ll_status_t status = LOGIClinkAPINet.ll_status_t.Ok;

            
            try
            {
                GarroVik.Communication.Wrapper.LogicLink.LOGIClinkAPI.GetInstance.RegisterFwUpdateProgressCbEvent(LL_FwUpdateProgressCallback);
                status = LOGIClinkAPI.GetInstance.UpdateFirmware(sFilePath);
            }
            finally
            {
                GarroVik.Communication.Wrapper.LogicLink.LOGIClinkAPI.GetInstance.DeregisterFwUpdateProgressCbEvent(LL_FwUpdateProgressCallback);
                System.Threading.Thread.Sleep(ControlBox.C_FIRMWAREFLASH_DEFAULT_TIMEOUT_MIN); // allow device or usb-driver to be able to complete flashing
            }

            // The setting IGNORE_LL_FLASH_NORESPONSE_ERROR defaults to true when absent; while it
            // is on, ComNoResponse from the update counts as success, and any other non-Ok status
            // becomes ERROR_DEVICE_SPECIFIC.
            bool bIgnoreNoResponse = GarroVik.Communication.Utilities.clsSettings.getConfigBoolean(GarroVik.Communication.Properties.Settings.Default, GarroVik.Communication.Utilities.clsSettings.ESettingsSectionGroup.ApplicationSettings, "IGNORE_LL_FLASH_NORESPONSE_ERROR", true);

            if ((status == LOGIClinkAPINet.ll_status_t.ComNoResponse) && (bIgnoreNoResponse))
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
            else if (status != LOGIClinkAPINet.ll_status_t.Ok)
            {
                return new SCommunicationError(ECommunicationError.ERROR_DEVICE_SPECIFIC, new SCommunicationError.SErrorSpecifier<LOGIClinkAPINet.ll_status_t>(status));
            }
            else
            {
                return new SCommunicationError(ECommunicationError.NO_ERROR);
            }
        }

        /// <summary>
        /// Holds the last percentage sent on, so repeated values are not sent again; FlashFirmware
        /// does not reset it.
        /// </summary>
        private int iLastPercentage = 0;
        public void LL_FwUpdateProgressCallback(object sender, LOGIClinkAPINet.fwUpdateProgress e)
        {
            ShowAndLogDebugMessage("LL_FwUpdateProgressCallback(): Progress: " + e.progress.ToString() + " / " + e.total.ToString(), EDebugLevel.INFORMATION);
            // Uses Math.Round's default banker's rounding: 37 of 200 is 18.5 and rounds to 18,
            // while 39 of 200 is 19.5 and rounds to 20.
            int iCurrentPercentage = (int)Math.Round((double)e.progress / (double)e.total * 100);
            if (iLastPercentage != iCurrentPercentage)
            {
                iLastPercentage = iCurrentPercentage;
                this.DoInvokePercentageUpdate(iLastPercentage);
            }
        }

        #endregion

        #region Boot Functions

        /// <summary>
        /// Does nothing and reports success; flashing goes through the API's UpdateFirmware in
        /// FlashFirmware instead.
        /// </summary>
        public override SCommunicationError EnterBootloader()
        {
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        /// <summary>
        /// Also does nothing and reports success.
        /// </summary>
        public SCommunicationError StartApplication()
        {
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        #endregion

        #region IBootloader

        /// <summary>
        /// Fixed at zero, and SetAddress below accepts any address without storing it.
        /// </summary>
        public byte AddressOffset
        {
            get { return 0; }
        }

        public virtual bool SetAddress(Byte aAddress)
        {
            return true;
        }

        public IPortWrapper Port
        {
            // Exposes the port through the hard cast, so reading it throws for a port that is not
            // a LOGIClink_PortWrapper.
            get { return this.LOGIClinkPortWrapper; }
        }

        /// <summary>
        /// Max data retries
        /// </summary>
        public int TransferRetriesData { get; set; }

        /// <summary>
        /// Max message retries
        /// </summary>
        public int TransferRetriesRawPacket { get; set; }

        /// <summary>
        /// Transfer timeout
        /// </summary>
        public int ReadTimeout { get; set; }

        /// <summary>
        /// Transfer timeout
        /// </summary>
        public int WriteTimeout { get; set; }

        #region Update Delegates


        private Action<string> oBootloaderInfoUpdateDelegate = null;
        /// <summary>
        /// Plain get and set over the backing field; null turns info updates off.
        /// </summary>
        public Action<string> InfoUpdateDelegate
        {
            get { return oBootloaderInfoUpdateDelegate; }
            set { oBootloaderInfoUpdateDelegate = value; }
        }

        /// <summary>
        /// Skips the call when no delegate is set; the delegate runs on the thread that calls this
        /// method.
        /// </summary>
        protected void DoInvokeInfoUpdate(string strInfo)
        {
            if (this.InfoUpdateDelegate != null)
            {
                this.InfoUpdateDelegate.Invoke(strInfo);
            }
        }

        private Action<int> oBootloaderPercentageUpdateDelegate = null;


        public Action<int> PercentageUpdate
        {
            get { return oBootloaderPercentageUpdateDelegate; }
            set { oBootloaderPercentageUpdateDelegate = value; }
        }

        /// <summary>
        /// Called from the flash progress callback and once more with 100 after a successful flash;
        /// with no delegate set, the value is dropped.
        /// </summary>
        protected void DoInvokePercentageUpdate(int iPercentage)
        {
            if (this.PercentageUpdate != null)
            {
                this.PercentageUpdate.Invoke(iPercentage);
            }
        }

        #endregion


        /// <summary>
        /// The explicit IDevice members forward to the public overrides, so both entry points
        /// behave the same.
        /// </summary>
        SCommunicationError IDevice.Connect()
        {
            return this.Connect();
        }

        SCommunicationError IDevice.Disconnect()
        {
            return this.Disconnect();
        }

        #region GetBootloaderInfo
        /// <summary>
        /// iTimeout plays no part; this overload forwards to the one below.
        /// </summary>
        public SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo, int iTimeout)
        {
            return GetBootloaderInfo(out oBootloaderInfo);

        }

        /// <summary>
        /// Get bootloader information like version and supported flash block size.
        /// </summary>
        /// <param name="oBootloaderInfo">Bootloader information</param>
        /// <returns>Communication error.</returns>
        public SCommunicationError GetBootloaderInfo(out StructBootloaderInfo oBootloaderInfo)
        {
            // Built from the wrapper's LOGIClink version with no multi-device or multicast
            // support; the method returns NO_ERROR unless reading the wrapper throws.
            oBootloaderInfo = new StructBootloaderInfo(true)
            {
                MultiDeviceSupport = false,
                MultiCastSupport = false,
                SWVersion =  this.LOGIClinkPortWrapper.GetLOGIClinkVersion,
                BootloaderType = EBootloader.LOGIClinkAPI
            };

        
            
            return new SCommunicationError(ECommunicationError.NO_ERROR);
        }

        #endregion 

        /// <summary>
        /// Same value as SupportedBootloaderStatic.
        /// </summary>
        EBootloaderClasses IBootloader.GetDeviceType()
        {
            return EBootloaderClasses.LOGICLINK_API_FLASHER;
        }

        /// <summary>
        /// Get the bootloader version.
        /// </summary>
        /// <param name="oBootloaderInfo">Out bootloader information.</param>
        /// <returns>Returns true if no error, otherwise false.</returns>
        public bool GetVersion(out StructBootloaderInfo oBootloaderInfo)
        {
            Version oBootloaderVersion = new Version();

            // The version out value is dropped; only the info and the success flag reach the
            // caller.
            return GetVersion(out oBootloaderVersion, out oBootloaderInfo);
        }

        /// <summary>
        /// Get the bootloader version.
        /// </summary>
        /// <param name="oBootloaderVersion">Out version.</param>
        /// <returns>Returns true if no error, otherwise false.</returns>
        public bool GetVersion(out Version oBootloaderVersion)
        {
            StructBootloaderInfo oBootloaderInfo = new StructBootloaderInfo(true);

            try
            {
                return GetVersion(out oBootloaderVersion, out oBootloaderInfo);
            }
            finally
            {
                // Stored even if GetVersion throws, because the finally block runs either way.
                this.BootloaderVersionInfo = oBootloaderInfo;
            }

        }

        /// <summary>
        /// Get the bootloader version.
        /// </summary>
        /// <param name="oBootloaderVersion">Out version.</param>
        /// <param name="oBootloaderInfo">Out bootloader onformation.</param>
        /// <returns>Returns true if no error, otherwise false.</returns>
        public bool GetVersion(out Version oBootloaderVersion, out StructBootloaderInfo oBootloaderInfo)
        {
            SCommunicationError cerror = new SCommunicationError(ECommunicationError.NO_ERROR);
            bool bReturn = false;

            oBootloaderVersion = new Version();

            // GetBootloaderInfo only returns NO_ERROR, so this method returns true whenever that
            // call does not throw, with the version copied from SWVersion.
            cerror = GetBootloaderInfo(out oBootloaderInfo);

            if (!cerror.IsError)
            {
                oBootloaderVersion = oBootloaderInfo.SWVersion;

                bReturn = true;
            }
            else
            {
                bReturn = false;
            }

            return bReturn;
        }

        /// <summary>
        /// Restore timeout after a long run operation
        /// </summary>
        /// <returns>Returns true if no error, otherwise false.</returns>
        public bool RestoreTimeout()
        {
            // There is no timeout to restore, so it always reports success.
            return true;
        }

        /// <summary>
        /// Set timeout for bootlaoder operations.
        /// </summary>
        /// <remarks>Set the timeout for long run operations, e.g. erase device</remarks>
        /// <param name="intTimeout">Timeout in ms.</param>
        /// <returns>Returns true if no error, otherwise false.</returns>
        public bool SetTimeout(int intTimeout)
        {
            // intTimeout is ignored and success is reported.
            return true;
        }

        #endregion

        /// <summary>
        /// Only values declared here pass the Enum.IsDefined check in both ReadID overloads, and
        /// those values are then read from the production layer.
        /// </summary>
        public enum EParameterID : int
        {
            UserID = 0x01000091,
            DateID = 0x01000092,

            // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
            DONGLEDATA_PARAMETERIZATIONINFO_DATETIME = 16777363,
            DONGLEDATA_PARAMETERIZATIONINFO_USERPC = 16777364,
            EEPROM_PARAMETERIZATIONINFO_DATETIME = 16777365,
            EEPROM_PARAMETERIZATIONINFO_USERPC = 16777366,
        }


        /// <summary>
        /// Target interface of a firmware file as decoded by GetFWFileInfo; LOGIClink_Core is also
        /// the fallback reported when the file cannot be read.
        /// </summary>
        public enum EInterface : int
        {
            //
            // Summary:
            //     LOGIClink-Core
            LOGIClink_Core = 0,
            //
            // Summary:
            //     BLE-Module / Raytac
            BLE_Module = 1,
            //
            // Summary:
            //     BLE-FWSD (SD version)
            BLE_FWSD = 2,
            //
            // Summary:
            //     WiFi-Modul
            WIFI_Module = 3,

            // Names 001 uses that no 002 source defines. Values are chosen, not from a device.
            USB = 28672,
            Unknown = 28673,
        }

        /// <summary>
        /// Flag values, but the layer methods switch on exact values, so only a single member is
        /// accepted and combinations are refused.
        /// </summary>
        [Flags]
        public enum EParameterLayers : int
        {
            UNKNOWN = 0,
            PRODUCTION_PARAMETER = 2,
            SYSTEM_PARAMETER = 8,
            RUNTIME_PARAMETER = 16,
            HARDCODED_PARAMETER = 32,
            RUNTIME_ACL = 64,
        }

        /// <summary>
        /// Flag values that can be combined, for example LOGIClink | WIFI is 5.
        /// </summary>
        [System.Flags]
        public enum EControllerTypes : byte
        {
            NONE = 0,
            LOGIClink = 1,
            BLE = 2,
            WIFI = 4,
        }

    }
}
